' Stand-in for the outside SWColorChooser library (not to be had): its colour picker dialog,
' with only the members that 003_LineStyles and 001_3DTopography call, over Windows Forms'
' own ColorDialog.
Public Class ColorPicker

    Private m_dialog As New ColorDialog

    Public Sub New()
    End Sub

    Public Sub New(ByVal color As Color)
        m_dialog.Color = color
    End Sub

    ' The colour shown when the dialog opens, and the one picked once it returns OK.
    Public Property color() As Color
        Get
            Return m_dialog.Color
        End Get
        Set(ByVal value As Color)
            m_dialog.Color = value
        End Set
    End Property

    ' Whether the user may add custom colours to the palette.
    Public WriteOnly Property enableAddButton() As Boolean
        Set(ByVal value As Boolean)
            m_dialog.AllowFullOpen = value
        End Set
    End Property

    Public Function showDialog() As DialogResult
        Return m_dialog.ShowDialog()
    End Function

    Public Function showDialog(ByVal owner As IWin32Window) As DialogResult
        Return m_dialog.ShowDialog(owner)
    End Function

End Class
