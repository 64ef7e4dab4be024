''' <summary>
''' Edits one legend entry through a checkbox and a text box. The constructor rejects a null entry,
''' then refreshGUI copies the entry's visibility and caption into the controls. While refreshGUI
''' runs, m_ignoreEvents stops the change handlers, so loading values does not write them back to
''' the entry. Afterward, user edits go straight to setVisible and setCaption.
''' </summary>
Public Class BasicLegendEntryControl

    Public Sub New(ByVal entry As BasicLegendEntry)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        If entry Is Nothing Then
            Throw New ArgumentNullException
        End If

        m_entry = entry

        refreshGUI()

    End Sub

    Private m_entry As BasicLegendEntry
    Private m_ignoreEvents As Boolean

    Public ReadOnly Property entry() As BasicLegendEntry
        Get
            Return m_entry
        End Get
    End Property

    Public Sub refreshGUI()
        m_ignoreEvents = True
        m_chkVisible.Checked = m_entry.visible
        m_txtText.Text = m_entry.caption
        m_ignoreEvents = False
    End Sub

    Private Sub visibleCheckChanged(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_chkVisible.CheckedChanged
        If Not m_ignoreEvents Then
            m_entry.setVisible(m_chkVisible.Checked)
        End If
    End Sub

    Private Sub textboxChanged(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_txtText.TextChanged
        If Not m_ignoreEvents Then
            m_entry.setCaption(m_txtText.Text)
        End If
    End Sub

End Class
