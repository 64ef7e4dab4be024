' Shows one legend entry as a visibility check box with a caption label, and passes check box
' changes to the entry's setVisible; refreshGUI re-reads the entry's state.
Option Strict On
Option Explicit On 
Option Compare Binary

Public Class ModifyVisibleLegendControl

    Public Sub New(ByVal entry As ModifyVisibleLegendEntry)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        If entry Is Nothing Then Throw New ArgumentNullException
        m_entry = entry
        refreshGUI()
    End Sub

    Private m_entry As ModifyVisibleLegendEntry
    Private m_ignoreEvents As Boolean

    Public ReadOnly Property entry() As ModifyVisibleLegendEntry
        Get
            Return m_entry
        End Get
    End Property

    Public Sub refreshGUI()
        ' Set while the controls are filled, so setting Checked here does not call back into
        ' setVisible.
        m_ignoreEvents = True
        m_chkVisible.Checked = m_entry.visible
        m_lblCaption.Text = m_entry.caption
        m_ignoreEvents = False
    End Sub

    Private Sub changeVisible(ByVal sender As Object, ByVal args As EventArgs) Handles m_chkVisible.CheckedChanged
        If Not m_ignoreEvents Then
            m_entry.setVisible(m_chkVisible.Checked)
        End If
    End Sub

End Class
