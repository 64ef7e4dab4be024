Imports Microsoft.DirectX.Direct3D
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Helper class to separate away the depth buffer settings and manipulation.
''' </summary>
Public Class DepthBufferSettings
    '' The Compare object determines point rendering priority
    Private m_compareMode As Compare
    '' Some compares demand the depth buffer be cleared very high for unknown reasons.  This multiplier
    '' compensates for such data.
    Private m_depthMultiplier As Integer

    '' The Enable variable specifies, in general, if we should even use a depth buffer.
    '' If False, then render priority will go to whatever methods are fastest in the hardware (most recent item will cover up older ones).  
    '' If True, we will use a proper depth buffer, useful for ensuring that rendering order is of less importance.
    Private m_enable As Boolean
    '' The Depth setting is used to define the deepest values to consider, useful for ensuring scene consistency
    Private m_depth As Integer
    '' The Format lets us control how much space is allocated for the depth buffer, and the accuracy of the output.
    '' As this parameter increases, so does the needed memory and processing power.
    Private m_format As DepthFormat

#Region "Constructors"
    ''' <summary>
    ''' Gets the settings from the settings INI file.
    ''' </summary>
    Public Sub New()
        ' VB6.GetPath is the application folder, so the INI file is expected beside the
        ' executable.
        Me.New(System.IO.Path.Combine(VB6.GetPath, "3DD.INI"))
    End Sub
    ''' <summary>
    ''' Gets the settings from an indicated INI file using the default section and key names
    ''' </summary>
    ''' <param name="iniSource">File to read data from</param>
    Public Sub New(ByVal iniSource As String)
        Me.New(iniSource, "Render", "DepthCompare", "DepthFormat", "DepthEnable")
    End Sub
    ''' <summary>
    ''' Gets the settings from an indicated INI file.
    ''' </summary>
    ''' <param name="iniSource">File to read data from</param>
    ''' <param name="section">Section name where data is stored</param>
    ''' <param name="comparekey">Key name where comparison mode is recorded</param>
    ''' <param name="formatkey">Key name where format mode is recorded</param>
    Public Sub New(ByVal iniSource As String, ByVal section As String, ByVal comparekey As String, ByVal formatkey As String, ByVal enableKey As String)
        ' Each value is passed on as text. An empty string maps to Greater, D16 and enabled.
        Me.New(INIWriter.INI.readINIString(iniSource, section, comparekey, ""), _
               INIWriter.INI.readINIString(iniSource, section, formatkey, ""), _
               INIWriter.INI.readINIString(iniSource, section, enableKey, ""))
    End Sub
    ''' <summary>
    ''' Gets the settings from string representations
    ''' </summary>
    ''' <param name="compareMode">String representation of compare mode</param>
    ''' <param name="formatMode">String representation of format mode</param>
    Public Sub New(ByVal compareMode As String, ByVal formatMode As String, ByVal enable As String)
        ' Parsing trims and ignores case. Unrecognized text falls back to a default instead of
        ' failing. A Nothing string throws at Trim.
        Me.New(getCompareMode(compareMode), getFormatMode(formatMode), getEnabled(enable))
    End Sub
    ''' <summary>
    ''' Gets the settings from Direct3D enumerations
    ''' </summary>
    ''' <param name="compareMode">Compare mode, see Direct3D documentation Compare element</param>
    ''' <param name="formatMode">Format mode, see Direct3D documentation DepthFormat element</param>
    Public Sub New(ByVal compareMode As Compare, ByVal formatMode As DepthFormat, ByVal enable As Boolean)
        '' Sets the compare mode
        m_compareMode = compareMode
        ' The multiplier sets the sign of the clear depth used in clear. With m_depth 10000:
        ' Greater and GreaterEqual clear to -10000; Less and LessEqual clear to 10000; Never,
        ' Equal, NotEqual and Always clear to 0.
        Select Case m_compareMode
            Case Compare.Never, Compare.Equal, Compare.NotEqual, Compare.Always
                m_depthMultiplier = 0
            Case Compare.Greater, Compare.GreaterEqual
                m_depthMultiplier = -1 ' ClearDepth = -1 puts very useful depth buffer
            Case Else
                m_depthMultiplier = 1 ' ClearDepth = 1 puts very useful depth buffer
        End Select

        '' Sets the Depth & Format
        m_format = formatMode
        ' Fixed value, not read from the INI file.
        m_depth = 10000

        '' Sets the enable
        m_enable = enable
    End Sub
#End Region

#Region "Settings Access"
    ''' <summary>
    ''' Must be called before the Device is created, since PresentParameters are only read at
    ''' creation. When disabled, AutoDepthStencilFormat is left unchanged.
    ''' </summary>
    Public Sub setupPresentParameters(ByVal pp As PresentParameters)
        '' Impose Depth Buffer Settings
        If m_enable Then
            pp.AutoDepthStencilFormat = m_format
            pp.EnableAutoDepthStencil = True
        Else
            '' Don't enable the depth buffer
            pp.EnableAutoDepthStencil = False
        End If
    End Sub
    ''' <summary>
    ''' Called at the start of every paint, so a changed setting takes effect on the next frame.
    ''' </summary>
    Public Sub setupRenderState(ByVal d As Device)
        If m_enable Then
            d.RenderState.ZBufferEnable = True
            d.RenderState.ZBufferFunction = m_compareMode
        Else
            d.RenderState.ZBufferEnable = False
        End If
    End Sub
    Public Sub clear(ByVal d As Device, ByVal c As Color)
        '' Clear back buffer
        If m_enable Then
            ' The clear depth is m_depth * m_depthMultiplier. For example, LessEqual clears to
            ' 10000 * 1 = 10000.
            d.Clear(ClearFlags.ZBuffer Or ClearFlags.Target, c, m_depth * m_depthMultiplier, 0)
        Else
            ' Only the color target is cleared; the depth value 0 is ignored without the
            ' ZBuffer flag.
            d.Clear(ClearFlags.Target, c, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' Round-trips with getEnabled: "Yes" parses back to True and "No" to False.
    ''' </summary>
    Public Shared Function getString(ByVal enabled As Boolean) As String
        If enabled Then Return "Yes"
        Return "No"
    End Function
    ''' <summary>
    ''' Each returned name, once lowercased, is accepted by getCompareMode. Values not listed
    ''' fall through and return Nothing.
    ''' </summary>
    Public Shared Function getString(ByVal compareMode As Compare) As String
        Select Case compareMode
            Case Compare.Always
                Return "Always" '  (New Depth = Previous Depth)   'Fast, Most Volatile, Unpredictable
            Case Compare.Equal
                Return "Equal" '  (New Depth = Previous Depth)   'Superior Priority System I
            Case Compare.Greater
                Return "Greater" '  (New Depth > Previous Depth)   'Sloppy Priority System II
            Case Compare.GreaterEqual
                Return "GreaterEqual" '  (New Depth >= Previous Depth)   'Superior Priority System II
            Case Compare.Less
                Return "Less" ' (New Dept < Previous Depth)   'Sloppy Priority System III
            Case Compare.LessEqual
                Return "LessEqual" '  (New Depth <= Previous Depth)   'Superior Priority System III
            Case Compare.Never
                Return "Never" '  (New Depth < 0)   'Ultimate Priority System
            Case Compare.NotEqual
                Return "NotEqual" '  (New Depth != Previous Depth)   'Extreme Volatility
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' Each returned name, once lowercased, is accepted by getFormatMode. Values not listed
    ''' return Nothing.
    ''' </summary>
    Public Shared Function getString(ByVal formatMode As DepthFormat) As String
        Select Case formatMode
            ' Compare.Greater Priority Formats
            Case DepthFormat.D15S1
                Return "D15S1" ' High Quality, + Stencil
            Case DepthFormat.D16 ' Default
                Return "D16"  ' High Quality
            Case DepthFormat.D16Lockable
                Return "D16Lockable"  '  High Quality, Lockable
            Case DepthFormat.D24S8
                Return "D24S8"  '  Super Quality, + Stencil
            Case DepthFormat.D24SingleS8
                Return "D24SingleS8" '   Super Quality, + Stencil
            Case DepthFormat.D24X4S4
                Return "D24X4S4" '   Super Quality, + Stencil
            Case DepthFormat.D24X8
                Return "D24X8" '   Super Quality
            Case DepthFormat.D32
                Return "D32" '   Ultra Quality
            Case DepthFormat.D32SingleLockable
                Return "D32SingleLockable" '   Ultra Quality, Lockable
            Case DepthFormat.L16
                Return "L16"  '  High Quality, Lockable
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' Only these three words disable the depth buffer. Any other text, including an empty
    ''' string or a misspelling, enables it.
    ''' </summary>
    Public Shared Function getEnabled(ByVal setting As String) As Boolean
        Dim s As String = setting.Trim.ToLower

        Select Case s
            Case "no", "false", "disabled"
                Return False
            Case Else
                Return True
        End Select

    End Function
    ''' <summary>
    ''' Unrecognized text gives Greater, matching the Renderer default.
    ''' </summary>
    Public Shared Function getCompareMode(ByVal setting As String) As Compare
        Dim s As String = setting.Trim.ToLower

        Select Case s
            Case "always", "a"
                Return Compare.Always  ' (New Depth = Previous Depth)   'Fast, Most Volatile, Unpredictable
            Case "equal", "e", "="
                Return Compare.Equal  ' (New Depth = Previous Depth)   'Superior Priority System I
            Case "greater", "g", ">", "ąż"
                Return Compare.Greater  ' (New Depth > Previous Depth)   'Sloppy Priority System II
            Case "greaterequal", "ge", ">="
                Return Compare.GreaterEqual  ' (New Depth >= Previous Depth)   'Superior Priority System II
            Case "less", "l", "<"
                Return Compare.Less ' (New Dept < Previous Depth)   'Sloppy Priority System III
            Case "lessequal", "le", "<="
                Return Compare.LessEqual ' (New Depth <= Previous Depth)   'Superior Priority System III
            Case "never", "n"
                Return Compare.Never ' (New Depth < 0)   'Ultimate Priority System
            Case "notequal", "ne", "<>", "!="
                Return Compare.NotEqual  ' (New Depth != Previous Depth)   'Extreme Volatility
            Case Else
                Return Compare.Greater
        End Select
    End Function
    Public Shared Function getFormatMode(ByVal setting As String) As DepthFormat
        Dim s As String = setting.Trim.ToLower

        Select Case s
            ' Compare.Greater Priority Formats
            Case "d15s1", "15"
                Return DepthFormat.D15S1 '  High Quality, + Stencil
            ' An empty string is listed here but gives the same result as Case Else.
            Case "d16", "16", ""
                Return DepthFormat.D16  '   High Quality (Default)
            Case "d16lockable"
                Return DepthFormat.D16Lockable  '  High Quality, Lockable
            Case "d24s8"
                Return DepthFormat.D24S8 '   Super Quality, + Stencil
            Case "d24singles8"
                Return DepthFormat.D24SingleS8  '  Super Quality, + Stencil
            Case "d24x4s4"
                Return DepthFormat.D24X4S4 '  Super Quality, + Stencil
            Case "d24x8", "24"
                Return DepthFormat.D24X8 '  Super Quality
            Case "d32", "32"
                Return DepthFormat.D32 '  Ultra Quality
            Case "d32singlelockable"
                Return DepthFormat.D32SingleLockable '  Ultra Quality, Lockable
            Case "l16"
                Return DepthFormat.L16  '  High Quality, Lockable
            Case Else
                Return DepthFormat.D16
        End Select
    End Function
#End Region

End Class ' _3DTopography.DepthBufferSettings
