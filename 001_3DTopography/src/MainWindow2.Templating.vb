Option Strict Off
Option Explicit On

Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Legend entry for the image overlay, keyed to the file name in m_textureFileLbl. Its caption
    ''' mode, custom caption and visibility are Shared, so every instance shows the same caption and
    ''' visibility. A replacement instance built for a new texture therefore keeps whatever the user
    ''' or a template chose for the earlier one.
    ''' </summary>
    Private Class ImageOverlayCell
        Implements BasicLegendEntry
        ''' <summary>
        ''' True means caption returns the file-derived m_name; False means it returns m_caption,
        ''' even when that is empty.
        ''' </summary>
        Private Shared m_autoUpdateCaption As Boolean = True
        Private Shared m_caption As String
        Private Shared m_visible As Boolean = True

        Private m_form As MainWindow2
        Private m_name As String
        Private m_edit As BasicLegendEntryControl
        ''' <summary>
        ''' Takes the texture label text and keeps only the file name without its extension, for
        ''' example "C:\maps\relief.png" becomes "relief". The edit control is built last, with this
        ''' entry as its target.
        ''' </summary>
        Public Sub New(ByVal window As MainWindow2)
            m_form = window
            m_name = window.m_textureFileLbl.Text
            m_name = System.IO.Path.GetFileNameWithoutExtension(m_name)
            m_edit = New BasicLegendEntryControl(Me)
        End Sub

        ''' <summary>
        ''' Template-facing form of the caption. The getter returns "" while the caption follows the
        ''' file name, so a saved template records "no custom caption". The setter treats "" as a
        ''' request to go back to the file-derived name.
        ''' </summary>
        Public Shared Property staticCaption() As String
            Get
                If m_autoUpdateCaption Then Return ""
                Return m_caption
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    m_autoUpdateCaption = True
                Else
                    m_autoUpdateCaption = False
                    m_caption = Value
                End If
            End Set
        End Property
        Public Shared Property staticVisible() As Boolean
            Get
                Return m_visible
            End Get
            Set(ByVal Value As Boolean)
                m_visible = Value
            End Set
        End Property

        ''' <summary>
        ''' Draws the caption in black with the legend's small font, anchored at the region's
        ''' top-left corner and without clipping to the region.
        ''' </summary>
        Public Sub draw(ByVal region As System.Drawing.Rectangle, ByVal g As System.Drawing.Graphics, ByVal l As Legend) Implements LegendEntry.draw
            g.DrawString(caption, l.drawSettings.smallFont, New System.Drawing.SolidBrush(System.Drawing.Color.Black), region.X, region.Y)
        End Sub

        ''' <summary>
        ''' With Option Strict Off, the Single measurements convert to Integer by rounding to
        ''' nearest, not up, so the size can be up to half a pixel smaller than the measured text.
        ''' </summary>
        Public ReadOnly Property minimumSize(ByVal g As System.Drawing.Graphics, ByVal l As Legend) As System.Drawing.Size Implements LegendEntry.minimumSize
            Get
                Dim result As System.Drawing.SizeF = g.MeasureString(caption, l.drawSettings.smallFont)
                Return New System.Drawing.Size(result.Width, result.Height)
            End Get
        End Property

        Public ReadOnly Property sectionName() As String Implements LegendEntry.sectionName
            Get
                Return SECTION_IMAGE
            End Get
        End Property

        ''' <summary>
        ''' Reports every pair as equal, so this entry imposes no ordering among entries of its
        ''' section.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Return 0
        End Function

        Public ReadOnly Property editControl() As System.Windows.Forms.Control Implements LegendEntry.editControl
            Get
                Return m_edit
            End Get
        End Property

        Public ReadOnly Property visible() As Boolean Implements LegendEntry.visible
            Get
                Return m_visible
            End Get
        End Property

        ''' <summary>
        ''' Unlike staticCaption, an empty newCaption here still leaves auto mode off, so the entry
        ''' then shows an empty caption. The redraw makes the change visible at once.
        ''' </summary>
        Public Sub setCaption(ByVal newCaption As String) Implements BasicLegendEntry.setCaption
            m_caption = newCaption
            m_autoUpdateCaption = False
            m_form.triggerRedraw()
        End Sub
        Public ReadOnly Property caption() As String Implements ModifyVisibleLegendEntry.caption
            Get
                If m_autoUpdateCaption Then Return m_name
                Return m_caption
            End Get
        End Property

        ''' <summary>
        ''' Writes the Shared flag, so the change applies to every image overlay entry before the
        ''' form redraws.
        ''' </summary>
        Public Sub setVisible(ByVal newValue As Boolean) Implements ModifyVisibleLegendEntry.setVisible
            m_visible = newValue
            m_form.triggerRedraw()
        End Sub
    End Class

#Region "Data Member Variables"

#End Region

#Region "Templating"
    ''' <summary>
    ''' Builds a template class by name for the template loader. A trimmed, case-insensitive match
    ''' against a WindowClassBase in m_classes lets that class build its own instance from settings.
    ''' Any other name still yields a Templates.SimpleClass, so a template with unknown classes
    ''' keeps those sections instead of failing.
    ''' </summary>
    Public Function newClass(ByVal name As String, ByVal settings() As Templates.TemplateSetting) As Templates.TemplateClass Implements Templates.TemplateBuilder.newClass
        Dim c As Templates.TemplateClass
        Dim windowClass As WindowClassBase
        For Each c In m_classes
            If TypeOf c Is WindowClassBase Then
                windowClass = CType(c, WindowClassBase)
                If windowClass.name.Trim.ToLower = name.Trim.ToLower Then Return windowClass.makeNew(settings)
            End If
        Next
        Return New Templates.SimpleClass(name, settings)
    End Function

    ''' <summary>
    ''' Turns one class/setting/value triple from a template into a setting object. A class of type
    ''' SettingBuildingWindowClass is handed the whole lookup. Otherwise each prototype setting in
    ''' the class is tested: self-named settings decide the match through nameMatch, and the rest
    ''' use a trimmed, case-insensitive name comparison. The matching prototype's makeNew parses the
    ''' value. Returns Nothing when no class and setting pair matches.
    ''' </summary>
    Public Function newSetting(ByVal [class] As String, ByVal setting As String, ByVal value As String) As Templates.TemplateSetting Implements Templates.TemplateBuilder.newSetting
        Dim c As Templates.TemplateClass
        Dim index As Integer
        Dim entry As WindowSetting
        For Each c In m_classes
            If c.name.Trim.ToLower = [class].Trim.ToLower Then
                If TypeOf c Is SettingBuildingWindowClass Then
                    Return CType(c, SettingBuildingWindowClass).getSetting(setting, value)
                End If
                For index = 0 To c.numSettings - 1
                    ' CType raises InvalidCastException if a matching class holds a setting that
                    ' does not implement WindowSetting.
                    entry = CType(c.setting(index), WindowSetting)
                    If TypeOf entry Is SelfNamedWindowSetting Then
                        If CType(entry, SelfNamedWindowSetting).nameMatch(setting) Then Return entry.makeNew(value)
                    ElseIf entry.name.Trim.ToLower = setting.Trim.ToLower Then
                        Return entry.makeNew(value)
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

    Public Function newTemplate(ByVal classes() As Templates.TemplateClass) As Templates.Template Implements Templates.TemplateBuilder.newTemplate
        Return New Templates.SimpleTemplate(classes)
    End Function

#Region "Image Captions"
    ''' <summary>
    ''' Legend entry for the coloring data file. It keeps the same Shared caption and visibility
    ''' scheme as ImageOverlayCell, but takes its default name from m_colorSchemeDataFileLbl and
    ''' lists under the "Coloring Data" section.
    ''' </summary>
    Private Class ColorDataFileCell
        Implements BasicLegendEntry
        Private Shared m_autoUpdateCaption As Boolean = True
        Private Shared m_caption As String
        Private Shared m_visible As Boolean = True

        Private m_form As MainWindow2
        Private m_name As String
        Private m_edit As BasicLegendEntryControl

        Public Sub New(ByVal fromWindow As MainWindow2)
            MyBase.New()
            m_form = fromWindow
            m_name = fromWindow.m_colorSchemeDataFileLbl.Text
            ' Drops everything from the last "(" onward before taking the file name. For
            ' "heights.txt (grid)", InStrRev gives 13, Left keeps 12 characters, "heights.txt ",
            ' and the next line yields "heights". If the label contains no "(", InStrRev returns 0
            ' and Left receives a length of -1, which raises an exception.
            m_name = Strings.Left(m_name, Strings.InStrRev(m_name, "(") - 1)
            m_name = System.IO.Path.GetFileNameWithoutExtension(m_name)
            m_edit = New BasicLegendEntryControl(Me)
        End Sub

        ''' <summary>
        ''' Same contract as ImageOverlayCell.staticCaption: "" out means the caption follows the
        ''' file name, and "" in restores that mode. It is read and written by
        ''' LegendColorDataFileEntrySetting.
        ''' </summary>
        Public Shared Property staticCaption() As String
            Get
                If m_autoUpdateCaption Then Return ""
                Return m_caption
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    m_autoUpdateCaption = True
                Else
                    m_autoUpdateCaption = False
                    m_caption = Value
                End If
            End Set
        End Property
        Public Shared Property staticVisible() As Boolean
            Get
                Return m_visible
            End Get
            Set(ByVal Value As Boolean)
                m_visible = Value
            End Set
        End Property

        Public Sub draw(ByVal region As System.Drawing.Rectangle, ByVal g As System.Drawing.Graphics, ByVal l As Legend) Implements LegendEntry.draw
            g.DrawString(caption, l.drawSettings.smallFont, New System.Drawing.SolidBrush(System.Drawing.Color.Black), region.X, region.Y)
        End Sub

        Public ReadOnly Property minimumSize(ByVal g As System.Drawing.Graphics, ByVal l As Legend) As System.Drawing.Size Implements LegendEntry.minimumSize
            Get
                Dim result As System.Drawing.SizeF = g.MeasureString(caption, l.drawSettings.smallFont)
                Return New System.Drawing.Size(result.Width, result.Height)
            End Get
        End Property

        Public ReadOnly Property sectionName() As String Implements LegendEntry.sectionName
            Get
                Return "Coloring Data"
            End Get
        End Property


        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Return 0
        End Function


        Public ReadOnly Property editControl() As System.Windows.Forms.Control Implements LegendEntry.editControl
            Get
                Return m_edit
            End Get
        End Property

        Public ReadOnly Property visible() As Boolean Implements LegendEntry.visible
            Get
                Return m_visible
            End Get
        End Property


        Public Sub setCaption(ByVal newCaption As String) Implements BasicLegendEntry.setCaption
            m_caption = newCaption
            m_autoUpdateCaption = False
            m_form.triggerRedraw()
        End Sub
        Public ReadOnly Property caption() As String Implements ModifyVisibleLegendEntry.caption
            Get
                If m_autoUpdateCaption Then Return m_name
                Return m_caption
            End Get
        End Property

        Public Sub setVisible(ByVal newValue As Boolean) Implements ModifyVisibleLegendEntry.setVisible
            m_visible = newValue
            m_form.triggerRedraw()
        End Sub
    End Class
#End Region

#Region "GRD file legend entries"
    ''' <summary>
    ''' Legend row for one grid-file property, drawn as a "Title: value" pair. Every constructed
    ''' instance registers in the Shared m_grdCells list, so all rows can align their values in one
    ''' column at the widest title. Visibility is not stored here; it lives in a caller-supplied
    ''' ArrayList at a fixed index.
    ''' </summary>
    Private Class GRDFileCell
        Implements ModifyVisibleLegendEntry

        ''' <summary>
        ''' Registry of all GRD rows created since the last clearGRDList. findWidestTitle measures
        ''' only these rows.
        ''' </summary>
        Private Shared m_grdCells As New System.Collections.ArrayList

        ''' <summary>
        ''' Cached widest title in pixels. Zero means "not measured yet", so any reset forces
        ''' findWidestTitle to measure again on its next call.
        ''' </summary>
        Private Shared m_maxTitleWidth As Integer

        Private m_form As MainWindow2
        Private m_visArray As System.Collections.ArrayList
        Private m_index As Integer

        Private m_title As String
        Private m_value As String

        Private m_editControl As ModifyVisibleLegendControl

        Public Shared Sub addGRD(ByVal grd As GRDFileCell)
            m_grdCells.Add(grd)
        End Sub

        Public Shared Sub resetMaxWidth()
            m_maxTitleWidth = 0
        End Sub
        Public Shared Sub clearGRDList()
            m_grdCells.Clear()
            m_maxTitleWidth = 0
        End Sub

        ''' <summary>
        ''' Measures every registered title only when the cache is zero, then reuses the result
        ''' until resetMaxWidth or clearGRDList clears it. For titles measuring 61 and 74 pixels,
        ''' the result is 74, and every value is drawn 74 pixels to the right of its row's left
        ''' edge.
        ''' </summary>
        Public Shared Function findWidestTitle(ByVal g As System.Drawing.Graphics, ByVal l As Legend) As Integer
            Dim grd As GRDFileCell, i As Integer
            If m_maxTitleWidth = 0 Then
                For Each grd In m_grdCells
                    i = grd.titleWidth(g, l)
                    If i > m_maxTitleWidth Then m_maxTitleWidth = i
                Next
            End If
            Return m_maxTitleWidth
        End Function

        ''' <summary>
        ''' Normalizes the title so it always ends in ": ". "Rows" and "Rows:" both become "Rows: ",
        ''' "Rows " is trimmed and becomes "Rows: ", and "Rows: " is kept unchanged. value must not
        ''' be Nothing, since ToString is called on it.
        ''' </summary>
        Public Sub New(ByVal title As String, ByVal value As Object, ByVal visibleArray As System.Collections.ArrayList, ByVal arrayIndex As Integer, ByVal form As MainWindow2)
            m_form = form
            m_visArray = visibleArray
            m_index = arrayIndex

            If title.EndsWith(": ") Then
                m_title = title
            ElseIf title.EndsWith(":") Then
                m_title = title & " "
            ElseIf title.EndsWith(" ") Then
                m_title = title.Trim() & ": "
            Else
                m_title = title & ": "
            End If
            m_value = value.ToString()

            m_editControl = New ModifyVisibleLegendControl(Me)

            ' Clears the cached width before registering, so the new title counts in the next
            ' alignment measurement.
            resetMaxWidth()
            addGRD(Me)
        End Sub

        Public Sub draw(ByVal region As System.Drawing.Rectangle, ByVal g As System.Drawing.Graphics, ByVal l As Legend) Implements LegendEntry.draw
            Dim s As Legend.DrawingSettings
            s = l.drawSettings
            g.DrawString(m_title, s.smallFont, New System.Drawing.SolidBrush(System.Drawing.Color.Black), region.X, region.Y)
            ' Draws the value after the widest title of all registered rows, not after this row's
            ' own title, which keeps the values in a single column.
            g.DrawString(m_value, s.smallFont, New System.Drawing.SolidBrush(System.Drawing.Color.Black), region.X + findWidestTitle(g, l), region.Y)
        End Sub

        Public ReadOnly Property minimumSize(ByVal g As System.Drawing.Graphics, ByVal l As Legend) As System.Drawing.Size Implements LegendEntry.minimumSize
            Get
                Dim s As Legend.DrawingSettings, titleSize, valueSize As System.Drawing.SizeF
                s = l.drawSettings
                ' Uses the shared widest-title width with this title's own height, so the minimum
                ' width is the value's column offset plus the value's width, rounded up.
                titleSize = New System.Drawing.SizeF(findWidestTitle(g, l), g.MeasureString(m_title, s.smallFont).Height)
                valueSize = g.MeasureString(m_value, s.smallFont)
                Return New System.Drawing.Size(Math.Ceiling(titleSize.Width + valueSize.Width), Math.Max(titleSize.Height, valueSize.Height))
            End Get
        End Property

        Public ReadOnly Property sectionName() As String Implements LegendEntry.sectionName
            Get
                Return "Grid Data"
            End Get
        End Property

        ''' <summary>
        ''' Sorts GRD rows by title using String.CompareTo, which is culture-sensitive. Any non-GRD
        ''' object makes this row report itself as first. A Nothing argument raises
        ''' InvalidOperationException.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            If obj Is Nothing Then Throw New System.InvalidOperationException
            If Not (TypeOf obj Is GRDFileCell) Then Return -1
            Return m_title.CompareTo(CType(obj, GRDFileCell).m_title)
        End Function

        ''' <summary>
        ''' Ceiling keeps the measured width whole without cutting off a partial pixel, for example
        ''' 73.2 becomes 74.
        ''' </summary>
        Public ReadOnly Property titleWidth(ByVal g As System.Drawing.Graphics, ByVal l As Legend) As Integer
            Get
                Return Math.Ceiling(g.MeasureString(m_title, l.drawSettings.smallFont).Width)
            End Get
        End Property

        Public ReadOnly Property editControl() As System.Windows.Forms.Control Implements LegendEntry.editControl
            Get
                Return m_editControl
            End Get
        End Property

        ''' <summary>
        ''' Reads the Boolean stored at this row's index in the shared visibility list. The list
        ''' must hold a Boolean at m_index for this to work.
        ''' </summary>
        Public ReadOnly Property visible() As Boolean Implements LegendEntry.visible
            Get
                Return CType(m_visArray(m_index), Boolean)
            End Get
        End Property

        Public ReadOnly Property caption() As String Implements ModifyVisibleLegendEntry.caption
            Get
                Return m_title & m_value
            End Get
        End Property


        ''' <summary>
        ''' Writes the flag back into the caller's list, so whoever owns that list sees the change,
        ''' and then asks the form to redraw.
        ''' </summary>
        Public Sub setVisible(ByVal newValue As Boolean) Implements ModifyVisibleLegendEntry.setVisible
            m_visArray(m_index) = newValue
            m_form.triggerRedraw()
        End Sub
    End Class
#End Region

#Region "Window Classes"
    ''' <summary>
    ''' Template setting for the compass checkbox. It works in two modes. An instance built with the
    ''' window reports the live checkbox state as value. An instance built with a Boolean, as
    ''' makeNew does, carries a parsed template value and pushes it to a window through applyTo.
    ''' </summary>
    Private Class ShowCompassSetting
        Implements WindowSetting

        Private m_source As MainWindow2
        Private m_value As Boolean


        Public Sub New(ByVal source As MainWindow2)
            MyBase.New()
            m_source = source
        End Sub

        Public Sub New(ByVal value As Boolean)
            MyBase.New()
            m_value = value
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_displayCompassOpt.Checked = m_value
        End Sub

        Public ReadOnly Property name() As String Implements Templates.TemplateSetting.name
            Get
                Return "Show Compass"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
            Get
                If m_source Is Nothing Then
                    If m_value Then Return "YES"
                    Return "NO"
                Else
                    If m_source.m_displayCompassOpt.Checked Then Return "YES"
                    Return "NO"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Only "yes" or "true", ignoring case and surrounding spaces, give True. Any other text,
        ''' including "1" or an empty string, gives False.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Select Case data.Trim.ToLower
                Case "yes", "true"
                    Return New ShowCompassSetting(True)
                Case Else
                    Return New ShowCompassSetting(False)
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Template setting for the compass position dropdown, using the same window-bound and
    ''' value-bound modes as ShowCompassSetting.
    ''' </summary>
    Private Class CompassPositionSetting
        Implements WindowSetting

        Private m_source As MainWindow2
        Private m_value As Compass.Positions

        Public Sub New(ByVal source As MainWindow2)
            MyBase.New()
            m_source = source
        End Sub

        Public Sub New(ByVal value As Compass.Positions)
            MyBase.New()
            m_value = value
        End Sub

        ''' <summary>
        ''' Assigns the enum value directly as the dropdown index, so the order of Compass.Positions
        ''' values must match the order of the dropdown items.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_displayCompassPosOpt.SelectedIndex = m_value
        End Sub

        ''' <summary>
        ''' Accepts the same hyphenated names that value produces, ignoring case and surrounding
        ''' spaces. Any unrecognized text, including "top" itself, falls through to Top.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Select Case data.Trim.ToLower
                Case "top-right"
                    Return New CompassPositionSetting(Compass.Positions.TopRight)
                Case "right"
                    Return New CompassPositionSetting(Compass.Positions.Right)
                Case "bottom-right"
                    Return New CompassPositionSetting(Compass.Positions.BottomRight)
                Case "bottom"
                    Return New CompassPositionSetting(Compass.Positions.Bottom)
                Case "bottom-left"
                    Return New CompassPositionSetting(Compass.Positions.BottomLeft)
                Case "left"
                    Return New CompassPositionSetting(Compass.Positions.Left)
                Case "top-left"
                    Return New CompassPositionSetting(Compass.Positions.TopLeft)
                Case Else 'top
                    Return New CompassPositionSetting(Compass.Positions.Top)
            End Select
        End Function

        Public ReadOnly Property name() As String Implements Templates.TemplateSetting.name
            Get
                Return "Compass Position"
            End Get
        End Property

        ''' <summary>
        ''' In window-bound mode, the dropdown's selected index is read back as a Compass.Positions
        ''' value, which relies on the same index-to-enum correspondence as applyTo.
        ''' </summary>
        Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
            Get
                Dim currentPos As Compass.Positions
                If m_source Is Nothing Then
                    currentPos = m_value
                Else
                    currentPos = m_source.m_displayCompassPosOpt.SelectedIndex
                End If

                Select Case currentPos
                    Case Compass.Positions.Bottom
                        Return "BOTTOM"
                    Case Compass.Positions.BottomLeft
                        Return "BOTTOM-LEFT"
                    Case Compass.Positions.BottomRight
                        Return "BOTTOM-RIGHT"
                    Case Compass.Positions.Left
                        Return "LEFT"
                    Case Compass.Positions.Right
                        Return "RIGHT"
                    Case Compass.Positions.Top
                        Return "TOP"
                    Case Compass.Positions.TopLeft
                        Return "TOP-LEFT"
                    Case Compass.Positions.TopRight
                        Return "TOP-RIGHT"
                End Select
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Template setting for the legend checkbox. It mirrors ShowCompassSetting: window-bound
    ''' instances report the live state, and value-bound instances carry a parsed value.
    ''' </summary>
    Private Class ShowLegendSetting
        Implements WindowSetting

        Private m_source As MainWindow2
        Private m_value As Boolean


        Public Sub New(ByVal source As MainWindow2)
            MyBase.New()
            m_source = source
        End Sub

        Public Sub New(ByVal value As Boolean)
            MyBase.New()
            m_value = value
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_displayLegendOpt.Checked = m_value
        End Sub

        ''' <summary>
        ''' "true" or "yes" in any case give True, and everything else gives False.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Select Case data.Trim.ToLower
                Case "true", "yes"
                    Return New ShowLegendSetting(True)
                Case Else
                    Return New ShowLegendSetting(False)
            End Select
        End Function

        Public ReadOnly Property name() As String Implements Templates.TemplateSetting.name
            Get
                Return "Show Legend"
            End Get
        End Property

        ''' <summary>
        ''' Converts the Boolean to the "YES"/"NO" spelling that makeNew accepts, so a saved value
        ''' loads back unchanged.
        ''' </summary>
        Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
            Get
                Const CASE_TRUE As Boolean = True
                Const CASE_FALSE As Boolean = False
                Dim tempValue As Boolean
                If m_source Is Nothing Then
                    tempValue = m_value
                Else : tempValue = m_source.m_displayLegendOpt.Checked
                End If

                Select Case tempValue
                    Case CASE_FALSE
                        Return "NO"
                    Case CASE_TRUE
                        Return "YES"
                End Select
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Template setting for the legend position dropdown. As with the compass position, the enum
    ''' values double as dropdown indexes.
    ''' </summary>
    Private Class LegendPositionSetting
        Implements WindowSetting
        Private m_source As MainWindow2
        Private m_value As Legend.Positions

        Public Sub New(ByVal value As Legend.Positions)
            m_value = value
        End Sub

        Public Sub New(ByVal source As MainWindow2)
            m_source = source
        End Sub

        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            window.m_displayLegendPosOpt.SelectedIndex = m_value
        End Sub

        ''' <summary>
        ''' Unrecognized text defaults to Right here, whereas the compass position defaults to Top.
        ''' </summary>
        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Select Case data.Trim.ToLower
                Case "top"
                    Return New LegendPositionSetting(Legend.Positions.Top)
                Case "top-right"
                    Return New LegendPositionSetting(Legend.Positions.TopRight)
                Case "bottom-right"
                    Return New LegendPositionSetting(Legend.Positions.BottomRight)
                Case "bottom"
                    Return New LegendPositionSetting(Legend.Positions.Bottom)
                Case "bottom-left"
                    Return New LegendPositionSetting(Legend.Positions.BottomLeft)
                Case "left"
                    Return New LegendPositionSetting(Legend.Positions.Left)
                Case "top-left"
                    Return New LegendPositionSetting(Legend.Positions.TopLeft)
                Case Else 'right
                    Return New LegendPositionSetting(Legend.Positions.Right)
            End Select
        End Function

        Public ReadOnly Property name() As String Implements Templates.TemplateSetting.name
            Get
                Return "Legend Position"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
            Get
                Dim currentPos As Legend.Positions
                If m_source Is Nothing Then
                    currentPos = m_value
                Else
                    currentPos = m_source.m_displayLegendPosOpt.SelectedIndex
                End If

                Select Case currentPos
                    Case Legend.Positions.Bottom
                        Return "BOTTOM"
                    Case Legend.Positions.BottomLeft
                        Return "BOTTOM-LEFT"
                    Case Legend.Positions.BottomRight
                        Return "BOTTOM-RIGHT"
                    Case Legend.Positions.Left
                        Return "LEFT"
                    Case Legend.Positions.Right
                        Return "RIGHT"
                    Case Legend.Positions.Top
                        Return "TOP"
                    Case Legend.Positions.TopLeft
                        Return "TOP-LEFT"
                    Case Legend.Positions.TopRight
                        Return "TOP-RIGHT"
                End Select
            End Get
        End Property
    End Class

    'Section Renaming
    Private Class LegendSectionNamesSetting
        Implements WindowSetting

        ''' <summary>
        ''' True for an instance that reports the current Shared Legend.sectionRemapTemplateString.
        ''' False for one that carries text parsed from a template.
        ''' </summary>
        Private m_fromSource As Boolean
        Private m_value As String

        Public Sub New()
            m_fromSource = True
        End Sub

        Public Sub New(ByVal value As String)
            m_fromSource = False
            m_value = value
        End Sub

        ''' <summary>
        ''' Passes the text through unparsed; interpreting it is left entirely to
        ''' Legend.sectionRemapTemplateString.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            Legend.sectionRemapTemplateString = value
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New LegendSectionNamesSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements Templates.TemplateSetting.name
            Get
                Return "Legend Section Names"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
            Get
                If m_fromSource Then Return Legend.sectionRemapTemplateString Else Return m_value
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Template setting for which GRD legend rows are visible, stored as a string with one
    ''' character per row. "1" means visible and any other character means hidden.
    ''' </summary>
    Private Class LegendGRDItemsVisibleSetting
        Implements WindowSetting

        Private m_source As MainWindow2
        Private m_data() As Boolean

        'as array
        Public Sub New(ByVal window As MainWindow2)
            m_source = window
        End Sub

        'as template
        Public Sub New(ByVal templateString As String)
            Dim c As Char, index As Integer
            If templateString = "" Then
                ReDim m_data(8)
                m_data(0) = True
            Else
                ReDim m_data(templateString.Length - 1)
                For Each c In templateString
                    If CStr(c) = "1" Then
                        m_data(index) = True
                    Else : m_data(index) = False
                    End If
                    index += 1
                Next
            End If
        End Sub

        ''' <summary>
        ''' If the window has no visibility list yet, one is created with one entry per template
        ''' flag. Otherwise only the overlapping prefix is overwritten: template flags beyond the
        ''' list's length are ignored, and list entries beyond the template keep their current
        ''' values.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            Dim index As Integer
            If window.m_visibleGridCells Is Nothing Then
                window.m_visibleGridCells = New System.Collections.ArrayList
                For index = 0 To m_data.Length - 1
                    window.m_visibleGridCells.Add(m_data(index))
                Next
                Exit Sub
            End If

            For index = 0 To window.m_visibleGridCells.Count - 1
                If index >= m_data.Length Then Exit For
                window.m_visibleGridCells(index) = m_data(index)
            Next
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New LegendGRDItemsVisibleSetting(data)
        End Function

        Public ReadOnly Property name() As String Implements Templates.TemplateSetting.name
            Get
                Return "Legend GRD Items"
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the 1/0 string either from the parsed flags or from the window's live list.
        ''' Concatenating onto an unassigned String starts from an empty value. An empty list leaves
        ''' data unassigned, so Nothing is returned.
        ''' </summary>
        Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
            Get
                Dim data As String, nextValue As Boolean
                If m_source Is Nothing Then
                    For Each nextValue In m_data
                        If nextValue Then data &= "1" Else data &= "0"
                    Next
                    Return data
                End If

                If m_source.m_visibleGridCells Is Nothing Then
                    Return "100000000"
                End If


                For Each nextValue In m_source.m_visibleGridCells
                    If nextValue Then data &= "1" Else data &= "0"
                Next
                Return data
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Template setting for the coloring data file legend entry. It carries
    ''' "VISIBLE/INVISIBLE,caption" text. The parameterless instance reads the current Shared state
    ''' of ColorDataFileCell, and the data instance carries template text.
    ''' </summary>
    Private Class LegendColorDataFileEntrySetting
        Implements WindowSetting

#Region "Template String"
        'VISIBLE/INVISIBLE,ENTRY_NAME/DISPLAY
#End Region

        Private m_fromSource As Boolean
        Private m_data As String

        Public Sub New()
            m_fromSource = True
        End Sub

        Public Sub New(ByVal data As String)
            m_data = data
            m_fromSource = False
        End Sub

        ''' <summary>
        ''' Splits at the first comma only, so the caption may itself contain commas. For example,
        ''' "INVISIBLE,Heights" hides the entry and fixes its caption to "Heights", while "VISIBLE,"
        ''' shows the entry and, through the empty caption, returns to the file-derived name. Text
        ''' with no comma, or with a comma as its first character, changes nothing.
        ''' </summary>
        Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
            If value.IndexOf(","c) > 0 Then
                Dim v As String = "", c As String = ""
                Try
                    v = value.Substring(0, value.IndexOf(","c))
                    c = value.Substring(v.Length + 1)
                Catch
                End Try
                ' Only the word INVISIBLE, in any case, hides the entry; any other first field
                ' makes it visible.
                If v.Trim.ToUpper = "INVISIBLE" Then ColorDataFileCell.staticVisible = False Else ColorDataFileCell.staticVisible = True
                ColorDataFileCell.staticCaption = c
            End If
        End Sub

        Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
            Return New LegendColorDataFileEntrySetting(data)
        End Function

        Public ReadOnly Property name() As String Implements Templates.TemplateSetting.name
            Get
                Return "Legend Data File Entry"
            End Get
        End Property

        Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
            Get
                ' staticCaption is "" while the caption follows the file name, so a saved value
                ' such as "VISIBLE," loads back into auto mode rather than into a fixed empty
                ' caption.
                If m_fromSource Then Return (If(ColorDataFileCell.staticVisible, "VISIBLE,", "INVISIBLE,") & ColorDataFileCell.staticCaption) _
                Else Return m_data
            End Get
        End Property
    End Class

    Partial Private Class LegendImageOverlayEntrySetting
        Implements WindowSetting

#Region "Template String"
        'VISIBLE/INVISIBLE,ENTRY_NAME/DISPLAY
#End Region

        Private m_fromSource As Boolean
        Private m_data As String

        Public Sub New()
            m_fromSource = True
        End Sub
        Public Sub New(ByVal data As String)
            m_data = data
            m_fromSource = False
        End Sub
    End Class
#End Region

#End Region

#Region "Saving & Loading"
    'Serialization

    Private Sub saveDocument(ByVal filename As String, ByVal formatter As System.Runtime.Serialization.IFormatter)
        Const ERROR_SAVE_FILE As String = "An error prevented the file from being saved."
        Dim dataStream As System.IO.Stream
        Dim cursor As System.Windows.Forms.Cursor

        cursor = Me.Cursor
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Repaints before the blocking work starts so the wait cursor and any pending drawing
            ' appear first.
            Me.Refresh()

            If System.IO.File.Exists(filename) Then System.IO.File.Delete(filename)
            dataStream = System.IO.File.Open(filename, System.IO.FileMode.Create)
            formatter.Serialize(dataStream, New Snapshot(Me))
            m_fileSaveNameLbl.Text = filename
            m_filename = filename
            m_formatter = formatter
            m_needsSave = False
        Catch ex As Exception
            MsgBox(ERROR_SAVE_FILE, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation)
        Finally
            ' dataStream is still Nothing if File.Open failed. The inner Try absorbs the resulting
            ' exception, so the cursor is always restored.
            Try : dataStream.Close() : Catch : End Try
            Me.Cursor = cursor
        End Try
    End Sub

    ''' <summary>
    ''' Deserializes a Snapshot and applies it to the form. Any failure, including a file whose
    ''' content is not a Snapshot (InvalidCastException), ends in a single error message.
    ''' </summary>
    Private Sub openDocument(ByVal filename As String, ByVal formatter As System.Runtime.Serialization.IFormatter)
        Const ERROR_LOAD_FILE As String = "The file could not be loaded.  It may be corrupted or of an invalid format."
        Dim dataStream As System.IO.Stream
        Dim snapshot As Snapshot, cursor As System.Windows.Forms.Cursor

        cursor = Me.Cursor
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Refresh()

            dataStream = System.IO.File.Open(filename, System.IO.FileMode.Open)
            snapshot = CType(formatter.Deserialize(dataStream), Snapshot)

            ' The flag is held while restore pushes the saved values into the form. Afterwards the
            ' rebuild and legend flags are set, so the single triggerRedraw call below works from
            ' the fully restored state.
            m_cancelAutoRedraw = True
            snapshot.restore(Me)
            m_needsRebuild = True
            m_rebuildLegend = True
            m_cancelAutoRedraw = False
            triggerRedraw()

            m_fileSaveNameLbl.Text = filename
            m_filename = filename
            m_formatter = formatter
            m_needsSave = False
            snapshot = Nothing
        Catch ex As Exception
            MsgBox(ERROR_LOAD_FILE, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
        Finally
            Try : dataStream.Close() : Catch : End Try
            ' Forces a full garbage collection after every load attempt, whether it succeeded or
            ' failed.
            System.GC.Collect()
            Me.Cursor = cursor
        End Try
    End Sub
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Handles both Activated and Shown. The Static local is kept per form instance, so
    ''' reformSettingsPanel runs exactly once, on whichever event fires first, and later activations
    ''' do nothing.
    ''' </summary>
    Private Sub MainWindow2_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        Static this_is_the_first_time_displayed As Boolean = True
        If this_is_the_first_time_displayed Then
            this_is_the_first_time_displayed = False
            reformSettingsPanel()
        End If
    End Sub
#End Region

End Class
