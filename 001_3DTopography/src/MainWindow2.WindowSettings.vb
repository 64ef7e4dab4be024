' Saves the main window's display, view, lighting, colouring, boundary and overlay options as
' named text settings, and restores them from that text. Each nested class implements
' WindowSetting for one option. An instance built from a window has a value property that reads
' the live controls and formats them as text. An instance built from parsed data holds that data,
' and its applyTo writes it back into a window's controls. makeNew is the parsing factory, so any
' instance can turn a stored string into a new data-holding instance of its own kind. Most classes
' map unrecognised text to a fixed default rather than failing. Some settings depend on window
' state left by others, such as the colour data file on the colour scheme index, so the order in
' which they are applied matters.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing

Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form


#Region "Window Settings Declarations"
    Partial Private Class LegendImageOverlayEntrySetting
        Implements WindowSetting


        ''' <summary>
        ''' Splits the value at its first comma into a visibility word and a caption, then stores
        ''' both in ImageOverlayCell's shared fields, so the result affects every overlay cell
        ''' rather than one. It reads the value property, not a field, so on an instance built from
        ''' the window it re-applies the shared state as it currently stands.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            ' When the value has no comma, or the comma is the first character, IndexOf returns -1
            ' or 0 and both shared fields stay unchanged.
            If value.IndexOf(","c) > 0 Then
                Dim visible As String = ""
                Dim caption As String = ""
                Try

                    ' Only the first comma separates, so "VISIBLE,North, south" gives visible
                    ' "VISIBLE" and caption "North, south"; the caption starts one character past
                    ' the comma.
                    visible = value.Substring(0, value.IndexOf(","c))
                    caption = value.Substring(visible.Length + 1)
                Catch

                End Try
                ' Only the word INVISIBLE, in any case and with surrounding spaces, hides the
                ' entry; any other first part, including a misspelling, makes it visible.
                If visible.Trim.ToUpper = "INVISIBLE" Then
                    ImageOverlayCell.staticVisible = False
                Else
                    ImageOverlayCell.staticVisible = True
                End If

                ' The caption is stored untrimmed, so spaces after the comma are kept.
                ImageOverlayCell.staticCaption = caption
            End If
        End Sub

        ''' <summary>
        ''' The returned instance holds the text, so its value returns that text as given rather
        ''' than the shared state.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New LegendImageOverlayEntrySetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Legend Image Overlay Entry"
            End Get
        End Property

        ''' <summary>
        ''' When reporting from the window, it writes the shared state in the same "VISIBLE,caption"
        ''' or "INVISIBLE,caption" form that applyTo parses, so saving and restoring round-trip.
        ''' </summary>
        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_fromSource Then
                    If ImageOverlayCell.staticVisible Then
                        Return "VISIBLE," & ImageOverlayCell.staticCaption
                    Else
                        Return "INVISIBLE," & ImageOverlayCell.staticCaption
                    End If
                Else
                    Return m_data
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries the show-frame option: an instance built from the window reads the checkbox, and an
    ''' instance built by makeNew holds the parsed Boolean.
    ''' </summary>
    Private Class ShowImageFrameSetting
        Implements WindowSetting

        ''' <summary>
        ''' Stays Nothing for instances created by makeNew; value tests it to choose between the
        ''' stored Boolean and the live checkbox.
        ''' </summary>
        Private m_source As MainWindow2
        Private m_value As Boolean
        Public Sub New(ByVal value As Boolean)
            m_value = value
        End Sub

        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        ''' <summary>
        ''' Sets the checkbox to the stored Boolean unconditionally, so a parsed "no" actively
        ''' clears it.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_displayFrameOpt.Checked = m_value
        End Sub

        ''' <summary>
        ''' Only "true" or "yes", after trimming and ignoring case, give True; " Yes " gives True,
        ''' while "1", "on" or an empty string give False.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            data = data.Trim.ToLower
            If data = "true" OrElse data = "yes" Then
                Return New ShowImageFrameSetting(True)
            End If
            Return New ShowImageFrameSetting(False)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Show Image Frame"
            End Get
        End Property

        ''' <summary>
        ''' Writes "YES" or "NO"; makeNew reads "YES" back as True, and "NO" falls through to the
        ''' False branch.
        ''' </summary>
        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                Dim val As Boolean
                If m_source Is Nothing Then
                    val = m_value
                Else
                    val = m_source.m_displayFrameOpt.Checked
                End If
                If val Then
                    Return "YES"
                Else
                    Return "NO"
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stores the render mode as one of three radio options: normal surface, wireframe or points.
    ''' </summary>
    Private Class DisplaySetting
        Implements WindowSetting
        Private m_value As String
        Private m_source As MainWindow2
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        ''' <summary>
        ''' Upper-casing here lets applyTo match capitalised cases however the template spelled the
        ''' word.
        ''' </summary>
        Public Sub New(ByVal value As String)
            m_value = value.Trim.ToUpper
        End Sub

        ''' <summary>
        ''' Anything other than POINTS or WIREFRAME selects the normal surface option, including the
        ''' SURFACE that value writes and any unknown word.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            Select Case m_value
                Case "POINTS"
                    window.m_displayPointsOpt.Checked = True
                Case "WIREFRAME"
                    window.m_displayWireframeOpt.Checked = True
                Case Else
                    window.m_displayNormalOpt.Checked = True
            End Select
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New DisplaySetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Display"
            End Get
        End Property

        ''' <summary>
        ''' Tests the normal and wireframe options in turn and reports POINTS when neither is
        ''' checked, which relies on the three options being mutually exclusive.
        ''' </summary>
        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_value
                Else
                    If m_source.m_displayNormalOpt.Checked Then
                        Return "SURFACE"
                    ElseIf m_source.m_displayWireframeOpt.Checked Then
                        Return "WIREFRAME"
                    Else
                        Return "POINTS"
                    End If
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Records which point grid the window uses: either a file path or the random-grid marker.
    ''' </summary>
    Private Class GridFileSetting
        Implements WindowSetting
        Private m_value As String
        Private m_source As MainWindow2

        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal value As String)
            ' The path keeps its case, as file names on this OS are case-sensitive; "(RANDOM)"
            ' matches in any case.
            m_value = value.Trim
        End Sub

        ''' <summary>
        ''' Lets code that receives this object read the stored path; applyTo passes the object
        ''' itself as the sender of selectPointFile.
        ''' </summary>
        Public ReadOnly Property filename() As String
            Get
                Return m_value
            End Get
        End Property

        ''' <summary>
        ''' A "(RANDOM)" value in any case generates a random grid. Otherwise the file must exist
        ''' before the window is asked to load it, and a missing file is only reported in a message
        ''' box, with no other change to the window.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If m_value.ToUpper = "(RANDOM)" Then
                window.randomPointFile(Nothing, Nothing)
            Else

                If IO.File.Exists(m_value) Then
                    ' Me is passed as the sender, so the handler receives this setting object
                    ' rather than a control.
                    window.selectPointFile(Me, Nothing)
                Else
                    MsgBox("The grid file """ & m_value & """ specified by the template could not be located.", MsgBoxStyle.Exclamation)
                End If
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New GridFileSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Set"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get

                If m_source Is Nothing Then
                    Return m_value
                Else
                    ' The path is taken from the label text, so the saved value is whatever the
                    ' label currently shows.
                    Dim val As String = m_source.m_pointFileNameLbl.Text

                    ' Same label rule as the colour data file: the text before the last "(" is
                    ' kept, then trimmed, so "C:\grids\hills.grd (120 x 80)" gives
                    ' "C:\grids\hills.grd". The label must contain "(".
                    val = Microsoft.VisualBasic.Left(val, InStrRev(val, "(") - 1).Trim
                    ' A label reading "(Saved) (120 x 80)" is cut to "(Saved)" by the rule above
                    ' and saved as "(RANDOM)", so restoring it generates a new random grid instead
                    ' of looking for a file.
                    If val.ToUpper = "(SAVED)" Then
                        Return "(RANDOM)"
                    Else
                        Return val

                    End If
                End If

            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the view's horizontal shift as a Single; the other numeric view settings below follow
    ''' the same pattern, each with its own control and fallback.
    ''' </summary>
    Private Class XShiftSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As Single
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal value As Single)
            m_val = value
        End Sub

        ''' <summary>
        ''' valueRange is consulted first; when it rejects the stored number, the control keeps its
        ''' current value and no error is raised.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If window.m_viewXShift.valueRange(m_val) Then
                window.m_viewXShift.value = m_val
            End If
        End Sub

        ''' <summary>
        ''' CSng is reached only when IsSingle accepts the text, so "abc" or an empty string gives a
        ''' shift of 0 rather than an exception.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            If IsSingle(data) Then
                Return New XShiftSetting(CSng(data))
            End If
            Return New XShiftSetting(0)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "X Shift"
            End Get
        End Property

        ''' <summary>
        ''' Single.ToString and CSng both follow the current culture, so the text round-trips when
        ''' it is saved and loaded under the same regional settings.
        ''' </summary>
        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val.ToString
                Else
                    Return m_source.m_viewXShift.value.ToString
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Works like the X shift for the vertical shift, again with 0 as the fallback for text that is
    ''' not a number.
    ''' </summary>
    Private Class YShiftSetting
        Implements WindowSetting
        Private m_val As Single
        Private m_source As MainWindow2
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal val As Single)
            m_val = val
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If window.m_viewYShift.valueRange(m_val) Then
                window.m_viewYShift.value = m_val
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            If IsSingle(data) Then
                Return New YShiftSetting(CSng(data))
            End If
            Return New YShiftSetting(0)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Y Shift"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val.ToString
                Else
                    Return m_source.m_viewYShift.value.ToString
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the view width; text that is not a number falls back to 100 rather than 0.
    ''' </summary>
    Private Class WidthSetting
        Implements WindowSetting
        Private m_val As Single
        Private m_source As MainWindow2

        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal val As Single)
            m_val = val
        End Sub


        ''' <summary>
        ''' As with the shifts, only a value that the control's valueRange accepts reaches the width
        ''' control.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If window.m_viewWidth.valueRange(m_val) Then
                window.m_viewWidth.value = m_val
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            If IsSingle(data) Then
                Return New WidthSetting(CSng(data))
            End If
            Return New WidthSetting(100)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Width"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val.ToString
                Else
                    Return m_source.m_viewWidth.value.ToString
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the view depth, falling back to 100 when the text is not a number.
    ''' </summary>
    Private Class DepthSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As Single
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal val As Single)
            m_val = val
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If window.m_viewDepth.valueRange(m_val) Then
                window.m_viewDepth.value = m_val
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            If IsSingle(data) Then
                Return New DepthSetting(CSng(data))
            End If
            Return New DepthSetting(100)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Depth"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val.ToString
                Else
                    Return m_source.m_viewDepth.value.ToString
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the view height; its fallback of 25 is a quarter of the width and depth fallbacks.
    ''' </summary>
    Private Class HeightSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As Single
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal val As Single)
            m_val = val
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If window.m_viewHeight.valueRange(m_val) Then
                window.m_viewHeight.value = m_val
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            If IsSingle(data) Then
                Return New HeightSetting(CSng(data))
            End If
            Return New HeightSetting(25)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Height"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val.ToString
                Else
                    Return m_source.m_viewHeight.value.ToString
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Round-trips the lock-aspect checkbox through the same YES/NO output and yes/true parsing as
    ''' the frame option.
    ''' </summary>
    Private Class LockAspectRatioSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As Boolean
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal val As Boolean)
            m_val = val
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            ' Assigning Checked raises the checkbox's CheckedChanged event when the state changes,
            ' so any handlers attached to it run during restore.
            window.m_viewLockAspectOpt.Checked = m_val
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            data = data.Trim.ToLower
            If data = "yes" OrElse data = "true" Then
                Return New LockAspectRatioSetting(True)
            End If
            Return New LockAspectRatioSetting(False)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Lock Aspect Ratio"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                Dim val As Boolean
                If m_source Is Nothing Then
                    val = m_val
                Else
                    val = m_source.m_viewLockAspectOpt.Checked
                End If
                If val Then
                    Return "YES"
                Else
                    Return "NO"
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the view pitch; text that is not a number gives -60.
    ''' </summary>
    Private Class PitchSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As Single
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal val As Single)
            m_val = val
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If window.m_viewPitch.valueRange(m_val) Then
                window.m_viewPitch.value = m_val
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            If IsSingle(data) Then
                Return New PitchSetting(CSng(data))
            End If
            Return New PitchSetting(-60)
        End Function


        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Pitch"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val.ToString
                Else
                    Return m_source.m_viewPitch.value.ToString
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the view roll, with -45 as the fallback for text that is not a number.
    ''' </summary>
    Private Class RollSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As Single
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal val As Single)
            m_val = val
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If window.m_viewRoll.valueRange(m_val) Then
                window.m_viewRoll.value = m_val
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            If IsSingle(data) Then
                Return New RollSetting(CSng(data))
            End If
            Return New RollSetting(-45)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Roll"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val.ToString
                Else
                    Return m_source.m_viewRoll.value.ToString
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Round-trips the lighting checkbox as YES/NO, accepting yes or true when loading.
    ''' </summary>
    Private Class EnableLightingSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As Boolean
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal val As Boolean)
            m_val = val
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_lightOption.Checked = m_val
        End Sub

        ''' <summary>
        ''' Any other word, including "on" or "1", leaves lighting disabled when the template is
        ''' applied.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            data = data.Trim.ToLower
            If data = "yes" OrElse data = "true" Then
                Return New EnableLightingSetting(True)
            End If
            Return New EnableLightingSetting(False)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Enable Lighting"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                Dim val As Boolean
                If m_source Is Nothing Then
                    val = m_val
                Else
                    val = m_source.m_lightOption.Checked
                End If
                If val Then
                    Return "YES"
                Else
                    Return "NO"
                End If
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Stores the colour shown as the light colour swatch's BackColor; Color.White is given to
    ''' getColor as its third argument when parsing.
    ''' </summary>
    Private Class LightColorSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_color As Color
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal color As Color)
            m_color = color
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_lightColor.BackColor = m_color
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New LightColorSetting(getColor(data, ","c, Color.White))
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Light Color"
            End Get
        End Property

        ''' <summary>
        ''' Both branches format with getColorString and a comma, the same separator makeNew passes
        ''' to getColor, so a saved colour is parsed with the separator it was written with.
        ''' </summary>
        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return getColorString(m_color, ","c)
                Else
                    Return getColorString(m_source.m_lightColor.BackColor, ","c)
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Works like the light colour setting but for the ambient swatch, with Color.Black given to
    ''' getColor.
    ''' </summary>
    Private Class AmbientColorSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_color As Color
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal color As Color)
            m_color = color
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_lightAmbient.BackColor = m_color
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New AmbientColorSetting(getColor(data, ","c, Color.Black))
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Ambient Color"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return getColorString(m_color, ","c)
                Else
                    Return getColorString(m_source.m_lightAmbient.BackColor, ","c)
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stores which of six light-direction radio options is selected, as a compass word or IN.
    ''' </summary>
    Private Class LightPositionSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_pos As String
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal pos As String)
            m_pos = pos.Trim.ToUpper
        End Sub

        ''' <summary>
        ''' NORTH-EAST has no case of its own: it, an empty value and any unknown word all select
        ''' the north-east option.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            Select Case m_pos
                Case "WEST"
                    window.m_lightW.Checked = True
                Case "NORTH-WEST"
                    window.m_lightNW.Checked = True
                Case "NORTH"
                    window.m_lightN.Checked = True
                Case "EAST"
                    window.m_lightE.Checked = True
                Case "IN"
                    window.m_lightIn.Checked = True
                Case Else
                    window.m_lightNE.Checked = True
            End Select
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New LightPositionSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Position"
            End Get
        End Property

        ''' <summary>
        ''' Options are tested in a fixed order, and IN is reported when none of the first five is
        ''' checked, so every word written here is one that applyTo recognises.
        ''' </summary>
        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_pos
                Else
                    If m_source.m_lightW.Checked Then
                        Return "WEST"
                    ElseIf m_source.m_lightNW.Checked Then
                        Return "NORTH-WEST"
                    ElseIf m_source.m_lightN.Checked Then
                        Return "NORTH"
                    ElseIf m_source.m_lightNE.Checked Then
                        Return "NORTH-EAST"
                    ElseIf m_source.m_lightE.Checked Then
                        Return "EAST"
                    Else
                        Return "IN"
                    End If
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Maps the scheme combo box index to a word: 0 is single colour, 1 is gradient and 2 is
    ''' ranges. Indices 3 and 4 are the gradient and ranges variants that ColorDataFileSetting
    ''' selects when a data file is used.
    ''' </summary>
    Private Class ColoringSchemeSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_value As String
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal value As String)
            m_value = value.Trim.ToUpper
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo

            ' SINGLE, which value writes for index 0, is handled by Case Else together with any
            ' unknown word.
            Select Case m_value
                Case "GRADIENT"
                    window.m_colorSchemeOpt.SelectedIndex = 1

                Case "RANGES"
                    window.m_colorSchemeOpt.SelectedIndex = 2

                Case Else
                    window.m_colorSchemeOpt.SelectedIndex = 0

            End Select
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New ColoringSchemeSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Scheme"
            End Get
        End Property

        ''' <summary>
        ''' Indices 3 and 4 are reported as their plain counterparts, so a saved scheme restores
        ''' only to 0, 1 or 2; ColorDataFileSetting then moves it to 3 or 4 when a file or random
        ''' set is named.
        ''' </summary>
        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_value
                Else
                    Select Case m_source.m_colorSchemeOpt.SelectedIndex
                        Case 0
                            Return "SINGLE"
                        Case 1, 3
                            Return "GRADIENT"
                        Case 2, 4
                            Return "RANGES"
                    End Select
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stores the single-colour swatch's BackColor, parsed with Color.Black as getColor's third
    ''' argument.
    ''' </summary>
    Private Class SingleColorSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_color As Color
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal color As Color)
            m_color = color
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_colorSchemeColorPic.BackColor = m_color
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New SingleColorSetting(getColor(data, ","c, Color.Black))
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Single Color"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return getColorString(m_color, ","c)
                Else
                    Return getColorString(m_source.m_colorSchemeColorPic.BackColor, ","c)
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Records the colouring data file, the random-set marker or (NONE). When applied, it also
    ''' moves the scheme index between the plain variants and the data-driven ones.
    ''' </summary>
    Private Class ColorDataFileSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_val As String
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub New(ByVal value As String)
            ' The path is only trimmed here, so it keeps its case; the special values "(none)" and
            ' "(random set)" are matched case-insensitively in applyTo.
            m_val = value.Trim
        End Sub

        ''' <summary>
        ''' Lets code that receives this object read the stored path; applyTo passes the object
        ''' itself as the sender of loadColorFile.
        ''' </summary>
        Public ReadOnly Property filename() As String
            Get
                Return m_val
            End Get
        End Property

        ''' <summary>
        ''' The outcome depends on the scheme index already in the window, so this must run after
        ''' ColoringSchemeSetting, whose applyTo would otherwise overwrite the index chosen here.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If m_val.ToLower = "(none)" Then
                ' For "(none)", index 3 becomes 1 and index 4 becomes 2; indices 0 to 2 are
                ' already plain and stay as they are.
                Select Case window.m_colorSchemeOpt.SelectedIndex
                    Case 3
                        window.m_colorSchemeOpt.SelectedIndex = 1
                    Case 4
                        window.m_colorSchemeOpt.SelectedIndex = 2
                End Select
            ElseIf m_val.ToLower = "(random set)" Then
                ' A random set gets a data-driven scheme: single colour (0) and gradient (1) both
                ' become 3, ranges (2) becomes 4, and 3 or 4 stay unchanged.
                Select Case window.m_colorSchemeOpt.SelectedIndex
                    Case 0, 1
                        window.m_colorSchemeOpt.SelectedIndex = 3
                    Case 2
                        window.m_colorSchemeOpt.SelectedIndex = 4
                End Select
                ' The index is switched before this call, so the random set is made with a
                ' data-driven scheme already selected.
                window.setRandomColorFile(Nothing, Nothing)
            ElseIf IO.File.Exists(m_val) Then
                Select Case window.m_colorSchemeOpt.SelectedIndex
                    Case 0, 1
                        window.m_colorSchemeOpt.SelectedIndex = 3
                    Case 2
                        window.m_colorSchemeOpt.SelectedIndex = 4
                End Select
                window.loadColorFile(Me, Nothing)
            Else
                ' A missing file is only reported; in this branch the scheme index is left
                ' untouched.
                MsgBox("The coloring data file specified by the template, """ & m_val & """, cannot be located.", MsgBoxStyle.Exclamation)
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New ColorDataFileSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return "Data File"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                If m_source Is Nothing Then
                    Return m_val
                Else
                    ' Only the data-driven indices report a file name. The label text before its
                    ' last "(" is kept and trimmed, so "D:\colours\heights.txt (12 colours)" gives
                    ' "D:\colours\heights.txt"; the label must contain "(".
                    If m_source.m_colorSchemeOpt.SelectedIndex = 3 Or m_source.m_colorSchemeOpt.SelectedIndex = 4 Then
                        Return Microsoft.VisualBasic.Left(m_source.m_colorSchemeDataFileLbl.Text, InStrRev(m_source.m_colorSchemeDataFileLbl.Text, "(") - 1).Trim
                    Else
                        ' applyTo matches this marker case-insensitively and returns the scheme to
                        ' its plain variant.
                        Return "(NONE)"
                    End If
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One entry of the colour list: a threshold value, an optional legend text and a colour, saved
    ''' as "value|legend|colour" under a generated name.
    ''' </summary>
    Private Class ColorListItemSetting
        Implements SelfNamedWindowSetting
        ''' <summary>
        ''' Shared by every instance and only ever incremented, so each new instance from either
        ''' constructor takes the next name: "Color 0", then "Color 1", and so on.
        ''' </summary>
        Private Shared m_counter As Integer
        Private m_legendString As String
        Private m_name As String
        Private m_color As Color
        Private m_value As Single
        Public Sub New(ByVal item As ColorControl)
            m_name = "Color " & m_counter
            m_counter += 1
            m_color = item.color
            m_value = item.value
            ' An auto-drawn entry is saved with an empty legend, so on restore applyTo uses the
            ' two-argument addColor for it, as it does for an entry without a legend.
            If Not item.autoDraw Then
                m_legendString = item.legendString
            Else
                m_legendString = ""
            End If
        End Sub

        Public Sub New(ByVal data As String)
            m_name = "Color " & m_counter
            m_counter += 1
            If data.Trim.Length = 0 Then
                m_color = Color.Red
                m_value = 0
            Else
                ' "12.5|Lowlands|colour text" gives value 12.5, legend "Lowlands" and the parsed
                ' colour. A legend that contains "|" splits into more than three parts and, like
                ' an empty or non-numeric entry, falls back to red at value 0.
                Dim parts() As String = data.Trim.Split(New Char() {"|"c})
                If parts.Length <> 3 Then
                    m_color = Color.Red
                    m_value = 0
                ElseIf IsSingle(parts(0)) = False Then
                    m_color = Color.Red
                    m_value = 0
                Else
                    m_value = CSng(parts(0))
                    m_legendString = parts(1)
                    m_color = getColor(parts(2), ","c, Color.Red)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Accepts any "Color &lt;number&gt;" name regardless of case and surrounding spaces, such
        ''' as " color 12 "; the number need not equal this instance's own, so one instance
        ''' recognises every such name.
        ''' </summary>
        Public Function nameMatch(ByVal name As String) As Boolean Implements SelfNamedWindowSetting.nameMatch
            Dim nm As String = name.Trim.ToLower
            If nm.StartsWith("color ") AndAlso IsNumeric(nm.Substring("color ".Length)) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            ' In the fallback branches the legend stays Nothing; VB's = treats Nothing as equal to
            ' "", so those entries also use the two-argument addColor.
            If m_legendString = "" Then
                window.m_colorList.addColor(m_value, m_color)
            Else
                window.m_colorList.addColor(m_value, m_color, m_legendString, True)
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New ColorListItemSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                ' & formats the Single with the current culture, and CSng in the parsing
                ' constructor reads it back with the current culture too.
                Return m_value & "|" & m_legendString & "|" & getColorString(m_color, ","c)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One boundary file entry, saved as "path|override|style template" under a generated "File N"
    ''' name.
    ''' </summary>
    Private Class BoundaryListItemSetting
        Implements SelfNamedWindowSetting
        ''' <summary>
        ''' Counts separately from the colour entries' counter, so the first boundary entry is "File
        ''' 0" even after several colour entries have been created.
        ''' </summary>
        Private Shared m_counter As Integer
        Private m_filename As String
        Private m_style As LineStyles.LineStyle
        Private m_name As String
        Private m_override As String
        Public Sub New(ByVal filename As String, ByVal style As LineStyles.LineStyle, ByVal overrideString As String)
            m_name = "File " & m_counter
            m_counter += 1
            m_filename = filename
            m_style = style
            m_override = overrideString
        End Sub

        Public Sub New(ByVal data As String)
            m_name = "File " & m_counter
            m_counter += 1
            ' An asterisk marks unusable data. An empty entry, or one that does not split into
            ' exactly three parts, leaves the override and style unset, and applyTo then only
            ' reports a syntax error.
            If data.Trim.Length = 0 Then
                m_filename = "*"
            Else
                Dim parts() As String = data.Trim.Split(New Char() {"|"c})
                If parts.Length <> 3 Then
                    m_filename = "*"
                Else
                    m_filename = parts(0)
                    m_override = parts(1)
                    ' The style text that value writes through getTemplateString is read back here
                    ' through restoreStyle.
                    m_style = LineStyles.PickLineStyle.restoreStyle(New LineStyles.LineStyle.TemplateString(parts(2)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Any "File &lt;number&gt;" name matches, ignoring case and surrounding spaces, in the
        ''' same way as the colour entries.
        ''' </summary>
        Public Function nameMatch(ByVal name As String) As Boolean Implements SelfNamedWindowSetting.nameMatch
            Dim nm As String = name.Trim.ToLower
            If nm.StartsWith("file ") AndAlso IsNumeric(nm.Substring("file ".Length)) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The existence check runs first inside a Try, so a path that File.Exists cannot handle
        ''' counts as not found. The "*" marker is tested before the found flag, so bad data is
        ''' reported as a syntax error rather than as a missing file.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            Dim found As Boolean = False
            Try
                found = IO.File.Exists(m_filename)
            Catch

            End Try
            If m_filename = "*" Then
                MsgBox("There was a syntax error in the template file's boundary files section", MsgBoxStyle.Exclamation)
            ElseIf Not found Then
                MsgBox("A boundary file specified by the template, """ & m_filename & ","" could not be found, and cannot be loaded.", MsgBoxStyle.Exclamation)
            ElseIf m_override = "" Then
                window.m_boundaryList.addFile(m_filename, m_style)
            Else
                window.m_boundaryList.addFile(m_filename, m_style, m_override)
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New BoundaryListItemSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements WindowSetting.name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property value() As String Implements WindowSetting.value
            Get
                Return m_filename & "|" & m_override & "|" & m_style.getTemplateString.ToString
            End Get
        End Property

    End Class


    Partial Private Class ImageOverlaySetting
        Implements WindowSetting
        ''' <summary>
        ''' Kept exactly as given, without the trimming that most other text-based settings apply in
        ''' their constructors.
        ''' </summary>
        Private m_filename As String
        Private m_source As MainWindow2
        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub
        Public Sub New(ByVal filename As String)
            m_filename = filename
        End Sub

    End Class
#End Region

End Class
