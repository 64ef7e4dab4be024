' Shows one ColorControl entry as a colour swatch, a value label with three decimals and an
' editable caption, and writes caption edits back to the entry; refreshGUI re-reads the entry when
' it changes elsewhere.
Option Strict On
Option Explicit On 
Option Compare Binary

Public Class ColorSectionEntryControl

    Public Sub New(ByVal entry As ColorControl)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        If entry Is Nothing Then Throw New ArgumentNullException
        m_entry = entry
        refreshGUI()
    End Sub

    Private m_entry As ColorControl
    Private m_ignoreEvents As Boolean

    Public Sub refreshGUI()
        ' Set while the controls are filled, so the caption's TextChanged handler does not write
        ' the same text back into the entry.
        m_ignoreEvents = True
        m_pbColor.BackColor = m_entry.color
        m_lblValue.Text = Format(m_entry.value, "#,##0.000")
        m_txtCaption.Text = m_entry.legendString
        m_ignoreEvents = False
    End Sub

    Private Sub modifyLegendText(ByVal sender As Object, ByVal args As EventArgs) Handles m_txtCaption.TextChanged
        If Not m_ignoreEvents Then
            m_entry.legendString = m_txtCaption.Text
        End If
    End Sub

End Class
