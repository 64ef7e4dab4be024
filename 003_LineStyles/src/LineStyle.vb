Public Interface LineStyle

    ' Draws a line using the specified Graphics context
    Sub drawLine(ByVal g As Graphics, ByVal p1 As PointF, ByVal p2 As PointF)
    ''' <summary>
    ''' Draws the points in order as one connected line.
    ''' </summary>
    Sub drawLines(ByVal g As Graphics, ByVal points() As PointF)

#Region "User Interface Methods And Properties"
    Function toString() As String

    Property configCol1Width() As Integer
    Property configCol2Left() As Integer
    ''' <summary>
    ''' Default property. The owner form is handed to the control, and the dialog passes its own
    ''' owner or itself.
    ''' </summary>
    Default ReadOnly Property configurationControl(ByVal owner As Form) As Control

#Region "Change Event"
    ''' <summary>
    ''' Raised when the user changes a setting. The dialog redraws its preview in response.
    ''' </summary>
    Event settingsChanged(ByVal sender As Object, ByVal args As EventArgs)
#End Region
#End Region

#Region "Generation Methods"

    ' Constructs a LineStyle using the default value of this object
    Function procreate() As LineStyle

    Interface Snapshot
        ''' <summary>
        ''' The concrete LineStyle type that can rebuild itself from this snapshot. restoreStyle
        ''' requires an exact type match.
        ''' </summary>
        ReadOnly Property parentType() As System.Type
    End Interface

    Function getSnapshot() As Snapshot
    Function procreate(ByVal snapshot As Snapshot) As LineStyle

    ''' <summary>
    ''' Text form "typeName;data". For example, DottedLineStyle with data "abc" becomes
    ''' "LineStyles.DottedLineStyle;abc".
    ''' </summary>
    Class TemplateString
        Private m_typeName As String, m_data As String
        Public Sub New(ByVal type As Type, ByVal data As String)
            ' ';' is the separator, so data containing it could not be parsed back.
            If data.IndexOf(";"c) <> -1 Then Throw New ArgumentException
            m_typeName = type.ToString
            m_data = data
        End Sub
        Public Sub New(ByVal fromTemplate As String)
            ' Exactly one ';' is required; none or several throws. Only the type name is trimmed,
            ' and data keeps its spaces.
            Dim portions() As String = fromTemplate.Split(New Char() {";"c})
            If portions.Length <> 2 Then Throw New ArgumentException
            m_typeName = portions(0).Trim
            m_data = portions(1)
        End Sub
        Public ReadOnly Property typeName() As String
            Get
                Return m_typeName
            End Get
        End Property
        Public ReadOnly Property data() As String
            Get
                Return m_data
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return m_typeName & ";" & m_data
        End Function
    End Class
    Function getTemplateString() As TemplateString
    Function procreate(ByVal templateString As TemplateString) As LineStyle

#End Region

    ' Comments:
    '    CONCEPT: Lines have state that can be saved and restored.
    '             For this reason there's the Procreate method.  When
    '             the Procreate method is called on a LineStyle object
    '             the state that object is in right now (it's settings)
    '             is saved and a totally new object is created with those
    '             same settings.  Basically it creates a new line child of
    '             the parent object, who inherits the parent's state.
    '    A snapshot (or template) of this object's nature can be taken
    ' using the GetSnapshot (or GetTemplateString) function.  That information
    ' can be used to restore the object (using the Procreate function) at
    ' some future time.  However this is different that Procreate in that
    ' Procreate inherits the current properties of the parent.  With GetSnapshot
    ' and GetTemplateString all properties (state) are set to the saved value.
    '
    ' A Snapshot is a single object that holds all the state information of a
    ' given LineStyle.  A TemplateString is a textual form which can be saved
    ' and restored to separately from the object (in an .ini file, for example).
    '
    ' Example of use of procreate: say you want to restore the default color
    ' of the current style object, regardless of what color the current object
    ' is.  In this case you can simply call defaultSource.Procreate.color to
    ' restore a LineStyle with its default settings and then get the defaultSource's
    ' color value.

End Interface
