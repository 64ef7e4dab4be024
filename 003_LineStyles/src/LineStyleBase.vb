' Abstract base for line styles, where each style is also the control that edits it
' (InitializeComponent builds it, and configurationControl returns Me). Thickness lives in a
' numeric control and colour in a button's BackColor, and edits to either raise settingsChanged.
' That state can be saved either as a serializable Snapshot (type, colour, thickness) or as a
' TemplateString "thickness,r.g.b". Either form can later be applied to a fresh instance made by
' procreate. Subclasses supply the drawing, the name, the type and the plain procreate.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Public MustInherit Class LineStyleBase
  Implements LineStyle

  Private m_owner As Form

  Public Sub New()
    InitializeComponent()
  End Sub

#Region " LineStyle interface "

  Public MustOverride Sub drawLine( _
        ByVal g As System.Drawing.Graphics, _
        ByVal p1 As System.Drawing.PointF, _
        ByVal p2 As System.Drawing.PointF) _
      Implements LineStyle.drawLine

  Public MustOverride Sub drawLines( _
        ByVal g As System.Drawing.Graphics, _
        ByVal points() As System.Drawing.PointF) _
      Implements LineStyle.drawLines

  ''' <summary>
  ''' The X scale of g's transform. Pen widths are divided by it so a line keeps its on-screen
  ''' width under zoom; the Matrix copy that g.Transform returns is disposed here.
  ''' </summary>
  Friend Shared Function transformScale(ByVal g As System.Drawing.Graphics) As Single
    Dim m As Matrix = g.Transform
    transformScale = m.Elements(0)
    m.Dispose()
  End Function

  ''' <summary>
  ''' This accessor should only return some permanent value.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Protected MustOverride ReadOnly Property styleName() As String

  Protected MustOverride ReadOnly Property subclassType() As Type
  Public MustOverride Function procreate() As LineStyle Implements LineStyle.procreate
  Public MustOverride Function procreate(ByVal snapshot As LineStyle.Snapshot) As LineStyle _
      Implements LineStyle.procreate

  Public Property thickness() As Integer
    Get
      Return CInt(Me.m_txtThickness.Value)
    End Get
    Set(ByVal Value As Integer)
      ' Valid thickness is 1 through 10 inclusive; for example 0 or 11 throws and leaves the
      ' control unchanged.
      If Value < 1 Or Value > 10 Then
        Throw New ArgumentOutOfRangeException()
      Else
        Me.m_txtThickness.Value = CDec(Value)
      End If
    End Set
  End Property

  Public Property color() As System.Drawing.Color
    Get
      Return Me.m_cmdColor.BackColor
    End Get
    Set(ByVal Value As System.Drawing.Color)
      Me.m_cmdColor.BackColor = Value
    End Set
  End Property

  Public Property configCol1Width() As Integer Implements LineStyle.configCol1Width
    Get
      Return Me.m_lblColor.Width
    End Get
    Set(ByVal Value As Integer)
      Me.m_lblColor.Width = Value
      Me.m_lblThickness.Width = Value
    End Set
  End Property

  Public Property configCol2Left() As Integer Implements LineStyle.configCol2Left
    Get
      Return Me.m_txtThickness.Left
    End Get
    Set(ByVal Value As Integer)
      ' The thickness box and colour button share the second column, and their width is the rest
      ' of the control. For example, Width 200 and Value 80 give both a width of 120.
      Me.m_txtThickness.Left = Value
      Me.m_cmdColor.Left = Value
      Me.m_txtThickness.Width = Me.Width - Value
      Me.m_cmdColor.Width = Me.m_txtThickness.Width
    End Set
  End Property

  Public ReadOnly Property configurationControl(ByVal owner As Form) As System.Windows.Forms.Control _
      Implements LineStyle.configurationControl
    Get
      ' The owner is recorded on every read of this property, and the style itself is returned as
      ' the control.
      Me.m_owner = owner
      Return Me
    End Get
  End Property

  Public Overrides Function ToString() As String Implements LineStyle.toString
    Return Me.styleName
  End Function

  Public Event settingsChanged( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Implements LineStyle.settingsChanged

  ''' <summary>
  ''' Setting the colour from code also raises this, as do pickColor, applyTemplate and
  ''' Snapshot.applyTo, because all of them assign BackColor or Value.
  ''' </summary>
  Private Sub changed( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles m_txtThickness.ValueChanged, m_cmdColor.BackColorChanged, m_txtThickness.Click

    RaiseEvent settingsChanged(Me, New EventArgs)
  End Sub

  Private Sub pickColor( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles m_cmdColor.Click

    Dim colorPicker As New SWColorChooser.ColorPicker(Me.m_cmdColor.BackColor)
    colorPicker.enableAddButton = False
    ' The colour only changes when showDialog returns 1; any other result leaves the button colour
    ' as it was.
    If colorPicker.showDialog = 1 Then
      Me.m_cmdColor.BackColor = colorPicker.color
    End If
  End Sub

  Public Function getSnapshot() As LineStyle.Snapshot Implements LineStyle.getSnapshot
    Return New Snapshot(Me)
  End Function

  Public Function getTemplateString() As LineStyle.TemplateString Implements LineStyle.getTemplateString
    ' The colour uses '.' so that it cannot clash with the ',' between fields. For example,
    ' thickness 3 and colour (255,0,128) give "3,255.0.128".
    Dim colorstring As String = Utilities.getColorString(Me.m_cmdColor.BackColor, "."c)
    Return New LineStyle.TemplateString(Me.subclassType, _
        CStr(Me.m_txtThickness.Value) & "," & colorstring)
  End Function

  Protected Sub applyTemplate(ByVal template As LineStyle.TemplateString)
    Dim data() As String = template.data.Split(","c)
    ' The data must split into exactly two fields. Within the Try, failures are swallowed: a bad
    ' thickness skips the colour line, and a malformed colour falls back to black through
    ' getColor.
    If data.Length <> 2 Then Throw New ArgumentException()
    Try
      Me.m_txtThickness.Value = CInt(data(0))
      Me.m_cmdColor.BackColor = Utilities.getColor(data(1), "."c, Color.Black)
    Catch
    End Try
  End Sub

  Public Function procreate(ByVal templateString As LineStyle.TemplateString) As LineStyle _
      Implements LineStyle.procreate

    ' This relies on the subclass's parameterless procreate returning a LineStyleBase, or the cast
    ' throws.
    Dim thisStyle As LineStyleBase = CType(Me.procreate(), LineStyleBase)
    thisStyle.applyTemplate(templateString)
    Return thisStyle
  End Function

#End Region

  <Serializable()> _
  Public Class Snapshot : Implements LineStyle.Snapshot

    Public Sub New(ByVal fromLineStyle As LineStyleBase)
      If fromLineStyle Is Nothing Then Throw New ArgumentNullException()
      ' applyTo later compares this to the target's GetType, so subclassType must return the
      ' concrete runtime type, or applyTo always throws.
      Me.m_parentType = fromLineStyle.subclassType
      Me.m_color = fromLineStyle.m_cmdColor.BackColor
      Me.m_thickness = CInt(fromLineStyle.m_txtThickness.Value)
    End Sub

    Public ReadOnly Property parentType() As Type Implements LineStyle.Snapshot.parentType
      Get
        Return Me.m_parentType
      End Get
    End Property

    Public Sub applyTo(ByVal style As LineStyleBase)
      If style Is Nothing Then Throw New ArgumentNullException()
      If Not style.GetType.Equals(Me.m_parentType) Then Throw New ArgumentException()
      style.m_cmdColor.BackColor = Me.m_color
      ' Colour is set before thickness, and each assignment can raise settingsChanged on its own.
      style.m_txtThickness.Value = CDec(Me.m_thickness)
    End Sub

    Private m_parentType As Type
    Private m_color As Color
    Private m_thickness As Integer

  End Class

End Class
