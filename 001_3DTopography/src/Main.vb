' Program entry point that runs three gates in order: a hardware-acceleration test, a module
' license check, then the main window shown modally. When acceleration is missing it only shows a
' critical message and returns, and an unlicensed module likewise ends after a message. Any
' exception thrown by the license check or the window lands in one handler, which offers to save a
' plain-text crash report holding the time, exception type, message, source and stack trace.
Option Strict Off
Option Explicit On

Module Main
    Public Const LICENSE_KEY_3DD As String = "LICENSE-KEY-PLACEHOLDER"

    <STAThread()> _
    Public Sub Main()

        Dim licenseDLL As New SWLicenseDLL.clsSWLicense

        'Retrieve the device information.
        Dim myHardwareTest As New HardwareAccelerationTest.HdwrAccTest

        'Display the device information.
        If Not myHardwareTest.HardwareAcceleration Then

            'Hardware acceleration is NOT available. let user know.
            Dim msgBuild As String = "3DDisplay requires graphic hardware acceleration or software emulation."
            msgBuild += ControlChars.NewLine + ControlChars.NewLine
            msgBuild += "This computer does not meet the minimum requirements for running " + _
                        "3DDisplay.  The program will now be ended." + ControlChars.NewLine + ControlChars.NewLine
            msgBuild += "For more information, please contact Example Mapping Co.:" + ControlChars.NewLine
            msgBuild += "support@examplemapping.example"

            MsgBox(msgBuild, MsgBoxStyle.Critical, "No Hardware Acceleration")

        Else

            'Hardware acceleration IS available.

            Try
                Dim boolLicensed As Boolean = False
                ' A False answer for the 3D display module index leaves boolLicensed False, so the
                ' window is never created and Main simply returns after the message.
                If Not licenseDLL.bModLic(SWLicenseDLL.clsSWLicense.SWTAPModIdx._3DDisplayMod) Then
                    MsgBox("The 3D Display module is not licensed for use on your computer, and will now terminate.  To obtain a license for the 3D Display " + _
                           "module, contact Example Mapping Co..", MsgBoxStyle.Critical)

                Else
                    boolLicensed = True

                End If

                If boolLicensed = True Then
                    Dim window As New MainWindow2
                    ' ShowDialog blocks until the window closes, so Main returns only after the
                    ' user is done with it, and exceptions raised while it runs reach the Catch
                    ' below.
                    window.ShowDialog()
                End If
            Catch ex As Exception
                ' MsgBox returns a MsgBoxResult, and comparing it with this constant selects the
                ' Yes button of the Yes/No prompt.
                Const BUTTON_CREATE_LOG_FILE As Integer = MsgBoxResult.Yes
                If MsgBox("An error has ocurred and the 3D Display program must now terminate." + ControlChars.NewLine + ControlChars.NewLine + _
                            "In order to provide Example Mapping Co. technitions with the most information, you must create a log file that " + _
                            "describes the details of this error.  This can be done automatically for you." + ControlChars.NewLine + ControlChars.NewLine + _
                            "Would you like to create this log file?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = BUTTON_CREATE_LOG_FILE Then

                    Dim dialog As New SaveFileDialog
                    dialog.AddExtension = False
                    dialog.FileName = "Error Report.txt"
                    dialog.Filter = "Text Files|*.TXT"
                    dialog.OverwritePrompt = True
                    dialog.Title = "Create Error File"

                    If dialog.ShowDialog = DialogResult.OK Then

                        ' The dialog's OverwritePrompt has already confirmed replacing an existing
                        ' file, so it is deleted here before FileMode.Create opens a fresh one.
                        If System.IO.File.Exists(dialog.FileName) Then Kill(dialog.FileName)

                        ' The file is opened before the inner Try, so only failures while writing
                        ' reach its Catch message.
                        Dim stream As New System.IO.StreamWriter(System.IO.File.Open(dialog.FileName, IO.FileMode.Create))
                        Try

                            stream.WriteLine("Crash Report: 3DTopography.exe")
                            ' Now writes the current local date and time in the system's default
                            ' format.
                            stream.WriteLine(Now)
                            stream.WriteLine()

                            stream.WriteLine("Exception: " + ex.GetType.ToString)
                            stream.WriteLine("Message: " + ex.Message)
                            stream.WriteLine("Source: " + ex.Source)
                            stream.WriteLine("Trace: " + ControlChars.NewLine + ex.StackTrace)

                        Catch
                            ' A write failure is reported to the user but not rethrown, so Main
                            ' still ends normally.
                            MsgBox("An error prevented the creation of the log file.")

                        Finally
                            ' Close sits in its own Try so that an error while flushing or closing
                            ' cannot escape the Finally.
                            Try
                                stream.Close()
                            Catch : End Try

                        End Try
                    End If
                End If
            End Try
        End If
    End Sub

End Module
