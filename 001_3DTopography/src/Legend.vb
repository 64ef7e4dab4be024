' Draws a boxed legend of grouped entries on a graphics surface and builds a panel of edit
' controls for renaming its groups. loadCells drains a CellStream into named sections of
' LegendEntry objects and sorts both levels. render keeps only visible entries, sizes one uniform
' cell from the largest header or entry, picks rows and columns for the chosen edge or corner, and
' fills the grid column by column, with each section header followed by its entries. Section
' renames live in one shared name map across all legends, edited through each section's TextBox
' and saved or restored as a template string of real=shown pairs.
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms

Public Class Legend
    Implements GraphicsStep

    ''' <summary>
    ''' A group of entries under one name; it is itself a LegendEntry so render can draw its header
    ''' in a grid cell like any entry, and it sorts by name.
    ''' </summary>
    Private Class Section
        Implements LegendEntry, IComparable

        Private Class NameMap
            Public realName As String
            Public legendName As String

            Public Sub New(ByVal realName As String, ByVal legendName As String)
                Me.realName = realName
                Me.legendName = legendName
            End Sub
        End Class

        ''' <summary>
        ''' Shared by every Section of every Legend, so a rename given to one real name applies
        ''' wherever that name appears; lookups are linear and case-sensitive.
        ''' </summary>
        Private Shared ms_namesMap As New ArrayList

        ''' <summary>
        ''' Reading an unknown name records it mapped to itself and returns it unchanged; such
        ''' identity pairs are left out of templateString. Writing replaces the shown name for an
        ''' existing real name or appends a new pair.
        ''' </summary>
        Private Shared Property legendName(ByVal realName As String) As String
            Get
                Dim n As NameMap
                For Each n In ms_namesMap
                    If n.realName = realName Then
                        Return n.legendName
                    End If
                Next n
                ms_namesMap.Add(New NameMap(realName, realName))
                Return realName
            End Get
            Set(ByVal Value As String)
                Dim n As NameMap
                For Each n In ms_namesMap
                    If n.realName = realName Then
                        n.legendName = Value
                        Return
                    End If
                Next n
                ms_namesMap.Add(New NameMap(realName, Value))
            End Set
        End Property

        ''' <summary>
        ''' Getting joins only renamed pairs as real=shown separated by semicolons, e.g. a map
        ''' holding Roads-&gt;Streets and Water-&gt;Water gives "Roads=Streets"; with nothing
        ''' renamed it gives "(Default)".
        ''' </summary>
        Public Shared Property templateString() As String
            Get
                Dim tmplStr As String

                Dim n As NameMap
                For Each n In ms_namesMap
                    If n.legendName <> n.realName Then
                        If tmplStr <> "" Then tmplStr += ";"
                        tmplStr += n.realName & "=" & n.legendName
                    End If
                Next n

                If tmplStr = "" Then
                    Return "(Default)"
                Else
                    Return tmplStr
                End If
            End Get
            Set(ByVal Value As String)
                ' Setting always discards the current map first; "(Default)" in any letter case,
                ' with surrounding spaces, leaves it empty, so every name then shows as itself.
                ms_namesMap.Clear()
                If Not Value.Trim.ToUpper = "(DEFAULT)" Then

                    For Each itm As String In (Value.Split(CChar(";")))
                        ' Only items with exactly one equals sign are kept, so "a=b=c" or an item
                        ' without "=" is dropped silently; the parts are not trimmed.
                        Dim nameReplace() As String = (itm.Split(CChar("=")))
                        If nameReplace.Length = 2 Then
                            ms_namesMap.Add(New NameMap(nameReplace(0), nameReplace(1)))
                        End If
                    Next itm

                End If
            End Set
        End Property

        Private WithEvents m_nameLabel As TextBox

        Public name As String
        Public entries As ArrayList
        Public parent As Legend

        ''' <summary>
        ''' True while the constructor sets the initial text, so that assignment doesn't raise
        ''' TextChanged into the name map or notify the parent.
        ''' </summary>
        Private m_ignoreEvents As Boolean

        Public Sub New(ByVal name As String, ByVal parent As Legend)

            Me.name = name
            Me.parent = parent

            m_ignoreEvents = True

            m_nameLabel = New TextBox
            m_nameLabel.Text = legendName(name)

            With m_nameLabel
                .BackColor = SystemColors.Control
                .ForeColor = SystemColors.ControlText

                .BorderStyle = BorderStyle.FixedSingle
                .TextAlign = HorizontalAlignment.Center
                .Font = New Font(.Font, FontStyle.Bold)
                .Size = New Size(100, 25)
            End With

            m_ignoreEvents = False

            entries = New ArrayList

        End Sub

        ''' <summary>
        ''' Default indexed property giving the largest width and largest height over this section's
        ''' entries, taken separately, so the result may match no single entry; an empty section
        ''' gives 0x0. The header's own size comes from minimumSize, and Legend.getMinSize combines
        ''' both.
        ''' </summary>
        Default Public ReadOnly Property minSize(ByVal g As Graphics) As Size
            Get
                Dim minSz As Size
                Dim setSize As Boolean = False
                Dim maxWidth As Integer, maxHeight As Integer

                Dim lEntry As LegendEntry
                For Each lEntry In entries
                    minSz = lEntry.minimumSize(g, parent)
                    If setSize Then
                        If minSz.Width > maxWidth Then maxWidth = minSz.Width
                        If minSz.Height > maxHeight Then maxHeight = minSz.Height
                    Else
                        maxWidth = minSz.Width
                        maxHeight = minSz.Height
                        setSize = True
                    End If
                Next lEntry

                Return New Size(maxWidth, maxHeight)
            End Get
        End Property

        ''' <summary>
        ''' Orders sections by name with String.CompareTo, which is case-sensitive and
        ''' culture-aware, unlike the lowercase match getSection uses to find a section; anything
        ''' other than a Section throws.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If obj Is Nothing Then Throw New InvalidOperationException
            If Not TypeOf obj Is Section Then Throw New InvalidOperationException
            Return name.CompareTo(CType(obj, Section).name)
        End Function

        Public Sub draw(ByVal region As Rectangle, ByVal g As Graphics, ByVal l As Legend) Implements LegendEntry.draw
            Dim minSz As Size = minimumSize(g, l)
            Dim rct As RectangleF = New RectangleF(CSng(region.X), CSng(region.Y), CSng(region.Width), CSng(region.Height))
            Dim sFmt As StringFormat = New StringFormat()
            sFmt.Alignment = StringAlignment.Center
            ' Draws the shown name, not the real one, centered horizontally within the cell.
            g.DrawString(legendName(name), l.drawSettings.sectionFont, New SolidBrush(Color.Black), rct, sFmt)
        End Sub

        ReadOnly Property minimumSize(ByVal g As Graphics, ByVal l As Legend) As Size Implements LegendEntry.minimumSize
            Get
                ' Rounds the measured width and height up so the cell is never smaller than the
                ' text, e.g. 57.2x15.6 becomes 58x16.
                Dim txtSz As SizeF = g.MeasureString(legendName(name), l.drawSettings.sectionFont)
                Return New Size(CInt(Math.Ceiling(CDbl(txtSz.Width))), CInt(Math.Ceiling(CDbl(txtSz.Height))))
            End Get
        End Property

        Public ReadOnly Property sectionName() As String Implements LegendEntry.sectionName
            Get
                Return name
            End Get
        End Property

        ''' <summary>
        ''' Returns the same TextBox on every call, so setupConfiguration moves this one control
        ''' rather than creating new ones.
        ''' </summary>
        Public ReadOnly Property editControl() As System.Windows.Forms.Control Implements LegendEntry.editControl
            Get
                Return m_nameLabel
            End Get
        End Property

        ''' <summary>
        ''' Headers always report visible; getVisibleSubset decides whether a section appears by
        ''' whether any of its entries is visible.
        ''' </summary>
        Public ReadOnly Property visible() As Boolean Implements LegendEntry.visible
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Restores label colors when focus leaves; the GotFocus handler switches to window colors
        ''' so the box reads as editable only while focused.
        ''' </summary>
        Private Sub m_nameLabel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_nameLabel.LostFocus
            With m_nameLabel
                .BackColor = SystemColors.Control
                .ForeColor = SystemColors.ControlText
            End With
        End Sub

        Private Sub m_nameLabel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_nameLabel.GotFocus
            With m_nameLabel
                .BackColor = SystemColors.Window
                .ForeColor = SystemColors.WindowText
            End With

        End Sub

        Private Sub m_nameLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_nameLabel.TextChanged
            If Not m_ignoreEvents Then
                ' Semicolons and equals signs would break the template string's pair format, so
                ' they are stored as underscores while the TextBox keeps what the user typed. The
                ' parent then raises its change callback so the owner can redraw.
                legendName(name) = Replace(Replace(CType(sender, TextBox).Text, ";", "_"), "=", "_")
                parent.sectionEdited()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Sizes, colors, fonts and spacing read by render and by entries while drawing; each is
    ''' Overridable so a subclass can supply other values.
    ''' </summary>
    Public Class DrawingSettings
        Protected m_sampleSize As New Size(30, 15)
        Protected m_sampleBorderColor As Color = Color.Black
        Protected m_smallFont As New Font("Arial", 9, FontStyle.Regular)
        Protected m_sectionFont As New Font("Arial", 10, FontStyle.Bold)
        ''' <summary>
        ''' Gap in pixels between cells and around the grid, also used as the margin from the client
        ''' edges.
        ''' </summary>
        Protected m_padding As Integer = 3

        Public Overridable ReadOnly Property sampleSize() As Size
            Get
                Return m_sampleSize
            End Get
        End Property

        Public Overridable ReadOnly Property sampleBorderColor() As Color
            Get
                Return m_sampleBorderColor
            End Get
        End Property

        Public Overridable ReadOnly Property smallFont() As Font
            Get
                Return m_smallFont
            End Get
        End Property

        Public Overridable ReadOnly Property sectionFont() As Font
            Get
                Return m_sectionFont
            End Get
        End Property

        Public Overridable ReadOnly Property padding() As Integer
            Get
                Return m_padding
            End Get
        End Property

    End Class

    Private m_settings As DrawingSettings = New DrawingSettings
    Private m_sections As ArrayList = New ArrayList
    ''' <summary>
    ''' Count of entries plus sections from the last loadCells; render uses its own count of visible
    ''' cells instead.
    ''' </summary>
    Private m_numCells As Integer

    Public Enum Positions
        Top
        TopRight
        Right
        BottomRight
        Bottom
        BottomLeft
        Left
        TopLeft
    End Enum

    Private m_position As Positions = Positions.Right
    ''' <summary>
    ''' False by default, so render draws nothing until visible is set.
    ''' </summary>
    Private m_visible As Boolean

    ''' <summary>
    ''' Optional callback that sectionEdited raises when a section name is edited.
    ''' </summary>
    Public Delegate Sub sectionChanged(ByVal sender As Object, ByVal args As EventArgs)
    Private m_sectChangeDel As sectionChanged

    Public Sub New(Optional ByVal changedDelegate As sectionChanged = Nothing)
        m_sectChangeDel = changedDelegate
    End Sub

    Public Property position() As Positions
        Get
            Return m_position
        End Get
        Set(ByVal Value As Positions)
            m_position = Value
        End Set
    End Property

    Public Property visible() As Boolean
        Get
            Return m_visible
        End Get
        Set(ByVal Value As Boolean)
            m_visible = Value
        End Set
    End Property

    Public Property drawSettings() As DrawingSettings
        Get
            Return m_settings
        End Get
        Set(ByVal Value As DrawingSettings)
            If Value Is Nothing Then
                Throw New ArgumentNullException
            Else
                m_settings = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds fresh Section copies holding only visible entries, leaving m_sections untouched, and
    ''' drops sections with none. numCells counts the kept entries plus one per kept section for its
    ''' header, e.g. two sections with 3 and 0 visible entries give one section and numCells 4.
    ''' </summary>
    Private Function getVisibleSubset(ByRef numCells As Integer) As ArrayList
        Dim visArr As ArrayList = New ArrayList
        Dim cells As Integer = 0

        For Each sctn As Section In m_sections
            Dim visSect As Section = New Section(sctn.name, Me)
            For Each cell As LegendEntry In sctn.entries
                If cell.visible Then
                    visSect.entries.Add(cell)
                    cells += 1
                End If
            Next

            If visSect.entries.Count Then
                visArr.Add(visSect)
                cells += 1
            End If
        Next

        numCells = cells
        Return visArr
    End Function

    Public Sub render(ByVal g As Graphics, ByVal clientSize As Size) Implements GraphicsStep.render
        ' Needs both visibility and loaded sections; if every entry is hidden the filtered list is
        ' empty and nothing is drawn, not even the box.
        If m_visible And m_sections.Count > 0 Then
            Dim numCells As Integer
            Dim fltdSect As ArrayList = getVisibleSubset(numCells)

            If fltdSect.Count = 0 Then Return

            ' One cell size serves every header and entry, so the grid is uniform.
            Dim cellSize As Size = getMinSize(g, fltdSect)

            Dim numRows As Integer, numCols As Integer
            getRowsCols(cellSize, clientSize, numCells, numRows, numCols)

            Dim region As Rectangle = getLegendRegion(clientSize, cellSize, numRows, numCols)
            Dim cells As ArrayList = getCellList(fltdSect)

            Dim row, col As Integer
            Dim cellCtr As Integer = 0
            Dim cellLeft As Integer

            g.FillRectangle(New SolidBrush(Color.White), region)
            g.DrawRectangle(New Pen(Color.Black), region)
            ' Draws column dividers midway through the gap between columns. With padding 3 and
            ' cell width 100, column 0 spans left+3 to left+103 and column 1 starts at left+106;
            ' the line for col 1 falls at left+3+103-1 = left+105.
            For col = 1 To numCols - 1
                cellLeft = region.Left + m_settings.padding + col * (cellSize.Width + m_settings.padding) - m_settings.padding \ 2
                g.DrawLine(New Pen(Color.Black), cellLeft, region.Top, cellLeft, region.Bottom)
            Next

            ' Fills down each column before moving right; grid slots beyond the cell list stay
            ' blank.
            For col = 0 To numCols - 1
                For row = 0 To numRows - 1
                    If cellCtr < cells.Count Then
                        Dim getLeft As Integer = region.Left + m_settings.padding + col * (cellSize.Width + m_settings.padding)
                        Dim getTop As Integer = region.Top + m_settings.padding + row * (cellSize.Height + m_settings.padding)
                        Dim rct As Rectangle = New Rectangle(getLeft, getTop, cellSize.Width, cellSize.Height)
                        CType(cells(cellCtr), LegendEntry).draw(rct, g, Me)
                        cellCtr += 1
                    End If
                Next
            Next
        End If

    End Sub


    ''' <summary>
    ''' Replaces all sections with what the stream yields after reset, reading until getNext returns
    ''' Nothing. Entries are grouped by section name as they arrive, then each section's entries and
    ''' the section list are sorted; ArrayList.Sort compares elements through IComparable, so
    ''' entries must implement it.
    ''' </summary>
    Public Sub loadCells(ByVal stream As CellStream)
        If stream Is Nothing Then Throw New ArgumentNullException
        m_numCells = 0
        m_sections.Clear()

        stream.reset()

        Dim cell As LegendEntry
        Do
            cell = stream.getNext()
            If Not cell Is Nothing Then
                addEntry(cell)
                m_numCells += 1
            End If
        Loop While Not cell Is Nothing
        ' Each section adds one cell for its header.
        m_numCells += m_sections.Count

        If m_numCells Then
            Dim sectn As Section
            For Each sectn In m_sections
                sectn.entries.Sort()
            Next
            m_sections.Sort()
        End If

    End Sub

    ''' <summary>
    ''' Flattens sections into draw order, each header followed by its entries, matching the
    ''' numCells count from getVisibleSubset.
    ''' </summary>
    Private Function getCellList(ByVal sections As ArrayList) As ArrayList
        Dim cellList As ArrayList = New ArrayList
        Dim currSect As Section
        Dim currCell As LegendEntry

        For Each currSect In sections
            cellList.Add(currSect)
            For Each currCell In currSect.entries
                cellList.Add(currCell)
            Next
        Next

        Return cellList
    End Function

    ''' <summary>
    ''' Region size covers all cells plus padding between and around them; e.g. cells 100x20,
    ''' padding 3, 2 columns and 3 rows give 209x72. Placement keeps a padding gap from the client
    ''' edges and centers on the other axis using integer halves; at Right in an 800x600 client that
    ''' box sits at (588, 264).
    ''' </summary>
    Private Function getLegendRegion(ByVal clientSize As Size, ByVal cellSize As Size, ByVal rows As Integer, ByVal cols As Integer) As Rectangle
        Dim regionSize As Size = New Size( _
            (cellSize.Width + m_settings.padding) * cols + m_settings.padding, _
            (cellSize.Height + m_settings.padding) * rows + m_settings.padding _
        )

        Dim location As Point
        Select Case m_position
            Case Positions.Bottom
                location = New Point(clientSize.Width \ 2 - regionSize.Width \ 2, clientSize.Height - (regionSize.Height + m_settings.padding))
            Case Positions.BottomLeft
                location = New Point(m_settings.padding, clientSize.Height - regionSize.Height - m_settings.padding)
            Case Positions.BottomRight
                location = New Point(clientSize.Width - regionSize.Width - m_settings.padding, clientSize.Height - regionSize.Height - m_settings.padding)
            Case Positions.Left
                location = New Point(m_settings.padding, clientSize.Height \ 2 - regionSize.Height \ 2)
            Case Positions.Right
                location = New Point(clientSize.Width - regionSize.Width - m_settings.padding, clientSize.Height \ 2 - regionSize.Height \ 2)
            Case Positions.Top
                location = New Point(clientSize.Width \ 2 - regionSize.Width \ 2, m_settings.padding)
            Case Positions.TopLeft
                location = New Point(m_settings.padding, m_settings.padding)
            Case Positions.TopRight
                location = New Point(clientSize.Width - regionSize.Width - m_settings.padding, m_settings.padding)
        End Select

        Return New Rectangle(location, regionSize)
    End Function

    Private Sub addEntry(ByVal entry As LegendEntry)
        ' Section lookup ignores case, so "Roads" and "roads" share one section, named by
        ' whichever entry arrived first.
        Dim sectn As Section = getSection(entry.sectionName)
        If sectn Is Nothing Then
            sectn = New Section(entry.sectionName, Me)
            m_sections.Add(sectn)
        End If

        sectn.entries.Add(entry)
    End Sub

    Private Function getSection(ByVal name As String) As Section
        Dim sctn As Section
        For Each sctn In m_sections
            If sctn.name.ToLower = name.ToLower Then Return sctn
        Next sctn
        Return Nothing
    End Function

    ''' <summary>
    ''' Top and Bottom fill across the width first, then rebalance: width 800, padding 3 and cell
    ''' width 100 give 797 \ 103 = 7 columns; 10 cells need ceil(10/7) = 2 rows, then ceil(10/2) = 5
    ''' columns. Other positions stack down the height: height 600 with cell height 20 allows 597 \
    ''' 23 = 25 rows, more than 10 cells, so rows drop to 10 with one column.
    ''' </summary>
    Private Sub getRowsCols(ByVal minSize As Size, ByVal clientSize As Size, ByVal numCells As Integer, ByRef rows As Integer, ByRef cols As Integer)
        Select Case m_position
            Case Positions.Bottom, Positions.Top
                cols = (clientSize.Width - m_settings.padding) \ (minSize.Width + m_settings.padding)
                If cols <= 0 Then cols = 1
                rows = CInt(Math.Ceiling(numCells / cols))
                cols = CInt(Math.Ceiling(numCells / rows))
                If cols <= 0 Then cols = 1
                If rows <= 0 Then rows = 1
            Case Else
                rows = (clientSize.Height - m_settings.padding) \ (minSize.Height + m_settings.padding)
                If rows <= 0 Then rows = 1
                cols = CInt(Math.Ceiling(numCells / rows))
                If rows > numCells Then
                    rows = numCells
                    cols = 1
                End If
                If cols < 1 Then cols = 1
        End Select
    End Sub

    ''' <summary>
    ''' Takes the largest width and height over every section's entries and its header, separately
    ''' per axis, giving the single cell size render uses.
    ''' </summary>
    Private Function getMinSize(ByVal g As Graphics, ByVal sections As ArrayList) As Size
        Dim maxWidth As Integer, maxHeight As Integer
        Dim firstRun As Boolean = True

        Dim sect As Section
        For Each sect In sections
            Dim headerSize As Size = sect.minSize(g)
            If Not firstRun Then
                If headerSize.Width > maxWidth Then maxWidth = headerSize.Width
                If headerSize.Height > maxHeight Then maxHeight = headerSize.Height
            Else
                maxWidth = headerSize.Width
                maxHeight = headerSize.Height
                firstRun = False
            End If

            Dim cellSize As Size = sect.minimumSize(g, Me)
            If cellSize.Width > maxWidth Then maxWidth = cellSize.Width
            If cellSize.Height > maxHeight Then maxHeight = cellSize.Height
        Next sect

        Return New Size(maxWidth, maxHeight)

    End Function

    ''' <summary>
    ''' Rebuilds the container's controls as one vertical stack: each section's name box followed by
    ''' each entry's edit control, in the sorted order from loadCells and including hidden entries.
    ''' Each control goes below the previous one with padding between, and the container's height is
    ''' set to fit the last.
    ''' </summary>
    Public Sub setupConfiguration(ByVal container As Control, Optional ByVal padding As Integer = 5)
        container.Controls.Clear()

        Dim yPt As Integer = padding
        Dim sctn As Section
        Dim cell As LegendEntry
        For Each sctn In m_sections
            yPt = addControl(sctn, container, yPt, padding)
            For Each cell In sctn.entries
                yPt = addControl(cell, container, yPt, padding)
            Next cell
        Next sctn

        container.Height = yPt + padding
    End Sub

    Private Function addControl(ByVal cell As LegendEntry, ByVal container As Control, ByVal top As Integer, ByVal padding As Integer) As Integer
        Dim ctrl As Control = cell.editControl
        ' Stretches to the container width less padding on both sides and stays anchored so it
        ' resizes with the container.
        ctrl.Width = container.Width - (padding * 2)
        ctrl.Left = padding
        ctrl.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

        ctrl.Top = top
        ctrl.Visible = True
        container.Controls.Add(ctrl)

        ' Returns the top edge for the next control.
        Return top + ctrl.Height + padding
    End Function

    ''' <summary>
    ''' Called by a Section's TextChanged handler; the nested class can reach this Protected member
    ''' of its outer class.
    ''' </summary>
    Protected Sub sectionEdited()
        If Not m_sectChangeDel Is Nothing Then
            m_sectChangeDel(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Reads or replaces the shared rename map as a template string; existing name boxes keep their
    ''' current text, while drawing reads the map each time.
    ''' </summary>
    Public Shared Property sectionRemapTemplateString() As String
        Get
            Return Section.templateString
        End Get
        Set(ByVal Value As String)
            Section.templateString = Value
        End Set
    End Property
End Class
