' Stand-in for the Templates library (outside code that can't be had): named settings grouped in
' classes, a template of classes, and the interfaces through which a program gives its settings
' (TemplateEnabled) and builds them back from a file (TemplateBuilder).

''' <summary>One named value.</summary>
Public Interface TemplateSetting
    ReadOnly Property name() As String
    ReadOnly Property value() As String
End Interface

''' <summary>A named group of settings.</summary>
Public Interface TemplateClass
    ReadOnly Property name() As String
    ReadOnly Property numSettings() As Integer
    ReadOnly Property setting(ByVal index As Integer) As TemplateSetting
End Interface

''' <summary>An ordered list of classes.</summary>
Public Interface Template
    ReadOnly Property numClasses() As Integer
    ReadOnly Property [class](ByVal index As Integer) As TemplateClass
End Interface

''' <summary>A program whose settings can be saved to a template and applied from one.</summary>
Public Interface TemplateEnabled
    ReadOnly Property numClasses() As Integer
    ReadOnly Property [class](ByVal index As Integer) As TemplateClass
    Property classEnabled(ByVal index As Integer) As Boolean
    Function generateTemplate() As Template
    Sub applyTemplate(ByVal template As Template)
End Interface

''' <summary>Makes the program's own setting, class and template objects from what a file holds.</summary>
Public Interface TemplateBuilder
    Function newSetting(ByVal [class] As String, ByVal setting As String, ByVal value As String) As TemplateSetting
    Function newClass(ByVal name As String, ByVal settings() As TemplateSetting) As TemplateClass
    Function newTemplate(ByVal classes() As TemplateClass) As Template
End Interface

''' <summary>A class holding a fixed list of settings.</summary>
Public Class SimpleClass
    Implements TemplateClass
    Private m_name As String
    Private m_settings As New List(Of TemplateSetting)

    Public Sub New(ByVal name As String, ByVal settings() As TemplateSetting)
        m_name = name
        If settings IsNot Nothing Then m_settings.AddRange(settings)
    End Sub

    ''' <summary>Takes the name and the current settings of another class.</summary>
    Public Sub New(ByVal source As TemplateClass)
        m_name = source.name
        For i As Integer = 0 To source.numSettings - 1
            m_settings.Add(source.setting(i))
        Next
    End Sub

    Public ReadOnly Property name() As String Implements TemplateClass.name
        Get
            Return m_name
        End Get
    End Property
    Public ReadOnly Property numSettings() As Integer Implements TemplateClass.numSettings
        Get
            Return m_settings.Count
        End Get
    End Property
    Public ReadOnly Property setting(ByVal index As Integer) As TemplateSetting Implements TemplateClass.setting
        Get
            Return m_settings(index)
        End Get
    End Property
End Class

''' <summary>A template holding a fixed list of classes (none when given Nothing).</summary>
Public Class SimpleTemplate
    Implements Template
    Private m_classes As New List(Of TemplateClass)

    Public Sub New(ByVal classes() As TemplateClass)
        If classes IsNot Nothing Then m_classes.AddRange(classes)
    End Sub

    Public ReadOnly Property numClasses() As Integer Implements Template.numClasses
        Get
            Return m_classes.Count
        End Get
    End Property
    Public ReadOnly Property [class](ByVal index As Integer) As TemplateClass Implements Template.class
        Get
            Return m_classes(index)
        End Get
    End Property
End Class

''' <summary>
''' Keeps a template as INI text: one [class name] section per class, then one name=value line
''' per setting, in order (a name may repeat).
''' </summary>
Public Class INIPersistence
    Private m_builder As TemplateBuilder

    Public Sub New()
    End Sub

    Public Sub New(ByVal builder As TemplateBuilder)
        m_builder = builder
    End Sub

    Public Sub writeTemplate(ByVal writer As IO.StreamWriter, ByVal template As Template)
        For i As Integer = 0 To template.numClasses - 1
            Dim c As TemplateClass = template.class(i)
            writer.WriteLine("[" & c.name & "]")
            For j As Integer = 0 To c.numSettings - 1
                Dim s As TemplateSetting = c.setting(j)
                If s IsNot Nothing Then writer.WriteLine(s.name & "=" & s.value)
            Next
            writer.WriteLine()
        Next
        writer.Flush()
    End Sub

    ''' <summary>
    ''' Reads the sections and lines back through the builder. A setting the builder does not
    ''' know (Nothing) is left out; text before the first section is ignored.
    ''' </summary>
    Public Function readTemplate(ByVal reader As IO.StreamReader) As Template
        If m_builder Is Nothing Then Throw New InvalidOperationException("Reading a template needs a TemplateBuilder.")
        Dim classes As New List(Of TemplateClass)
        Dim className As String = Nothing
        Dim settings As New List(Of TemplateSetting)
        Dim line As String = reader.ReadLine()
        Do While line IsNot Nothing
            Dim t As String = line.Trim()
            If t.StartsWith("[") And t.EndsWith("]") Then
                If className IsNot Nothing Then classes.Add(m_builder.newClass(className, settings.ToArray()))
                className = t.Substring(1, t.Length - 2)
                settings.Clear()
            ElseIf className IsNot Nothing And t.Contains("=") Then
                Dim eq As Integer = t.IndexOf("="c)
                Dim s As TemplateSetting = m_builder.newSetting(className, t.Substring(0, eq), t.Substring(eq + 1))
                If s IsNot Nothing Then settings.Add(s)
            End If
            line = reader.ReadLine()
        Loop
        If className IsNot Nothing Then classes.Add(m_builder.newClass(className, settings.ToArray()))
        Return m_builder.newTemplate(classes.ToArray())
    End Function
End Class

''' <summary>
''' Asks which classes of the program go into a new template. On OK the choice is kept in the
''' program's classEnabled and template holds the generated template.
''' </summary>
Public Class SaveTemplateDialog
    Inherits Form
    Private m_source As TemplateEnabled
    Private m_template As Template
    Friend WithEvents m_classList As New CheckedListBox
    Friend WithEvents m_ok As New Button
    Private m_cancel As New Button

    Public Sub New(ByVal source As TemplateEnabled)
        m_source = source
        Text = "Make Template"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(280, 260)
        m_classList.SetBounds(8, 8, 264, 208)
        m_classList.CheckOnClick = True
        For i As Integer = 0 To source.numClasses - 1
            m_classList.Items.Add(source.class(i).name, source.classEnabled(i))
        Next
        m_ok.Text = "OK"
        m_ok.SetBounds(116, 224, 75, 26)
        m_ok.DialogResult = DialogResult.OK
        m_cancel.Text = "Cancel"
        m_cancel.SetBounds(197, 224, 75, 26)
        m_cancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {m_classList, m_ok, m_cancel})
        AcceptButton = m_ok
        CancelButton = m_cancel
    End Sub

    Public ReadOnly Property template() As Template
        Get
            Return m_template
        End Get
    End Property

    Private Sub accept(ByVal sender As Object, ByVal e As EventArgs) Handles m_ok.Click
        For i As Integer = 0 To m_source.numClasses - 1
            m_source.classEnabled(i) = m_classList.GetItemChecked(i)
        Next
        m_template = m_source.generateTemplate()
    End Sub
End Class
