Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap

''' <summary>
''' Documents (*.sw3dd, *.xml), templates (*.sw3dt) and the command line, through MainWindow2 as
''' Main creates it. Make Template runs from its button, its dialogs answered from a timer; for the
''' other file dialogs the tests call the work the handlers call with the chosen name.
''' </summary>
Public Class DocumentTemplateTests

    <Fact>
    Public Sub SaveAndOpenRoundTripTheWholeDocumentInBothFormats()
        ' NewFolder gives each test its own empty directory under the temp path, so files written
        ' by other tests or earlier runs cannot be picked up by this one.
        Dim dir As String = NewFolder(), grid As String = WriteGrid(dir), bna As String = WriteBoundary(dir)
        ' The same steps run once per format: Formatter returns a SoapFormatter for the ".xml"
        ' name and a BinaryFormatter for ".sw3dd", so both serialisations are saved and read back.
        For Each doc As String In New String() {Path.Combine(dir, "doc.xml"), Path.Combine(dir, "doc.sw3dd")}
            ' MessageBoxes is created first so its timer is already running when the window opens;
            ' the Using block disposes the window before the boxes, so boxes shown while closing
            ' are still answered.
            Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
                ' The grid's z range of 1 to 9 is what later shows in the point label as "(1.00 to
                ' 9.00)".
                w.Run("loadPoints", New _3DTopography.GRDPointStream(grid), grid)
                w.Run("applyTexturer", WriteImage(dir))
                ' Each w!name goes through the wrapper's default property, which reads the
                ' window's property of that name, or its field when there is no such property,
                ' public or not.
                w!m_boundaryList.addFile(bna)
                w!m_colorSchemeOpt.SelectedIndex = 2
                w!m_colorList.addColor(5.0F, Drawing.Color.Blue)
                w!m_displayCompassOpt.Checked = True
                w!m_displayCompassPosOpt.SelectedIndex = 3
                w!m_displayPointsOpt.Checked = True
                w!m_viewLockAspectOpt.Checked = False
                w!m_viewWidth.value = 60.0F
                w!m_viewPitch.value = -30.0F
                w!m_lightOption.Checked = True
                w!m_lightW.Checked = True
                w!m_lightColor.BackColor = Drawing.Color.Red
                w!m_displayLegendOpt.Checked = True
                w!m_visibleGridCells(8) = True
                ' saveDocument is called with the name and formatter directly, which is the work
                ' the Save As handler does with the chosen file, so no file dialog opens here.
                w.Run("saveDocument", doc, Formatter(doc))
                ' Save writes the next change to the same file in the same format, with no dialog.
                w!m_redrawAlwaysOpt.Checked = True
                w.Run("m_fileHeader_LinkClicked", Nothing, Nothing)
                w!m_fileSaveCmd.PerformClick()
                ' An empty list means no message box appeared, so neither the first save nor the
                ' Save button reported an error.
                Assert.Empty(boxes.said)
            End Using

            ' A second, newly created window holds none of the settings above, so each assertion
            ' below can only pass from what was read back out of the file.
            Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
                w.Run("openDocument", doc, Formatter(doc))
                Assert.Empty(boxes.said)
                ' openDocument keeps the opened path as m_filename, which is the name a later Save
                ' writes to.
                Assert.Equal(doc, w!m_filename)
                ' The label shows "(Saved)" instead of a path because the points come from the
                ' document itself; the z range 1 to 9 of the grid is kept with them.
                Assert.Equal("(Saved) (1.00 to 9.00)", w!m_pointFileNameLbl.Text)
                ' Three rows, as the grid written by WriteGrid has.
                Assert.Equal(3, w!m_points.numRows)
                Assert.Equal("(Saved)", w!m_textureFileLbl.Text)
                Assert.Equal(1, w!m_boundaryList.numFiles)
                Assert.Equal(2, w!m_colorSchemeOpt.SelectedIndex)
                Assert.True(w!m_displayCompassOpt.Checked And w!m_displayPointsOpt.Checked, "display")
                Assert.Equal(3, w!m_displayCompassPosOpt.SelectedIndex)
                Assert.False(w!m_viewLockAspectOpt.Checked)
                Assert.Equal(60.0F, w!m_viewWidth.value)
                Assert.Equal(-30.0F, w!m_viewPitch.value)
                Assert.True(w!m_lightOption.Checked And w!m_lightW.Checked, "lighting")
                ' Colours are compared by ToArgb because a colour rebuilt from stored values does
                ' not compare Equal to the named Color.Red even when its channels match.
                Assert.Equal(Drawing.Color.Red.ToArgb, w!m_lightColor.BackColor.ToArgb)
                Assert.True(w!m_displayLegendOpt.Checked And w!m_visibleGridCells(8), "legend")
                ' Redraw was only set after the first save, so this shows the Save button wrote
                ' the second change to the same file.
                Assert.True(w!m_redrawAlwaysOpt.Checked, "redraw")
            End Using
        Next
    End Sub

    <Fact>
    Public Sub MakeTemplateAndLoadTemplateReapplyTheSettingsAndReloadTheFiles()
        ' rain.grd is a second copy of the same grid, used below as the data file of colouring
        ' scheme 4.
        Dim dir As String = NewFolder(), grid As String = WriteGrid(dir), data As String = WriteGrid(dir, "rain.grd")
        Dim bna As String = WriteBoundary(dir), image As String = WriteImage(dir), file As String = Path.Combine(dir, "look.sw3dt")
        ' The colour count after adding Blue is kept, so the reload can check that the template
        ' reproduces exactly this list.
        Dim colors As Integer
        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            w.Run("loadPoints", New _3DTopography.GRDPointStream(grid), grid)
            w.Run("applyTexturer", image)
            w!m_boundaryList.addFile(bna)
            w!m_colorSchemeOpt.SelectedIndex = 4
            w.Run("setupDataFileColorer", New _3DTopography.GRDPointStream(data), data)
            w!m_colorList.addColor(5.0F, Drawing.Color.Blue)
            colors = w!m_colorList.numColors
            w!m_displayPointsOpt.Checked = True
            w!m_viewLockAspectOpt.Checked = False
            w!m_viewWidth.value = 60.0F
            w!m_lightOption.Checked = True
            w!m_lightW.Checked = True
            w!m_redrawAlwaysOpt.Checked = True
            ' Make Template: Redraw, the last class, is unchecked; OK asks for the file, and the rest is written there as INI.
            boxes.answers("Make Template") = Sub(dialog As Form)
                                                 ' Single throws unless the dialog has exactly one
                                                 ' CheckedListBox; that exception is stored by
                                                 ' MessageBoxes, the dialog closed, and the failure
                                                 ' rethrown after the click returns.
                                                 dialog.Controls.OfType(Of CheckedListBox).Single().SetItemChecked(8, False)
                                                 dialog.AcceptButton.PerformClick()
                                             End Sub
            boxes.answers("Save Template") = Sub(dialog As Form)
                                                 ' The Save Template dialog is Mono's file dialog,
                                                 ' whose second ComboBox takes the file name.
                                                 dialog.Controls.OfType(Of ComboBox)().ElementAt(1).Text = file
                                                 dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                                             End Sub
            w.Run("m_fileHeader_LinkClicked", Nothing, Nothing)
            ' The button is clicked on the test thread and blocks while the modal dialogs are
            ' open; the MessageBoxes timer keeps ticking inside their message loop and runs the
            ' two answers.
            w!m_fileMakeTemplateCmd.PerformClick()
            ' The timer's handler only stores an exception, so it is rethrown here where the test
            ' can fail on it.
            If boxes.failure IsNot Nothing Then Throw boxes.failure
            ' Each answer is removed when it runs, so an empty dictionary proves both dialogs
            ' appeared.
            Assert.Empty(boxes.answers)
            Assert.Empty(boxes.said)
        End Using

        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            ' The template is loaded into a new window with Nothing as the second argument, so
            ' everything asserted below comes from the INI file.
            w.Run("loadTemplate", file, Nothing)
            ' The only question: whether to clear the colour list first (answered Yes).
            Assert.Equal(New String() {"Would you like to clear the existing color list before applying the template settings?"}, boxes.said)
            ' The label names the grid's path, so the template made the window load the grid from
            ' the file again.
            Assert.Equal(grid & " (1.00 to 9.00)", w!m_pointFileNameLbl.Text)
            Assert.Equal(4, w!m_colorSchemeOpt.SelectedIndex)
            ' Only the start is checked because the label goes on with a range after the opening
            ' bracket.
            Assert.StartsWith(data & " (", w!m_colorSchemeDataFileLbl.Text)
            ' The colour question is answered Yes, which clears the list first, so the count
            ' equals the saved one with nothing of the new window's list added to it.
            Assert.Equal(colors, w!m_colorList.numColors)
            Assert.Equal(bna, w!m_boundaryList.file(0).filename)
            Assert.Equal(image, w!m_textureFileLbl.Text)
            Assert.True(w!m_displayPointsOpt.Checked And w!m_lightOption.Checked And w!m_lightW.Checked)
            ' Redraw was on when the template was made, but its class was unchecked, so the
            ' template did not carry it and it stays off.
            Assert.False(w!m_redrawAlwaysOpt.Checked)
            Assert.False(w!m_viewLockAspectOpt.Checked)
            Assert.Equal(60.0F, w!m_viewWidth.value)
        End Using
    End Sub

    <Fact>
    Public Sub TemplateSettingsAreReadBackUnderTheValuesAndNamesTheyAreWrittenWith()
        ' Random colouring data is written as "(Random Set)"; the overlay's legend entry line is
        ' as Make Template writes it for a hidden entry with its own caption.
        Dim dir As String = NewFolder(), image As String = WriteImage(dir), file As String = Path.Combine(dir, "random.sw3dt")
        ' This first window only serves to build a template with scheme 3 and an image; nothing of
        ' it is asserted.
        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            w.Run("applyTexturer", image)
            w!m_colorSchemeOpt.SelectedIndex = 3
            Using writer As New StreamWriter(file)
                ' generateTemplate and writeTemplate are the steps Make Template takes after its
                ' dialogs, called here directly so a [Legend] section can be appended after them.
                Call New Templates.INIPersistence().writeTemplate(writer, w.form.generateTemplate())
                ' The caption "Aerial, north" has a comma of its own, and the assertion below
                ' shows that only the first comma separates the visibility flag from the caption.
                writer.WriteLine("[Legend]" & vbLf & "Legend Image Overlay Entry=INVISIBLE,Aerial, north")
            End Using
        End Using

        ' ImageOverlayCell is a private nested class of MainWindow2, so it is reached by
        ' reflection.
        Dim overlayCell As Type = GetType(_3DTopography.MainWindow2).GetNestedType("ImageOverlayCell", BindingFlags.NonPublic)
        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            Try
                w.Run("loadTemplate", file, Nothing)
                Assert.Equal(New String() {"Would you like to clear the existing color list before applying the template settings?"}, boxes.said)
                Assert.Equal(3, w!m_colorSchemeOpt.SelectedIndex)
                Assert.StartsWith("(Random Set) (", w!m_colorSchemeDataFileLbl.Text)
                ' The legend cells are walked from the start with getNext until the overlay cell
                ' is reached; the loop relies on the overlay's cell being among them.
                w.form.resetCellStream()
                Dim cell As _3DTopography.LegendEntry = w.form.getNext()
                Do Until overlayCell.IsInstanceOfType(cell)
                    cell = w.form.getNext()
                Loop
                Assert.Equal("Aerial, north", CType(cell, _3DTopography.ModifyVisibleLegendEntry).caption)
                Assert.False(cell.visible)
            Finally
                ' staticVisible and staticCaption are shared properties, so the values the
                ' template set would otherwise carry into later tests in the same process; they
                ' are put back to visible and an empty caption.
                overlayCell.GetProperty("staticVisible").SetValue(Nothing, True, Nothing)
                overlayCell.GetProperty("staticCaption").SetValue(Nothing, "", Nothing)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ATemplateOrDocumentGivenOnTheCommandLineOpensAtStart()
        Dim dir As String = NewFolder(), grid As String = WriteGrid(dir), template As String = Path.Combine(dir, "look.sw3dt")
        Dim xml As String = Path.Combine(dir, "doc.xml"), binary As String = Path.Combine(dir, "doc.sw3dd")
        ' The "my docs" directory puts a space in this document's path.
        Dim spaced As String = Path.Combine(Directory.CreateDirectory(Path.Combine(dir, "my docs")).FullName, "survey.sw3dd")
        ' One window writes all three documents and the template, with a view width of 60 so each
        ' start can be checked for it.
        Using w As MainWindow = MainWindow.Open()
            w.Run("loadPoints", New _3DTopography.GRDPointStream(grid), grid)
            w!m_viewWidth.value = 60.0F
            w.Run("saveDocument", xml, New SoapFormatter)
            w.Run("saveDocument", binary, New BinaryFormatter)
            w.Run("saveDocument", spaced, New BinaryFormatter)
            Using writer As New StreamWriter(template)
                Call New Templates.INIPersistence().writeTemplate(writer, w.form.generateTemplate())
            End Using
        End Using
        ' The output is the window's file name, point label and view width, then each message
        ' text, joined by "|"; a template leaves the file name empty, reloads the grid by its path
        ' and asks the colour question.
        Assert.Equal("|" & grid & " (1.00 to 9.00)|60|Would you like to clear the existing color list before applying the template settings?", StartWith(template))
        ' An opened document becomes the window's file name and shows its points as "(Saved)",
        ' with no question asked.
        Assert.Equal(xml & "|(Saved) (1.00 to 9.00)|60", StartWith(xml))
        Assert.Equal(binary & "|(Saved) (1.00 to 9.00)|60", StartWith(binary))
        ' A path with a space comes as one quoted argument, as a file association passes it.
        Assert.Equal(spaced & "|(Saved) (1.00 to 9.00)|60", StartWith("""" & spaced & """"))
    End Sub

    ''' <summary>
    ''' Runs the program's start in a process of its own, with the file as its command line: an
    ''' entry point made here calls OpenAtStart, which writes what the window opened.
    ''' </summary>
    Private Shared Function StartWith(ByVal file As String) As String
        ' The new exe is saved beside the test assembly and the program so that, started from
        ' there, it can find both.
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        ' A dynamic assembly created with Save access can be written to disk as a real executable.
        Dim start As Emit.AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Start3DTopography"), Emit.AssemblyBuilderAccess.Save, bin)
        Dim type As Emit.TypeBuilder = start.DefineDynamicModule("Start3DTopography", "Start3DTopography.exe").DefineType("Start")
        ' Main is public, static and parameterless with no return value, as an entry point may be.
        Dim main As Emit.MethodBuilder = type.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, Nothing, Type.EmptyTypes)
        ' Main's body is one call to OpenAtStart followed by Ret.
        main.GetILGenerator().Emit(Emit.OpCodes.Call, GetType(DocumentTemplateTests).GetMethod("OpenAtStart"))
        main.GetILGenerator().Emit(Emit.OpCodes.Ret)
        type.CreateType()
        ' SetEntryPoint makes Main the method the exe starts at.
        start.SetEntryPoint(main)
        start.Save("Start3DTopography.exe")

        ' The exe runs under mono; its own path is quoted, but the file is appended as given, so
        ' the caller decides its quoting, as the last case does.
        Dim info As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(bin, "Start3DTopography.exe") & """ " & file)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using child As Diagnostics.Process = Diagnostics.Process.Start(info)
            ' Reading starts before the wait, so a child that fills the output pipe cannot block
            ' while the parent waits for it to exit.
            Dim output As Threading.Tasks.Task(Of String) = child.StandardOutput.ReadToEndAsync()
            ' After 60 seconds the child is killed, and whatever it had written by then is
            ' returned.
            If Not child.WaitForExit(60000) Then child.Kill()
            Return output.Result
        End Using
    End Function

    ''' <summary>The start in the child process: the window as Main creates it, then what it opened.</summary>
    Public Shared Sub OpenAtStart()
        ' The child's command line is the file, so the window that Main's start creates in this
        ' process is the one that should have opened it.
        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            Console.Write(String.Join("|", New String() {w!m_filename, w!m_pointFileNameLbl.Text, w!m_viewWidth.value.ToString()}.Concat(boxes.said)))
        End Using
    End Sub

    <Fact>
    Public Sub AFailedSaveOrADocumentOfAnotherVersionLeavesTheWindowAsItWas()
        Dim dir As String = NewFolder(), doc As String = Path.Combine(dir, "doc.xml")
        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            ' The "missing" directory is never created, so this save fails, shows its error box
            ' and leaves m_filename unset.
            w.Run("saveDocument", Path.Combine(dir, "missing", "doc.xml"), New SoapFormatter)
            Assert.True(String.IsNullOrEmpty(w!m_filename))
            w.Run("saveDocument", doc, New SoapFormatter)
            ' Only the version element of the SOAP text is changed, from 1 to 2, so the rest of
            ' the file stays readable.
            IO.File.WriteAllText(doc, IO.File.ReadAllText(doc).Replace("<m_version>1</m_version>", "<m_version>2</m_version>"))
            ' The width is changed after saving, so a load that reset the window would put it back
            ' and fail the last assertion.
            w!m_viewWidth.value = 60.0F
            w.Run("openDocument", doc, New SoapFormatter)
            Assert.Equal(New String() {"An error prevented the file from being saved.", _
                                       "The file could not be loaded.  It may be corrupted or of an invalid format."}, boxes.said)
            Assert.Equal(60.0F, w!m_viewWidth.value)
        End Using
    End Sub

    <Fact>
    Public Sub ATemplateOfAnOpenedDocumentNamesNoFileForItsGridOrImage()
        ' A document keeps its grid and image in itself, so its template starts a random grid and clears the overlay.
        Dim dir As String = NewFolder(), grid As String = WriteGrid(dir), image As String = WriteImage(dir)
        Dim doc As String = Path.Combine(dir, "doc.sw3dd"), file As String = Path.Combine(dir, "look.sw3dt")
        Using w As MainWindow = MainWindow.Open()
            w.Run("loadPoints", New _3DTopography.GRDPointStream(grid), grid)
            w.Run("applyTexturer", image)
            w.Run("saveDocument", doc, New BinaryFormatter)
        End Using
        Using w As MainWindow = MainWindow.Open()
            ' The binary document holds its grid and image, and the template is generated from the
            ' window that opened it.
            w.Run("openDocument", doc, New BinaryFormatter)
            Using writer As New StreamWriter(file)
                Call New Templates.INIPersistence().writeTemplate(writer, w.form.generateTemplate())
            End Using
        End Using
        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            ' The third window loads a real grid and image first, so the assertions show the
            ' template replaced them instead of leaving them alone.
            w.Run("loadPoints", New _3DTopography.GRDPointStream(grid), grid)
            w.Run("applyTexturer", image)
            w.Run("loadTemplate", file, Nothing)
            Assert.Equal(New String() {"Would you like to clear the existing color list before applying the template settings?"}, boxes.said)
            Assert.StartsWith("(Random) (", w!m_pointFileNameLbl.Text)
            Assert.Equal("(None)", w!m_textureFileLbl.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ATemplateNamingAMissingGridOrABrokenBoundaryLineSaysSoAndKeepsTheGrid()
        Dim dir As String = NewFolder(), grid As String = WriteGrid(dir), file As String = Path.Combine(dir, "broken.sw3dt")
        ' The template names a grid that does not exist, a boundary entry given as "File
        ' 0=gone.bna", and a colouring scheme section with a single Tint key.
        IO.File.WriteAllText(file, "[Grid File]" & vbLf & "Set=" & Path.Combine(dir, "gone.grd") & vbLf & "[Boundary Files]" & vbLf & "File 0=gone.bna" & vbLf & "[Coloring Scheme]" & vbLf & "Tint=1" & vbLf)
        Using boxes As New MessageBoxes, w As MainWindow = MainWindow.Open()
            w.Run("loadPoints", New _3DTopography.GRDPointStream(grid), grid)
            w.Run("loadTemplate", file, Nothing)
            ' The messages come in this order: the missing grid, then the boundary section, then
            ' the colour question.
            Assert.Equal(New String() {"The grid file """ & Path.Combine(dir, "gone.grd") & """ specified by the template could not be located.", _
                                       "There was a syntax error in the template file's boundary files section", _
                                       "Would you like to clear the existing color list before applying the template settings?"}, boxes.said)
            ' The grid loaded before the template is still shown after the template's grid could
            ' not be found.
            Assert.Equal(grid & " (1.00 to 9.00)", w!m_pointFileNameLbl.Text)
            Assert.Equal(0, w!m_boundaryList.numFiles)
        End Using
    End Sub

#Region "Helpers"

    ''' <summary>The window as Main creates it, reached through its own (private) members.</summary>
    Private Class MainWindow
        Implements IDisposable
        ''' <summary>
        ''' The form is created with the wrapper; Open shows it and pumps messages so its load work
        ''' is done before a test reads or changes it.
        ''' </summary>
        Public ReadOnly form As New _3DTopography.MainWindow2

        Public Shared Function Open() As MainWindow
            Dim w As New MainWindow
            w.form.Show()
            Application.DoEvents()
            Return w
        End Function

        ''' <summary>
        ''' When there is no property of that name GetField returns Nothing, so a misspelled name
        ''' ends in a NullReferenceException on the chained GetValue call.
        ''' </summary>
        Default Public ReadOnly Property member(ByVal name As String) As Object
            Get
                Const flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
                Dim p As PropertyInfo = form.GetType().GetProperty(name, flags)
                If p IsNot Nothing Then Return p.GetValue(form, Nothing)
                Return form.GetType().GetField(name, flags).GetValue(form)
            End Get
        End Property

        ''' <summary>
        ''' InvokeMember calls a private instance method by name, matching the arguments given;
        ''' messages are pumped in Finally so the window catches up even when the call throws.
        ''' </summary>
        Public Function Run(ByVal name As String, ByVal ParamArray args() As Object) As Object
            Try
                Return form.GetType().InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, form, args)
            Finally
                Application.DoEvents()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            form.Close()
            form.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Answers each message box the window shows with Yes (or OK), keeping its text, and each
    ''' dialog named in answers once, by its title (what fails there is kept and the dialog closed).
    ''' </summary>
    Private Class MessageBoxes
        Implements IDisposable
        Public ReadOnly said As New List(Of String)
        Public ReadOnly answers As New Dictionary(Of String, Action(Of Form))
        Public failure As Exception
        ''' <summary>
        ''' A Windows Forms timer ticks on the UI thread, including inside a modal dialog's or
        ''' message box's own message loop, which is how boxes are answered while the test's call is
        ''' still blocked.
        ''' </summary>
        Private WithEvents m_timer As New Timer With {.Interval = 50, .Enabled = True}

        Private Sub answer(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            ' The open forms are copied first because closing or answering a form changes
            ' Application.OpenForms during the loop.
            For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                ' MessageBoxForm and its msgbox_text field are the names under which Mono shows a
                ' message box, read here by reflection.
                If f.GetType().Name = "MessageBoxForm" Then
                    said.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                    f.DialogResult = DialogResult.Yes
                ElseIf f.Visible AndAlso answers.ContainsKey(f.Text) Then
                    Dim action As Action(Of Form) = answers(f.Text)
                    ' The entry is removed before the action runs, so a tick arriving while the
                    ' action is still running, for example inside a dialog it opens, cannot run it
                    ' a second time.
                    answers.Remove(f.Text)
                    Try
                        action(f)
                    Catch ex As Exception
                        ' Closing the dialog after a failure lets the blocked call return, so the
                        ' test can reach the point where it rethrows failure.
                        failure = ex
                        f.Close()
                    End Try
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_timer.Dispose()
        End Sub
    End Class

    Private Shared Function Formatter(ByVal file As String) As Runtime.Serialization.IFormatter
        ' The check is case-sensitive: a name ending in ".XML" gets a BinaryFormatter.
        If file.EndsWith(".xml") Then Return New SoapFormatter
        Return New BinaryFormatter
    End Function

    Private Shared Function NewFolder() As String
        ' The "N" format gives the GUID as 32 hex digits without hyphens.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "3dd-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>A Surfer ASCII grid, 4 columns by 3 rows over 0..30 x 0..20, z from 1 to 9.</summary>
    Private Shared Function WriteGrid(ByVal dir As String, Optional ByVal name As String = "hills.grd") As String
        Dim file As String = Path.Combine(dir, name)
        ' The header reads: DSAA, then 4 columns and 3 rows, x from 0 to 30, y from 0 to 20 and z
        ' from 1 to 9, followed by the 12 values row by row.
        IO.File.WriteAllText(file, "DSAA " & vbLf & "4 3 " & vbLf & "0 30 " & vbLf & "0 20 " & vbLf & "1 9 " & vbLf & _
                                   "1 2 3 4 " & vbLf & "5 6 7 8 " & vbLf & "9 8 7 6 " & vbLf)
        Return file
    End Function

    ''' <summary>An Atlas boundary file holding one polygon inside the grid.</summary>
    Private Shared Function WriteBoundary(ByVal dir As String) As String
        Dim file As String = Path.Combine(dir, "area.bna")
        ' The header names the shape "Area" with 4 points, and the last point repeats the first,
        ' (5,5), closing the outline inside the grid's 0..30 by 0..20.
        IO.File.WriteAllText(file, """Area"",""A"",4" & vbLf & "5,5" & vbLf & "25,5" & vbLf & "25,15" & vbLf & "5,5" & vbLf)
        Return file
    End Function

    ''' <summary>A bitmap, placed over the grid in 3DD.INI beside the program as the aerial-photo download places it.</summary>
    Private Shared Function WriteImage(ByVal dir As String) As String
        Dim file As String = Path.Combine(dir, "photo.bmp")
        ' The 8 by 8 bitmap is left blank; only the file and its placement matter to the tests.
        Using b As New Drawing.Bitmap(8, 8)
            b.Save(file, Drawing.Imaging.ImageFormat.Bmp)
        End Using
        ' VB6.GetPath is the program's own folder, where 3DD.INI is kept.
        Dim ini As String = Path.Combine(Microsoft.VisualBasic.Compatibility.VB6.GetPath, "3DD.INI")
        ' The section is the image's full path, and its keys place the image over the whole grid:
        ' x from 0 to 30 and y from 20 at the top down to 0 at the bottom.
        INIWriter.INI.saveKey(ini, file, "exists", "true")
        INIWriter.INI.saveKey(ini, file, "left", "0")
        INIWriter.INI.saveKey(ini, file, "top", "20")
        INIWriter.INI.saveKey(ini, file, "right", "30")
        INIWriter.INI.saveKey(ini, file, "bottom", "0")
        Return file
    End Function

#End Region

End Class
