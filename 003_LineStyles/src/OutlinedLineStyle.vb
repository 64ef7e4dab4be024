''' <summary>
''' Lets a user pick a thickness, border width, inner colour and border colour for a line, and draws
''' lines as a wide border-coloured stroke with a narrower inner stroke on top. The same object is
''' both the line style and its own settings panel, so drawing always reads the current panel
''' values. Settings can leave and return three ways: as a serializable Snapshot, as a
''' comma-separated template string, or as a fresh default copy through procreate. Any edit to a
''' value or colour raises settingsChanged so the host can redraw.
''' </summary>
Public Class OutlinedLineStyle
    Implements LineStyle

    ''' <summary>
    ''' Serializable copy of the four settings, taken once at construction so later edits to the
    ''' panel do not change it.
    ''' </summary>
    <System.Serializable()> Public Class Snapshot
        Implements LineStyle.Snapshot

        ' this class holds info needed to save or transfer settings in this control
        Private m_thickness As Integer
        Private m_border As Integer
        Private m_color As Color
        Private m_borderColor As Color
        Public Sub New(ByVal outline As OutlinedLineStyle)
            If outline Is Nothing Then Throw New ArgumentNullException
            Me.m_thickness = CInt(outline.m_txtThickness.Value)
            Me.m_border = CInt(outline.m_txtBorder.Value)
            Me.m_color = outline.m_cmdInnerColor.BackColor
            Me.m_borderColor = outline.m_cmdBorderColor.BackColor
        End Sub
        Public ReadOnly Property thickness() As Integer
            Get
                Return Me.m_thickness
            End Get
        End Property
        Public ReadOnly Property borderThickness() As Integer
            Get
                Return Me.m_border
            End Get
        End Property
        Public ReadOnly Property color() As Color
            Get
                Return Me.m_color
            End Get
        End Property
        Public ReadOnly Property borderColor() As Color
            Get
                Return Me.m_borderColor
            End Get
        End Property
        ''' <summary>
        ''' Tells the receiver which style class can rebuild itself from this snapshot.
        ''' </summary>
        Public ReadOnly Property parentType() As System.Type Implements LineStyle.Snapshot.parentType
            Get
                Return GetType(OutlinedLineStyle)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Rebuilds a style from a snapshot; assigning the values here raises settingsChanged just as a
    ''' user edit would.
    ''' </summary>
    Public Sub New(ByVal snapshot As OutlinedLineStyle.Snapshot)
        ' The default constructor must run first so the controls exist before their values are
        ' set.
        Me.New()
        If snapshot Is Nothing Then Throw New ArgumentException
        With snapshot
            Me.m_txtThickness.Value = .thickness
            Me.m_txtBorder.Value = .borderThickness
            Me.m_cmdInnerColor.BackColor = .color
            Me.m_cmdBorderColor.BackColor = .borderColor
        End With
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Event settingsChanged As LineStyle.settingsChangedEventHandler Implements LineStyle.settingsChanged

    ''' <summary>
    ''' Keeps all four labels the same width so the first column lines up with other styles' panels.
    ''' </summary>
    Public Property configCol1Width() As Integer Implements LineStyle.configCol1Width
        Get
            Return Me.m_lblThickness.Width
        End Get
        Set(ByVal Value As Integer)
            Me.m_lblThickness.Width = Value
            Me.m_lblBorder.Width = Value

            Me.m_lblInnerColor.Width = Value
            Me.m_lblBorderColor.Width = Value
        End Set
    End Property

    ''' <summary>
    ''' Moves the inputs and colour buttons to the new left edge and stretches them to the panel's
    ''' right edge, e.g. a 200-wide panel with Value 80 gives 120-wide inputs.
    ''' </summary>
    Public Property configCol2Left() As Integer Implements LineStyle.configCol2Left
        Get
            Return Me.m_txtThickness.Left
        End Get
        Set(ByVal Value As Integer)
            Me.m_txtThickness.Left = Value
            Me.m_txtBorder.Left = Value

            Me.m_cmdInnerColor.Left = Value
            Me.m_cmdBorderColor.Left = Value

            Me.m_txtThickness.Width = Me.Width - Value
            Me.m_txtBorder.Width = Me.Width - Value

            Me.m_cmdInnerColor.Width = Me.Width - Value
            Me.m_cmdBorderColor.Width = Me.Width - Value
        End Set
    End Property

    Private m_owner As Form
    ''' <summary>
    ''' Records the owning form and hands back this object itself as the settings panel.
    ''' </summary>
    Public ReadOnly Property configurationControl(ByVal owner As Form) As Control Implements LineStyle.configurationControl
        Get
            Me.m_owner = owner
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' A single segment is drawn as a two-point polyline so it gets the same outline treatment.
    ''' </summary>
    Public Sub drawLine(ByVal g As Graphics, ByVal p1 As PointF, ByVal p2 As PointF) Implements LineStyle.drawLine
        Me.drawLines(g, New PointF() {p1, p2})
    End Sub
    ''' <summary>
    ''' Pen widths are divided by the scale LineStyleBase.transformScale reports for g, so they stay
    ''' constant under a scaled transform.
    ''' </summary>
    Public Sub drawLines(ByVal g As Graphics, ByVal points() As PointF) Implements LineStyle.drawLines
        Dim scale As Single = LineStyleBase.transformScale(g)
        Dim innerpen As New Pen(Me.m_cmdInnerColor.BackColor, CSng(Me.m_txtThickness.Value) / scale)
        ' Outer width is thickness plus a border on each side, e.g. thickness 3 and border 1 give
        ' 5, leaving 1 unit of border colour showing on either side of the inner stroke.
        Dim outerpen As New Pen(Me.m_cmdBorderColor.BackColor, CSng(Me.m_txtThickness.Value + 2 * Me.m_txtBorder.Value) / scale)
        Try
            ' The outer stroke is drawn first so the inner stroke covers its centre.
            g.DrawLines(outerpen, points)
            g.DrawLines(innerpen, points)
        Finally
            outerpen.Dispose()
            innerpen.Dispose()
        End Try
    End Sub
    Public Overloads Overrides Function ToString() As String Implements LineStyle.ToString
        Return "Outlined"
    End Function

    ''' <summary>
    ''' Clicks on the numeric inputs also raise the event, not only value and colour changes.
    ''' </summary>
    Private Sub changed(ByVal sender As System.Object, ByVal args As System.EventArgs) Handles m_txtThickness.ValueChanged, m_cmdInnerColor.BackColorChanged, m_cmdBorderColor.BackColorChanged, m_txtBorder.ValueChanged, m_txtThickness.Click, m_txtBorder.Click
        RaiseEvent settingsChanged(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' Shared by both colour buttons; the clicked button is the one whose colour is edited.
    ''' </summary>
    Private Sub selectColor(ByVal sender As System.Object, ByVal args As System.EventArgs) Handles m_cmdInnerColor.Click, m_cmdBorderColor.Click
        Dim button As Button = CType(sender, Button)
        Dim chooser As New SWColorChooser.ColorPicker(button.BackColor)
        chooser.enableAddButton = False
        ' Setting BackColor fires BackColorChanged, which raises settingsChanged; a cancelled
        ' dialog leaves the colour untouched.
        If chooser.showDialog = DialogResult.OK Then
            button.BackColor = chooser.color
        End If
    End Sub


    Public Function procreate() As LineStyle Implements LineStyle.procreate
        Return New OutlinedLineStyle()
    End Function
    Public Function procreate(ByVal snapshot As LineStyle.Snapshot) As LineStyle Implements LineStyle.procreate
        If snapshot Is Nothing Then Throw New ArgumentNullException
        ' Only this class's own snapshot type is accepted, so snapshots from other styles are
        ' rejected.
        If Not TypeOf snapshot Is OutlinedLineStyle.Snapshot Then Throw New ArgumentException
        Return New OutlinedLineStyle(CType(snapshot, OutlinedLineStyle.Snapshot))
    End Function
    Public Function getSnapshot() As LineStyle.Snapshot Implements LineStyle.getSnapshot
        Return New OutlinedLineStyle.Snapshot(Me)
    End Function
    Public Function getTemplateString() As LineStyle.TemplateString Implements LineStyle.getTemplateString
        ' Format is thickness,border,inner,border colour; colours use '.' internally so the string
        ' splits into exactly four fields.
        Return New LineStyle.TemplateString(Me.GetType, _
            CStr(Me.m_txtThickness.Value) + "," + CStr(Me.m_txtBorder.Value) + "," + _
                getColorString(Me.m_cmdInnerColor.BackColor, "."c) + "," + getColorString(Me.m_cmdBorderColor.BackColor, "."c))
    End Function
    Public Function procreate(ByVal templateString As LineStyle.TemplateString) As LineStyle Implements LineStyle.procreate
        Dim data As String = templateString.data
        Dim params() As String = data.Split(","c)
        ' Anything other than four comma-separated fields is rejected before a style is built.
        If params.Length <> 4 Then Throw New ArgumentException
        Dim out As OutlinedLineStyle = New OutlinedLineStyle
        With out
            ' Fields are applied in order, so a value that fails to convert leaves it and the
            ' later fields at their defaults, with red and black as the colour fallbacks.
            Try
                .m_txtThickness.Value = CInt(params(0))
                .m_txtBorder.Value = CInt(params(1))
                .m_cmdInnerColor.BackColor = getColor(params(2), "."c, Color.Red)
                .m_cmdBorderColor.BackColor = getColor(params(3), "."c, Color.Black)
            Catch ex As Exception

            End Try
        End With
        Return out
    End Function
End Class
