' Stand-in for the outside mbiProgressFormsNET library: a modeless progress dialog with a title,
' two description lines, a progress bar and a Cancel button. Only the members that
' 002_ShapeToArray calls.

Public Interface _MBIPFProgressControl
    WriteOnly Property dialogTitle() As String
    WriteOnly Property macroDescription() As String
    WriteOnly Property microDescription() As String
    WriteOnly Property cancelEnabled() As Boolean
    WriteOnly Property numTasks() As Integer
    WriteOnly Property numTasksCompleted() As Integer
    ReadOnly Property cancelFlag() As Boolean
    Sub displayDialog()
    Sub hideDialog()
End Interface

Public Class MBIPFProgressControl
    Implements _MBIPFProgressControl

    Private m_form As New Form
    Private m_macro As New Label
    Private m_micro As New Label
    Private m_bar As New ProgressBar
    Private WithEvents m_cancel As New Button
    Private m_cancelFlag As Boolean

    Public Sub New()
        m_form.FormBorderStyle = FormBorderStyle.FixedDialog
        m_form.ControlBox = False
        m_form.ShowInTaskbar = False
        m_form.StartPosition = FormStartPosition.CenterScreen
        m_form.ClientSize = New Size(360, 150)
        m_macro.SetBounds(12, 9, 336, 36)
        m_micro.SetBounds(12, 48, 336, 36)
        m_bar.SetBounds(12, 88, 336, 20)
        m_cancel.SetBounds(273, 116, 75, 25)
        m_cancel.Text = "Cancel"
        m_form.Controls.AddRange(New Control() {m_macro, m_micro, m_bar, m_cancel})
    End Sub

    Private Sub m_cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_cancel.Click
        m_cancelFlag = True
    End Sub

    Public WriteOnly Property dialogTitle() As String Implements _MBIPFProgressControl.dialogTitle
        Set(ByVal Value As String)
            m_form.Text = Value
        End Set
    End Property

    Public WriteOnly Property macroDescription() As String Implements _MBIPFProgressControl.macroDescription
        Set(ByVal Value As String)
            m_macro.Text = Value
        End Set
    End Property

    Public WriteOnly Property microDescription() As String Implements _MBIPFProgressControl.microDescription
        Set(ByVal Value As String)
            m_micro.Text = Value
        End Set
    End Property

    Public WriteOnly Property cancelEnabled() As Boolean Implements _MBIPFProgressControl.cancelEnabled
        Set(ByVal Value As Boolean)
            m_cancel.Enabled = Value
        End Set
    End Property

    Public WriteOnly Property numTasks() As Integer Implements _MBIPFProgressControl.numTasks
        Set(ByVal Value As Integer)
            m_bar.Maximum = Value
        End Set
    End Property

    ''' <summary>
    ''' Moves the bar and lets the dialog paint and take a Cancel click while the caller works.
    ''' </summary>
    Public WriteOnly Property numTasksCompleted() As Integer Implements _MBIPFProgressControl.numTasksCompleted
        Set(ByVal Value As Integer)
            m_bar.Value = Math.Min(Value, m_bar.Maximum)
            Application.DoEvents()
        End Set
    End Property

    ''' <summary>
    ''' True once the user has pressed Cancel.
    ''' </summary>
    Public ReadOnly Property cancelFlag() As Boolean Implements _MBIPFProgressControl.cancelFlag
        Get
            Return m_cancelFlag
        End Get
    End Property

    Public Sub displayDialog() Implements _MBIPFProgressControl.displayDialog
        m_form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Closes the dialog for good; a new MBIPFProgressControl is made for the next task.
    ''' </summary>
    Public Sub hideDialog() Implements _MBIPFProgressControl.hideDialog
        m_form.Close()
    End Sub
End Class
