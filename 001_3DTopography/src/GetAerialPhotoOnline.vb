' Builds an aerial-photo overlay for a rectangular region by downloading image tiles from a tile
' web service and stitching them into one bitmap. The constructor fills the theme and resolution
' lists and preselects a resolution from the region's smaller side. The search handler asks the
' service for the tiles covering the region, draws each one into a bitmap sized to the renderer's
' texture limit, and shows the result. OK stays disabled until a search succeeds; it then saves
' the shown image as a BMP, exposes the path through filename and closes the form with an OK
' result.
Imports System.ComponentModel
Imports _3DTopography.com.terraserver_usa



Public Class GetAerialPhotoOnline
	Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

	
	''' <summary>
	''' Picks a resolution from the smaller side of the region. For example, a 0.3 by 0.8 region has
	''' a smaller side of 0.3, which is above 0.25 and at most 0.5, so Scale32m is chosen.
	''' </summary>
	Public Sub New (region As TwoDGeom.Rectangle, renderer As Renderer)
		MyBase.New
		
		'This call is required by the Windows Form Designer.
		InitializeComponent
		
		'Add any initialization after the InitializeComponent() call
		
		m_region = region
		m_renderer = renderer
		
		m_cboTheme.Items.AddRange (ThemeType.types)
		m_cboResolution.Items.AddRange (ScaleType.types)

		Dim sizeX As Single = CType(Math.Min (region.width, region.height), Single)
		Dim targetScale As Scale
		If sizeX <= 0.25f Then
		targetScale = com.terraserver_usa.Scale.Scale16m
		ElseIf sizeX <= 0.5f Then
		targetScale = com.terraserver_usa.Scale.Scale32m
		ElseIf sizeX <= 1.0f Then
		targetScale = com.terraserver_usa.Scale.Scale64m
		ElseIf sizeX <= 2.0f Then
		targetScale = com.terraserver_usa.Scale.Scale128m
		ElseIf sizeX <= 4.0f Then
		targetScale = com.terraserver_usa.Scale.Scale256m
		Else
		targetScale = com.terraserver_usa.Scale.Scale512m
		End If
		
		' Counts positions while scanning the list for the target scale. If no entry matches,
		' SelectedIndex is never set by this loop.
		Dim index As Integer
		For Each rez As ScaleType In m_cboResolution.Items
		If rez.value = targetScale Then
		m_cboResolution.SelectedIndex = index
		Exit For
		End If
		index += 1
		Next
		
		' Assumes the theme list has at least one entry.
		m_cboTheme.SelectedIndex = 0
		
	End Sub
	
#End Region
	
#Region " Read / Write Properties "
	
	Private m_renderer As Renderer
	
	''' <summary>
	''' Bounds of the search: left and right are used as longitudes, and top and bottom as
	''' latitudes.
	''' </summary>
	Private m_region As TwoDGeom.Rectangle
	
	''' <summary>
	''' Set only after a successful save in accept, so it is empty unless the dialog closed with OK.
	''' </summary>
	Private m_filename As String
	Public ReadOnly Property filename As String
		get 
			Return m_filename
		end get
	End Property
	
#End Region
	
#Region " Event Handlers "
	
	''' <summary>
	''' Runs the whole download on the UI thread. The cursor, label and button are switched here and
	''' restored after the Try block, whether it succeeded or failed.
	''' </summary>
	Private Sub search (sender As Object, args As EventArgs) Handles m_cmdSearch.Click
		
		
		Dim logFile = pthName (AppPath, "SW3DDSupportLog.TXT")
		Dim log As New techsuplog.TechSupportLog
		' Number format used for every value written to the log text.
		Const FifteenDigits = "0.00000000"
		
		' Timestamp prefix for each step text. The location variable is overwritten at each step,
		' so a failure log shows the last step that was reached.
		Const df = "yyyyMMdd hh:mm:ss.ff "
		
		
		
		Dim location As String
		Dim vars = "Searching for:" &vbCrLf &m_cboTheme.Text &vbCrLf &m_cboResolution.Text
		Dim reg = ""
		Dim val = "Values:"
		location = Format (Now, df)& "Enter Search"
		m_lblSearching.ForeColor = System.Drawing.Color.Red
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		m_cmdSearch.Visible = False
		m_lblSearching.Visible = True
		location = Format (Now, df) &"Creating TerraService object"
		
		Dim tService As New TerraService()
		Dim servs = "Server:"
		servs &= vbCrLf &tService.Url
		servs &= vbCrLf &"Timeout: " &Format (tService.Timeout)
		servs &= vbCrLf &"Agent: " & tService.UserAgent
		servs &= vbCrLf
		
		location = Format (Now, df) &"Creating Bounding Objects"
		Dim pt1 As New LonLatPt ()
		Dim pt2 As New LonLatPt ()
		
		pt1.Lon = CType (m_region.left, Double)
		pt1.Lat = CType (m_region.top, Double)
		pt2.Lon = CType (m_region.right, Double)
		pt2.Lat = CType (m_region.bottom, Double)
		reg = "Region:" &vbCrLf
		reg &= Format (pt1.Lon, FifteenDigits)
		reg &= " to " &Format (pt2.Lon, FifteenDigits)
		reg &= vbCrLf &Format (pt1.Lat, FifteenDigits)
		reg &= " to " &Format (pt2.Lat, FifteenDigits)
		
		Dim record As System.Drawing.Bitmap = Nothing
		Dim gr As System.Drawing.Graphics = Nothing
		Try
			location = Format (Now, df) &"Creating AreaBoundingBox"
			Dim arBB = tService.GetAreaFromRect (pt1, pt2, DirectCast (m_cboTheme.SelectedItem, ThemeType).value, DirectCast (m_cboResolution.SelectedItem, ScaleType).value)
			
			location = Format (Now, df) &"Creating Rendering Surface"
			Dim maxSize = m_renderer.maximumTextureSize

			' Adjust by Max Square for directX (1000 x 1000) The real max size is 1024 X 1024
			' But, to allow for texture size transformations.
			location = Format (Now, df) &"Making Image Square"

			Dim maxX = maxSize.Width
			Dim maxY = maxSize.Height

			' Example: a 1024 by 2048 limit is capped to 1000 by 1000, and the smaller side is
			' then used for both.
			If maxX > 1000 Then maxX = 1000
			If maxY > 1000 Then maxY = 1000
			If maxX < maxY Then
				maxY = maxX
			Else 
				maxX = maxY
			End If

			'      Image Relationships
			location = Format (Now, df) &"Setting Region Limits"
			Dim rw As Single
			' Shrinks one side so the bitmap keeps the region's aspect ratio. A region 2 wide and
			' 1 high turns 1000 by 1000 into 1000 by 500.
			If m_region.width > m_region.height Then
				maxY = maxX * (m_region.height / m_region.width)
			Else
				maxX = maxY * (m_region.width / m_region.height)
			End If
			val &= vbCrLf
			val &= "h = " &Format (maxY, FifteenDigits)& "; w = " &Format (maxX, FifteenDigits)
			val &= vbCrLf

			
			'  Image Created
			location = Format (Now, df) &"Creating Image"
			record = New System.Drawing.Bitmap (maxX,maxY)
			location = Format (Now, df) &"Image Created"
			
			location = Format (Now, df) &"Create Graphic"
			gr = System.Drawing.Graphics.FromImage (record)
			
			location = Format (Now, df) &"Setting Graphic Quality"
			gr.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
			gr.Clear (System.Drawing.Color.White)
			
			' Tile Sizes
			' Use sample Tile
			location = Format (Now, df) &"Getting Tile Metrics"
			Dim sampletile = arBB.NorthWest.TileMeta
			
			Dim rh As Single
			' Tile size in degrees, taken from the northwest tile only. Every tile is drawn with
			' this same size.
			rw = CType (sampletile.NorthEast.Lon - sampletile.NorthWest.Lon, Single)
			rh = CType (sampletile.NorthWest.Lat - sampletile.SouthWest.Lat, Single)
			sampletile = Nothing
			val &= vbCrLf &"Tile Metrics:"& " " &Format (rw, FifteenDigits)& "x" &Format (rh, FifteenDigits)
			
			' Region Sizes
			location = Format (Now, df) &"Setting Region Size"
			' The region sizes worked out from the tiles are only written to the log text.
			Dim reg_rw = CType (arBB.NorthEast.TileMeta.NorthEast.Lon - arBB.NorthWest.TileMeta.NorthWest.Lon, Single)
			Dim reg_rh = CType (arBB.NorthWest.TileMeta.NorthWest.Lat - arBB.SouthWest.TileMeta.SouthWest.Lat, Single)
			
			val &= vbCrLf &"Region Height = " &Format (reg_rh, FifteenDigits)
			val &= vbCrLf &"Region Width = " &Format (reg_rw, FifteenDigits)
			
			' Ratios of tiles
			location = Format (Now, df) &"Setting Ratios"
			' Pixels per degree of the region the bitmap covers. For example, a 1000 pixel wide
			' bitmap over 0.5 degrees gives 2000.
			Dim ratw = record.Width / m_region.width
			Dim rath = record.Height / m_region.height
			
			location = Format (Now, df) &"Setting for Download"
			m_lblSearching.Visible = False
			m_pbProgress.Visible = True
			
			' X's and Y's
			Dim wide = arBB.NorthEast.TileMeta.Id.X - arBB.NorthWest.TileMeta.Id.X + 2
			val &= vbCrLf &"Wide = " &Format (wide, FifteenDigits)
			Dim tall = arBB.NorthWest.TileMeta.Id.Y - arBB.SouthWest.TileMeta.Id.Y + 2
			val &= vbCrLf &"Tall = " &Format (tall, FifteenDigits)
			m_pbProgress.Maximum = wide * tall
			m_pbProgress.Value = 0
			
			location = Format (Now, df) &"Setting Start/End Limits"
			Dim xStart = arBB.NorthWest.TileMeta.Id.X
			Dim yStart = arBB.NorthWest.TileMeta.Id.Y
			Dim yEnd = arBB.SouthWest.TileMeta.Id.Y
			val &= vbCrLf
			val &= vbCrLf &"xStart = " &Format (xStart, FifteenDigits)
			val &= vbCrLf &"yStart = " &Format (yStart, FifteenDigits)
			val &= vbCrLf &"yEnd = " &Format (yEnd, FifteenDigits)
			
			' Starts one tile west of the northwest tile's west edge, matching x starting at
			' xStart - 1.
			Dim xpos As Single = CType (arBB.NorthWest.TileMeta.NorthWest.Lon, Single) -rw
			Dim ypos As Single
			For x = xStart -1 To arBB.NorthEast.TileMeta.Id.X
				' Reset for each column to one tile north of the northwest tile's top edge,
				' matching y starting at yStart + 1.
				ypos = CType (arBB.NorthWest.TileMeta.NorthWest.Lat, Single) +rh
				' Walks southward: Y goes down from the northwest tile's index to the southwest
				' tile's index while ypos drops by rh each step.
				For y = yStart +1 To yEnd Step -1
					location = Format (Now, df)& "Getting TileID for " &Format (x, FifteenDigits)& ", " &Format (y, FifteenDigits)
					' Keeps the northwest tile ID's other fields and changes only X and Y to
					' choose the tile.
					Dim tmpTileId As TileID = arBB.NorthWest.TileMeta.Id
					tmpTileId.X = x
					tmpTileId.Y = y
					location = Format (Now, df) &"Download Tile: " & " Tile ID X = " &Format (tmpTileId.X, FifteenDigits) &";  Tile ID Y = " &Format (tmpTileId.Y, FifteenDigits)
					Dim tmp = tService.GetTile (tmpTileId)
					' The inner steps are appended to location, so a failed tile logs its ID and
					' how far its decode and draw got.
					location &= vbCrLf &"tmpSize = " &UBound (tmp)
					location &= vbCrLf &"Set MemoryStream"
					Dim stream = New System.IO.MemoryStream (tmp)
					location &= vbCrLf &"Set tile as ImageFromStream"
					Dim thisImage = System.Drawing.Image.FromStream (stream)
					location &= vbCrLf &"Draw Tile Limits"
					' Tile size in pixels. For example, a tile 0.01 degrees wide at 2000 pixels
					' per degree is drawn 20 pixels wide.
					Dim drw As Integer = CType (rw * ratw, Single)
					Dim drh As Integer = CType (rh * rath, Single)
					Dim dxpos As Integer = CType ((xpos -m_region.left) * ratw, Single)
					' Bitmap rows grow downward while latitude grows upward, so the tile's top
					' latitude is measured up from the region's bottom and subtracted from the
					' height. A tile whose top lies a full region height above the bottom lands on
					' row 0.
					Dim dypos As Integer = record.Height -CInt((ypos -m_region.bottom) * rath)
					location &= vbCrLf &"Drawing Image: " &Format (drw, FifteenDigits)&Format (drh, FifteenDigits)&Format (dxpos, FifteenDigits)&Format (dypos, FifteenDigits)
					gr.DrawImage (thisImage, dxpos, dypos, drw, drh)
					thisImage.Dispose ()
					stream.Dispose ()
					
					' Keeps the progress value from going past its maximum.
					If m_pbProgress.Value < m_pbProgress.Maximum Then
						m_pbProgress.Value += 1
					End If
					ypos -= rh
				Next
				xpos += rw
			Next
			gr.Dispose ()
			location = Format (Now, df) &"Finished Image"
			' On success the bitmap stays alive in the picture box, and accept later saves it from
			' there.
			m_picImage.Image = record
			m_picImage.Size = record.Size
			m_cmdOK.Enabled = True
		Catch e As Exception
			' Shows the user a message, then writes the details (search settings, server, region,
			' last step and computed values) to the log file.
			Dim msg = "The image could not be downloaded from the internet.  It is possible the server is busy, or that you are not connected to the internet, or that your current theme and resolution selections could not be found, or that the internet connection was lost during the transfer."
			msg &= vbCrLf &vbCrLf
			msg &= "The error conditions have been written to the file " &vbCrLf &logfile &vbCrLf &vbCrLf &"If the problem persists, please email this file to " &vbCrLf &"support@mitatia.com"
			MsgBox (msg, MsgBoxStyle.Critical)
			msg = "Error: " &e.Message &vbCrLf &e.StackTrace
			msg &= vbCrLf &vbCrLf &vars
			msg &= vbCrLf &servs
			msg &= vbCrLf &reg
			msg &= vbCrLf &location
			msg &= vbCrLf &val
			log.WrtTechSup (msg, logFile, False, "GetAerialPhotoOnline", "")
			' On failure the partial bitmap is disposed and never shown, so OK stays disabled.
			If gr IsNot Nothing Then gr.Dispose ()
			If record IsNot Nothing Then record.Dispose ()
		End Try
		' The Catch does not rethrow, so this reset runs after both success and failure.
		Cursor = System.Windows.Forms.Cursors.Default
		m_lblSearching.Visible = False
		m_pbProgress.Visible = False
		m_cmdSearch.Visible = True
	End Sub
	
	''' <summary>
	''' Only reachable after a successful search has enabled OK. An existing file is deleted before
	''' the BMP is written.
	''' </summary>
	Private Sub accept (sender As Object, e As EventArgs) Handles m_cmdOK.Click
		Dim saveDialog As New SaveFileDialog ()
		With saveDialog
		.CheckPathExists = True
		.Filter = "Windows Bitmaps|*.bmp"
		.OverwritePrompt = True
		.Title = "Save Image Overlay"
		.ValidateNames = True
		If .ShowDialog (Me) = System.Windows.Forms.DialogResult.OK Then
		Try
		If System.IO.File.Exists (.FileName) Then Kill (.FileName)
		m_picImage.Image.Save (.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
		m_filename = .FileName
		DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close ()
		Catch ex As Exception
		' On a failed save the form stays open, and filename and DialogResult are left unchanged
		' so the user can pick another name.
		MsgBox ("The image could not be saved.  Please select a different filename.", MsgBoxStyle.Exclamation)
		End Try
		End If
		End With
	End Sub

#End Region		
	
End Class
