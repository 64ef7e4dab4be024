Option Strict On
Option Explicit On
Imports GeoTexture
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Side-panel list of boundary files stacked above the add button, and also a texture stage that
''' draws every file over the map. The order of m_files is both the panel order and the drawing
''' order, so later files are drawn over earlier ones.
''' </summary>
Public Class BoundaryFileList
    Implements TextureStage
    Public Event changed(ByVal sender As Object, ByVal args As EventArgs)
    Public Event legendChanged(ByVal sender As Object, ByVal args As EventArgs)

    Private WithEvents m_addButton As Windows.Forms.Button

    Private m_container As Windows.Forms.Control
    ''' <summary>
    ''' Holds only BoundaryFileControl instances, each already added to m_container, so orderFiles
    ''' can read their height.
    ''' </summary>
    Private m_files As New ArrayList
    Private m_owner As Windows.Forms.Form
    Private m_needsRefresh As Boolean
    Private m_filenameSource As String

    ' Snapshot of this BoundaryFileList's selections.
    <Serializable()> Public Class Snapshot
        ''' <summary>
        ''' One BoundaryFileControl.Snapshot per file, kept in panel order so restoring rebuilds the
        ''' same stack.
        ''' </summary>
        Private m_files As New ArrayList

        ' Make a new snapshot out of an existing BoundaryFileList
        Public Sub New(ByVal list As BoundaryFileList)
            If list Is Nothing Then Throw New ArgumentNullException

            ' Save all the snapshots
            Dim file As BoundaryFileControl
            For Each file In list.m_files
                m_files.Add(New BoundaryFileControl.Snapshot(file))
            Next
        End Sub

        ' Apply this Snapshot to the given BoundaryFileList
        Public Sub restoreTo(ByVal list As BoundaryFileList)
            If list Is Nothing Then Throw New ArgumentNullException

            ' Restoring replaces the list rather than merging into it. This matters because the
            ' snapshot overload of addFile does no duplicate check.
            list.clear()    ' Start from scratch

            ' Reconstruct all boundary files in the Snapshot
            Dim snapshot As BoundaryFileControl.Snapshot
            For Each snapshot In m_files
                list.addFile(snapshot)
            Next
        End Sub
    End Class

    ' Note that addButton is the only form element that we create.
    ' Everything underneath this is for optimization and feedback purposes, BUT
    ' we do not touch the layout of the relevant container.  We just stick the
    ' elements we add on top of each other at the smallest Y coordinate.  Since
    ' the addButton anchors to the bottom of the container, this gives us the
    ' desired behavior.
    Public Sub New(ByVal container As Windows.Forms.Control, ByVal owner As Windows.Forms.Form)
        If container Is Nothing Or owner Is Nothing Then Throw New ArgumentNullException

        m_container = container
        m_owner = owner

        ' Make the Add Boundary Files button.
        m_addButton = New Windows.Forms.Button
        m_addButton.Text = "Add Boundary File..."
        m_addButton.Size = New System.Drawing.Size(container.Width, 24)
        m_addButton.Location = New System.Drawing.Point(0, 0)
        m_addButton.Anchor = Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right
        container.Controls.Add(m_addButton)

        ' Figure out where to put the add button, and resize ourselves.
        orderFiles()

        ' Refresh the GeoTexture
        RaiseEvent changed(Me, Nothing)
    End Sub

    ' Get the number of BoundaryFileControls in this list.
    Public ReadOnly Property numFiles() As Integer
        Get
            Return m_files.Count
        End Get
    End Property

    Default Public ReadOnly Property file(ByVal index As Integer) As BoundaryFileControl
        Get
            If index < 0 Or index >= m_files.Count Then
                Throw New ArgumentOutOfRangeException
            Else
                Return CType(m_files(index), BoundaryFileControl)
            End If
        End Get
    End Property


    ' Check whether the given file has already been added.
    Public ReadOnly Property containsFile(ByVal filename As String) As Boolean
        Get
            Dim file As BoundaryFileControl
            For Each file In m_files
                ' The comparison ignores case, so paths that differ only in letter case count as
                ' the same file. A Nothing filename throws NullReferenceException here.
                If file.filename.ToLower = filename.ToLower Then Return True
            Next

            Return False
        End Get
    End Property

    ' Add a new BoundaryFileControl with the given filename and the default
    ' style to the display.
    Public Sub addFile(ByVal filename As String)
        ' Checked before the control is built, so a duplicate file is never read from disk.
        If containsFile(filename) Then Throw New InvalidOperationException

        ' Make a new BoundaryFileControl with an automatic legend caption.
        Dim list As New BoundaryFileControl(filename, m_owner, _
            AddressOf legendDataChanged, AddressOf colorChanged, AddressOf boundaryFileDeleted)
        ' The widgets must be in the container before orderFiles runs, since height and top throw
        ' while a control has none.
        list.addToContainer(m_container)

        ' Add the list to our collection of BoundaryFileControls!
        m_files.Add(list)

        ' Refresh the GeoTexture
        orderFiles()
        m_needsRefresh = True
        RaiseEvent changed(Me, Nothing)
    End Sub

    ' Add a file to the display with a given style.
    Public Sub addFile(ByVal filename As String, ByVal style As LineStyles.LineStyle)
        If containsFile(filename) Then Throw New InvalidOperationException

        ' Make a new BoundaryFileControl with an automatic legend caption.
        Dim list As New BoundaryFileControl(filename, style, m_owner, _
            AddressOf legendDataChanged, AddressOf colorChanged, AddressOf boundaryFileDeleted)
        list.addToContainer(m_container)

        ' Add the list to our collection of BoundaryFileControls!
        m_files.Add(list)

        ' Refresh the GeoTexture
        orderFiles()
        m_needsRefresh = True
        RaiseEvent changed(Me, Nothing)
    End Sub

    ' Add a file to the display with a given style and legend caption.
    Public Sub addFile(ByVal filename As String, ByVal style As LineStyles.LineStyle, ByVal legendOverride As String)
        If containsFile(filename) Then Throw New InvalidOperationException

        ' Make a new BoundaryFileControl with the given legend caption.
        Dim list As New BoundaryFileControl(filename, style, legendOverride, m_owner, _
            AddressOf legendDataChanged, AddressOf colorChanged, AddressOf boundaryFileDeleted)
        list.addToContainer(m_container)

        ' Add the list to our collection of BoundaryFileControls!
        m_files.Add(list)

        ' Refresh the GeoTexture
        orderFiles()
        m_needsRefresh = True
        RaiseEvent changed(Me, Nothing)
    End Sub


    ''' <summary>
    ''' No duplicate check here; restoreTo calls clear first. The file is not read again, and the
    ''' lines come from the snapshot.
    ''' </summary>
    Public Sub addFile(ByVal snapshot As BoundaryFileControl.Snapshot)
        Dim list As New BoundaryFileControl(snapshot, m_owner, _
            AddressOf legendDataChanged, AddressOf colorChanged, AddressOf boundaryFileDeleted)
        list.addToContainer(m_container)

        ' Add the list to our collection of BoundaryFileControls!
        m_files.Add(list)

        ' Refresh the GeoTexture
        orderFiles()
        m_needsRefresh = True
        RaiseEvent changed(Me, Nothing)
    End Sub

    ' Order the BoundaryFileControls into their proper vertical positions.
    ' Update the addFile button height, then update the container height so
    ' the included elements can be seen if the user adds lots of BoundaryFileControls
    Public Sub orderFiles()
        Dim file As BoundaryFileControl
        ' For example, three rows 21 high get tops 0, 24 and 48, leaving mark at 72. The extra gap
        ' makes it 75, so the button sits at 75 and the container is 75 + 24 = 99 high.
        Dim mark As Integer = 0
        For Each file In m_files
            file.top = mark
            mark += file.height + 3
        Next

        ' The extra 3-pixel gap above the button appears only when at least one file is listed.
        ' With none, the button stays at 0 and the container is 24 high.
        If Not mark = 0 Then mark += 3
        m_addButton.Top = mark
        m_container.Height = m_addButton.Top + m_addButton.Height
    End Sub

    ' One of our BoundaryFileControls has sent a changed event.  Update
    ' the rendering by sending a changed event of our own.  No synchronization necessary
    ' for boundary files because they're always on top!
    Public Sub colorChanged(ByVal boundaryFile As Object, ByVal args As EventArgs)
        m_needsRefresh = True
        RaiseEvent changed(Me, Nothing)
    End Sub

    ''' <summary>
    ''' A caption change only affects the legend, so the map is not flagged for re-render.
    ''' </summary>
    Public Sub legendDataChanged(ByVal boundaryFile As Object, ByVal args As EventArgs)
        RaiseEvent legendChanged(Me, New EventArgs)
    End Sub

    ' Clear all loaded boundary files.
    Public Sub clear()
        ' Destroy the existing boundary file widgets
        Dim file As BoundaryFileControl
        ' The widgets are removed while each control still has them; removeFromContainer throws on
        ' a control that was already removed.
        For Each file In m_files
            file.removeFromContainer(m_container)
        Next

        m_files.Clear()
        orderFiles()
        m_needsRefresh = True
        RaiseEvent changed(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Reached through each control's delete callback. The widgets go first, then the list entry,
    ''' and then the remaining rows close the gap. DirectCast throws if the sender is not a
    ''' BoundaryFileControl.
    ''' </summary>
    Private Sub boundaryFileDeleted(ByVal boundaryFile As Object, ByVal args As EventArgs)
        DirectCast(boundaryFile, BoundaryFileControl).removeFromContainer(m_container)
        m_files.Remove(boundaryFile)
        orderFiles()            ' Redraw the display.
        m_needsRefresh = True
        RaiseEvent changed(Me, Nothing)
    End Sub

    ' Let the user add a boundary file.
    Private Sub addButtonClicked(ByVal sender As Object, ByVal e As EventArgs) Handles m_addButton.Click
        Dim file As String
        Dim dialog As New Windows.Forms.OpenFileDialog
        Dim filter As String
        filter = "Boundary Files|*.bna"

        ' GetSetting reads the application's saved settings and falls back to the current
        ' directory when no folder has been saved yet.
        dialog.InitialDirectory = GetSetting(VB6.GetEXEName, "Directories", "Boundary", CurDir)

        dialog.Filter = filter
        dialog.CheckFileExists = True
        dialog.CheckPathExists = True
        dialog.Multiselect = True
        dialog.ReadOnlyChecked = False
        dialog.ShowHelp = False
        dialog.ShowReadOnly = False
        dialog.Title = "Add Boundary File"
        dialog.ValidateNames = True
        If dialog.ShowDialog(m_owner) = Windows.Forms.DialogResult.OK Then
            ' FileName is the first selected file. All selections share one folder, and that
            ' folder is remembered for next time.
            SaveSetting(VB6.GetEXEName, "Directories", "Boundary", IO.Path.GetDirectoryName(dialog.FileName))

            For Each file In dialog.FileNames
                ' A duplicate is reported and skipped; the remaining selected files are still
                ' processed.
                If containsFile(file) Then
                    MsgBox("The file """ + file + """ has already been added.", MsgBoxStyle.Exclamation)
                Else
                    ' Add the new BoundaryFileControl!
                    ' Let the legend automatically choose what to title the control.
                    Try
                        ' Loading happens in the control's constructor, so a failing file throws
                        ' before anything is added to the panel or the list. Any exception,
                        ' whatever its cause, is reported with the no-data message.
                        addFile(file)
                    Catch ex As Exception
                        MsgBox("The file """ + file + """ does not contain any data that can be added to the current image.")
                    End Try
                End If
            Next
        End If
        dialog.Dispose()
    End Sub

    ' Return whether we want to be "re-rendered" if recalculation is being done.
    Public ReadOnly Property needsRender() As Boolean Implements TextureStage.needsRender
        Get
            ' True after any add, removal, clear or restyle, until the next render.
            Return m_needsRefresh
        End Get
    End Property

    ' "Render" ourselves on top of the map. What we're really doing is just drawing
    ' the clearly labelled lines.
    Public Sub render(ByVal g As System.Drawing.Graphics, ByVal texture As GeoTexture.GeoTexture) Implements TextureStage.render
        Dim file As BoundaryFileControl
        For Each file In m_files
            file.draw(g, texture)
        Next
        ' Cleared only after every file has drawn; if a draw throws, the flag stays set.
        m_needsRefresh = False
    End Sub

End Class
