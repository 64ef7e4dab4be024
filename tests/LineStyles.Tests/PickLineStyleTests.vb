<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The dialog job: open it over an owner, let the user pick, read currentStyle back.
Public Class PickLineStyleTests

    Private Shared Function find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub DialogReturnsThePickedStyleWithALivePreview()
        Using owner As New Form, dlg As New PickLineStyle(owner)
            Dim start As New DashedLineStyle
            start.thickness = 3
            dlg.currentStyle = start
            Dim combo As ComboBox = find(Of ComboBox)(dlg, "m_cboStyle")
            Dim box As PictureBox = find(Of PictureBox)(dlg, "m_pbPreview")
            Assert.Equal("Dash", combo.SelectedItem.ToString)
            Dim paints As Integer
            AddHandler box.Paint, Sub() paints += 1
            Dim onLine As Color
            Dim timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick,
                Sub()
                    If paints = 0 Then Return ' a slow machine: wait until the dialog has shown its preview
                    timer.Stop()
                    ' The user picks Outlined, a thickness, a border and an inner colour (as the colour picker hands it back).
                    combo.SelectedIndex = 5
                    find(Of NumericUpDown)(dlg, "m_txtThickness").Value = 4
                    find(Of NumericUpDown)(dlg, "m_txtBorder").Value = 2
                    find(Of Button)(dlg, "m_cmdInnerColor").BackColor = Color.Blue
                    onLine = CType(box.Image, Bitmap).GetPixel(box.Width \ 4, box.Height \ 4)
                    find(Of Button)(dlg, "m_cmdOK").PerformClick()
                End Sub
            timer.Start()
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            timer.Dispose()
            Assert.IsType(Of OutlinedLineStyle)(dlg.currentStyle)
            Assert.Equal("LineStyles.OutlinedLineStyle;4,2,0.0.255,0.0.0", dlg.currentStyle.getTemplateString.ToString)
            Assert.Equal(Color.Blue.ToArgb, onLine.ToArgb)
            Assert.InRange(paints, 1, 20) ' a few paints, no repaint loop
        End Using
    End Sub

    ' Disposing a dialog must not dispose the style it shows (the caller's own), nor the shared styles(0) prototype, which it does not show.
    <Fact>
    Public Sub DisposingTheDialogLeavesItsStylesUsable()
        Call New PickLineStyle().Dispose()
        Assert.False(CType(PickLineStyle.styles(0), Control).IsDisposed)
        Dim mine As New DottedLineStyle
        Using dlg As New PickLineStyle
            dlg.currentStyle = mine
        End Using
        Assert.False(mine.IsDisposed)
        Using again As New PickLineStyle
            Assert.NotSame(PickLineStyle.styles(0), again.currentStyle)
        End Using
    End Sub

End Class
