Option Strict Off
Option Explicit On
Friend Class CShapeFile
	
	''' <summary>
	''' File code written big-endian at the start of both new headers; an opened pair must carry the
	''' same value after swapping.
	''' </summary>
	Private Const shpFileCode As Short = 9994
	
	''' <summary>
	''' Shape type of the whole file, taken from the .shp header on open or from the caller on
	''' create. Item and Add dispatch on it, and each record's type must equal it or be the null
	''' type.
	''' </summary>
	Private shapeType As Integer
	Private CFileName_Renamed As CFileName
	
	''' <summary>
	''' Read and checked on open; on create it is filled and written once by PutMainHeaders.
	''' </summary>
	Private ShpMainFileHeader As T_MainFileHeader
	''' <summary>
	''' FileLength here is the .shx size in 16-bit words, in native order. FindOffset bounds its
	''' lookups with it, so every Put method refreshes it after appending an index entry.
	''' </summary>
	Private ShxMainFileHeader As T_MainFileHeader
	
	''' <summary>
	''' Filled by GetRecordHeader with the record number and the content length in words of the
	''' record being read.
	''' </summary>
	Private ShpRecordHeader As T_ShpRecordHeader
	''' <summary>
	''' Filled by FindOffset; offset is the .shp position of a record in 16-bit words, so its byte
	''' position is offset * 2 + 1.
	''' </summary>
	Private ShxRecordHeader As T_ShxRecordHeader
	
	''' <summary>
	''' File numbers obtained from FreeFile; all reads and writes go through them with 1-based byte
	''' positions.
	''' </summary>
	Private ShxFileHandle As Integer
	Private ShpFileHandle As Integer
	
	''' <summary>
	''' Number of records; record numbers are 1-based, so the next record written gets RecordCount +
	''' 1.
	''' </summary>
	Private RecordCount As Integer
	
	Private ShpIsOpen As Boolean
	Private ShxIsOpen As Boolean
	
	''' <summary>
	''' Running bounding box of the file, created in the constructor and grown by PutExtent.
	''' </summary>
	Private Extent As CRect
	
	''' <summary>
	''' Left_Renamed, Right_Renamed, Top and Bottom report the running extent: the header box after
	''' opening, zeros after creating, grown by each non-null record added.
	''' </summary>
	Public ReadOnly Property Left_Renamed() As Double
		Get
			Left_Renamed = Extent.Left_Renamed
		End Get
	End Property
	
	Public ReadOnly Property Right_Renamed() As Double
		Get
			Right_Renamed = Extent.Right_Renamed
		End Get
	End Property
	
	Public ReadOnly Property Top() As Double
		Get
			Top = Extent.top
		End Get
	End Property
	
	Public ReadOnly Property Bottom() As Double
		Get
			Bottom = Extent.bottom
		End Get
	End Property
	
	''' <summary>
	''' Number of index entries, null records included.
	''' </summary>
	Public ReadOnly Property Count() As Integer
		Get
			Count = RecordCount
		End Get
	End Property
	
	''' <summary>
	''' Converts the stored Integer to the enum; values outside the declared members pass through
	''' unchanged.
	''' </summary>
	Public ReadOnly Property FileType() As SHAPEFILETYPE
		Get
			FileType = shapeType
		End Get
	End Property
	
	''' <summary>
	''' Returns the record at the 1-based index as the object type that matches the file's shape
	''' type. The Z, M, multipatch and null file types fall to the empty Case Else and give Nothing.
	''' Errors from the readers are re-raised with this method as their source.
	''' </summary>
	Public Function Item(ByVal index As Integer) As Object
		
		'UPGRADE_WARNING: Couldn't resolve default property of object Item. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		On Error GoTo PropError
		Select Case shapeType
			'UPGRADE_WARNING: Couldn't resolve default property of object Item. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			Case SHAPEFILETYPE.typePoint
				Item = ReadPoint(index)
			Case SHAPEFILETYPE.typePolygon
				Item = ReadPolygon(index)
			Case SHAPEFILETYPE.typePolyLine
				Item = ReadPolyLine(index)
			Case SHAPEFILETYPE.typeMultiPoint
				Item = ReadMultiPoint(index)
			Case Else
				
		End Select
		Exit Function
PropError: 
		Err.Source = "CShapeFile::Item"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Function
	
	''' <summary>
	''' Byte sizes: the main header is 100 bytes, and each index entry and each record header is 8
	''' bytes.
	''' </summary>
	Private Enum FILESIZES
		MainHeaderSize = 100
		IndexRecSize = 8
		shpRecSize = 8
	End Enum
	
	''' <summary>
	''' Numeric shape codes of the shapefile format; only typePoint, typePolyLine, typePolygon and
	''' typeMultiPoint are read or written by this class.
	''' </summary>
	Public Enum SHAPEFILETYPE
		
		typeNullShape = 0
		typePoint = 1
		typePolyLine = 3
		typePolygon = 5
		typeMultiPoint = 8
		typePointZ = 11
		typePolyLineZ = 13
		typePolygonZ = 15
		typeMultiPointZ = 18
		typePointM = 21
		typePolyLineM = 23
		typePolygonM = 25
		typeMultiPointM = 28
		typeMultiPatch = 31
	End Enum
	
	''' <summary>
	''' Tells SetFileSpec whether to open an existing pair or to write a new, empty pair.
	''' </summary>
	Public Enum OPENCREATE
		OPENIT
		CREATEIT
	End Enum
	
	''' <summary>
	''' Binds the object to a .shp/.shx pair named by FileSpec, with its extension replaced. OPENIT
	''' requires both files to exist and loads their headers. CREATEIT deletes any existing files
	''' and writes fresh headers for aShapeType. It must run before Item and Add, because it opens
	''' the handles and sets shapeType, RecordCount and the index length that they rely on.
	''' </summary>
	Public Sub SetFileSpec(ByRef FileSpec As CFileName, ByRef status As OPENCREATE, Optional ByRef aShapeType As SHAPEFILETYPE = SHAPEFILETYPE.typeNullShape)
		
		On Error GoTo PropError
		Dim exist As Boolean
		Dim exist1 As Boolean
		exist = False
		exist = False
		CFileName_Renamed = New CFileName
		CFileName_Renamed.SetExtension = "shp"
		CFileName_Renamed.SetFileSpec = FileSpec.GetFileSpec
		
		' Dir returns only the file name when the file exists, so comparing it in upper case with
		' base name plus extension tests existence regardless of letter case.
		If UCase(Dir(CFileName_Renamed.GetFileSpec)) = UCase((CFileName_Renamed.GetBaseName & "." & CFileName_Renamed.GetExtension)) Then
			exist = True
		End If
		
		If Not exist And status = OPENCREATE.OPENIT Then
			Err.Raise(-2147220980, "C_ShapeFile::SetFileSpec", "The specified file " & CFileName_Renamed.GetFileSpec & " does not exist.")
		End If
		' Deleting first makes the binary open below start from an empty file instead of
		' overwriting the start of old data.
		If exist And status = OPENCREATE.CREATEIT Then
			Kill(CFileName_Renamed.GetFileSpec)
		End If
		
		CFileName_Renamed.SetExtension = "shx"
		
		If UCase(Dir(CFileName_Renamed.GetFileSpec)) = UCase((CFileName_Renamed.GetBaseName & "." & CFileName_Renamed.GetExtension)) Then
			exist1 = True
		End If
		
		If Not exist1 And status = OPENCREATE.OPENIT Then
			Err.Raise(-2147220980, "C_ShapeFile::SetFileSpec", "The specified file " & CFileName_Renamed.GetFileSpec & " does not exist.")
		End If
		If exist1 And status = OPENCREATE.CREATEIT Then
			Kill(CFileName_Renamed.GetFileSpec)
		End If
		
		CFileName_Renamed.SetExtension = "shx"
		
		' FreeFile is called again only after the first open, so the two handles get different
		' numbers.
		ShxFileHandle = FreeFile
		FileOpen(ShxFileHandle, CFileName_Renamed.GetFileSpec, OpenMode.Binary, OpenAccess.ReadWrite)
		ShpFileHandle = FreeFile
		CFileName_Renamed.SetExtension = "shp"
		FileOpen(ShpFileHandle, CFileName_Renamed.GetFileSpec, OpenMode.Binary, OpenAccess.ReadWrite)
		
		' FileCode, FileLength and u1 to u5 are big-endian on disk and are swapped to native
		' order; version and shapeType are little-endian and are used as read.
		If status = OPENCREATE.OPENIT Then
			FileGet(ShxFileHandle, ShxMainFileHeader)
			ShxMainFileHeader.FileCode = Swap_32(ShxMainFileHeader.FileCode)
			ShxMainFileHeader.FileLength = Swap_32(ShxMainFileHeader.FileLength)
			ShxMainFileHeader.u1 = Swap_32(ShxMainFileHeader.u1)
			ShxMainFileHeader.u2 = Swap_32(ShxMainFileHeader.u2)
			ShxMainFileHeader.u3 = Swap_32(ShxMainFileHeader.u3)
			ShxMainFileHeader.u4 = Swap_32(ShxMainFileHeader.u4)
			ShxMainFileHeader.u5 = Swap_32(ShxMainFileHeader.u5)
			' Both handles are closed before raising, so a failed open leaves neither file open.
			If ShxMainFileHeader.FileCode <> 9994 Then
				FileClose(ShxFileHandle, ShpFileHandle)
				Err.Raise(-2147220985, "C_ShapeFile::SetFileSpec", "The shx file has an invalid shape code in the main header.")
			End If
			
			' The bounding-box doubles are little-endian on disk, so the extent is copied from
			' them without any swapping.
			FileGet(ShpFileHandle, ShpMainFileHeader)
			Extent.Left_Renamed = ShpMainFileHeader.BndBoxXmin
			Extent.Right_Renamed = ShpMainFileHeader.BndBoxXmax
			Extent.top = ShpMainFileHeader.BndBoxYmax
			Extent.bottom = ShpMainFileHeader.BndBoxYmin
			
			ShpMainFileHeader.FileCode = Swap_32(ShpMainFileHeader.FileCode)
			ShpMainFileHeader.FileLength = Swap_32(ShpMainFileHeader.FileLength)
			ShpMainFileHeader.u1 = Swap_32(ShpMainFileHeader.u1)
			ShpMainFileHeader.u2 = Swap_32(ShpMainFileHeader.u2)
			ShpMainFileHeader.u3 = Swap_32(ShpMainFileHeader.u3)
			ShpMainFileHeader.u4 = Swap_32(ShpMainFileHeader.u4)
			ShpMainFileHeader.u5 = Swap_32(ShpMainFileHeader.u5)
			If ShpMainFileHeader.FileCode <> 9994 Then
				FileClose(ShpFileHandle, ShxFileHandle)
				Err.Raise(-2147220985, "C_ShapeFile::SetFileSpec", "The shp file has an invalid shape code in the main header.")
			End If
			' FileLength counts 16-bit words: the 100-byte header is 50 words and each 8-byte
			' index entry is 4 words. An index of 70 words therefore holds (70 - 50) / 4 = 5
			' records.
			RecordCount = (ShxMainFileHeader.FileLength - 50) / 4
			shapeType = ShpMainFileHeader.shapeType
			ShpIsOpen = True
			ShxIsOpen = True
		Else
			If IsNothing(aShapeType) Then
				Err.Raise(-2147220979, "C_ShapeFile::SetFileSpec", "The ShapeType argument is not optional when argument status is CREATEIT")
			End If
			' A new file starts with a zero extent and no records. PutMainHeaders writes the
			' 100-byte headers, so the first record lands at byte 101 of each file.
			shapeType = aShapeType
			Extent.Left_Renamed = 0
			Extent.Right_Renamed = 0
			Extent.bottom = 0
			Extent.top = 0
			PutMainHeaders()
			RecordCount = 0
		End If
		
		Exit Sub
PropError: 
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Appends one shape to both files. The object's type name chooses the writer and must agree
	''' with the file's shape type. A shape whose IsNull is set is stored as a null record of 4
	''' content bytes. An object that is not one of the four classes raises an error, and so does
	''' one that cannot be assigned to _IShape.
	''' </summary>
	Public Sub Add(ByRef aShape As Object)
		
		On Error GoTo PropError
		Dim i As _IShape
		i = aShape
		Select Case TypeName(aShape)
			Case "CPoint"
				If shapeType <> SHAPEFILETYPE.typePoint Then
					Err.Raise(-2147220976, "CShapeFile::Add", "Cannot add type CPoint to a ShapeFile initialized as other type")
				End If
				If i.IsNull Then
					PutNull()
				Else
					'UPGRADE_WARNING: Couldn't resolve default property of object aShape. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					Call PutPoint(aShape)
				End If
			Case "CPolyLine"
				If shapeType <> SHAPEFILETYPE.typePolyLine Then
					Err.Raise(-2147220976, "CShapeFile::Add", "Cannot add type CPolyline to a ShapeFile initialized as other type")
				End If
				If i.IsNull Then
					PutNull()
				Else
					'UPGRADE_WARNING: Couldn't resolve default property of object aShape. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					Call PutPolyLine(aShape)
				End If
			Case "CPolygon"
				If shapeType <> SHAPEFILETYPE.typePolygon Then
					Err.Raise(-2147220976, "CShapeFile::Add", "Cannot add type CPolygon to a ShapeFile initialized as other type")
				End If
				If i.IsNull Then
					PutNull()
				Else
					'UPGRADE_WARNING: Couldn't resolve default property of object aShape. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					Call PutPolygon(aShape)
				End If
			Case "CMultiPoint"
				If shapeType <> SHAPEFILETYPE.typeMultiPoint Then
					Err.Raise(-2147220976, "CShapeFile::Add", "Cannot add type CMultiPoint to a ShapeFile initialized as other type")
				End If
				If i.IsNull Then
					PutNull()
				Else
					'UPGRADE_WARNING: Couldn't resolve default property of object aShape. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					PutMultiPoint(aShape)
				End If
				
			Case Else
				Err.Raise(-2147220975, "CShapeFile::Add", "Invalid shape type")
		End Select
		
		Exit Sub
PropError: 
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' FindOffset locates the index entry, and GetRecordHeader reads the 8-byte record header and
	''' leaves the file position at the content. The type, x and y are then read in sequence. A
	''' record number that differs from index raises an error. When the index lies beyond the index
	''' file, nothing is raised and the result is Nothing.
	''' </summary>
	Private Function ReadPoint(ByVal index As Integer) As CPoint
		
		On Error GoTo ProcError
		Dim aPoint As CPoint
		Dim x, y As Double
		Dim type As Integer
		If FindOffset(index) Then
			
			' offset is in 16-bit words from the start of the .shp file, so an offset of 50 gives
			' byte position 101, the first byte after the main header.
			Call GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
			If ShpRecordHeader.RecordNumber = index Then
				FileGet(ShpFileHandle, type)
				' A null record is accepted here, and any other type that differs from the header
				' type is refused.
				If type <> shapeType And type <> SHAPEFILETYPE.typeNullShape Then
					Err.Raise(-2147220978, "CShapeFile::ReadPoint", "A shape type does not match main header type.")
				End If
				' A null record carries no coordinates, so an object flagged with SetNull is
				' returned at once.
				If type = SHAPEFILETYPE.typeNullShape Then
					'UPGRADE_NOTE: Object aPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
					aPoint = New CPoint
					aPoint.SetNull = True
					ReadPoint = aPoint
					Exit Function
				End If
				
				FileGet(ShpFileHandle, x)
				FileGet(ShpFileHandle, y)
				'UPGRADE_NOTE: Object aPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				aPoint = New CPoint
				aPoint.x = x
				aPoint.y = y
				ReadPoint = aPoint
			Else
				Err.Raise(-2147220987, "CShapeFile::ReadPoint", "Index Record does not match main file Record")
			End If
		End If
		
		Exit Function
ProcError: 
		
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Function
	
	''' <summary>
	''' Reads a polyline record laid out as type, box, part count, point count, part start indices,
	''' and then all points as x, y pairs. The points are grouped into one CPart per part. Counts
	''' and part indices are checked against the record before any array is sized or any point is
	''' read.
	''' </summary>
	Private Function ReadPolyLine(ByVal index As Integer) As CPolyLine
		
		On Error GoTo ProcError
		Dim iPart As CPart
		Dim aPolyline As CPolyLine
		Dim aPoint As CPoint
		Dim i, j As Integer
		Dim x, y As Double
		Dim type As Integer
		Dim NumOfPart, TotPoint As Integer
		Dim tParts() As Integer
		If FindOffset(index) Then
			
			Call GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
			If ShpRecordHeader.RecordNumber = index Then
				FileGet(ShpFileHandle, type)
				If type <> shapeType And type <> SHAPEFILETYPE.typeNullShape Then
					Err.Raise(-2147220978, "CShapeFile::ReadPolygon", "A shape type does not match main header type.")
				End If
				If type = SHAPEFILETYPE.typeNullShape Then
					'UPGRADE_NOTE: Object aPolyline may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
					aPolyline = New CPolyLine
					aPolyline.SetNull = True
					ReadPolyLine = aPolyline
					Exit Function
				End If
				
				'UPGRADE_NOTE: Object aPolyline may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				aPolyline = New CPolyLine
				' The record's box is stored as Xmin, Ymin, Xmax, Ymax, which map to left, bottom,
				' right and top.
				FileGet(ShpFileHandle, x)
				aPolyline.Left_Renamed = x
				FileGet(ShpFileHandle, x)
				aPolyline.bottom = x
				FileGet(ShpFileHandle, x)
				aPolyline.Right_Renamed = x
				FileGet(ShpFileHandle, x)
				aPolyline.top = x
				
				FileGet(ShpFileHandle, NumOfPart)
				FileGet(ShpFileHandle, TotPoint)
				' Fixed content is 44 bytes (type 4, box 32, two counts 8), plus 4 per part index
				' and 16 per point. ContentLength is in words, so it is doubled. For 2 parts and
				' 10 points the record needs 8 + 160 + 44 = 212 bytes, so ContentLength must be at
				' least 106. The products use Long so that large counts cannot overflow Integer.
				If NumOfPart < 0 Or TotPoint < 0 Or CLng(NumOfPart) * 4 + CLng(TotPoint) * 16 + 44 > CLng(ShpRecordHeader.ContentLength) * 2 Then
					Err.Raise(-2147220977, "CShapeFile::ReadPolyLine", "The part or point count of a record does not fit its content length.")
				End If
				'UPGRADE_NOTE: Object tParts may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				ReDim tParts(NumOfPart - 1)
				FileGet(ShpFileHandle, tParts)
				If Not PartsAreValid(tParts, TotPoint) Then
					Err.Raise(-2147220977, "CShapeFile::ReadPolyLine", "A part index of a record is out of range.")
				End If
				
				' Points are read one after another, and the j bounds only decide how many go into
				' each part. With starts {0, 4} and 10 points, the first part takes points 0 to 3
				' and the last part takes 4 to 9, its end coming from TotPoint.
				For i = 0 To NumOfPart - 1 Step 1
					'UPGRADE_NOTE: Object iPart may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
					iPart = New CPart
					If i <> NumOfPart - 1 Then
						For j = tParts(i) To tParts(i + 1) - 1 Step 1
							'UPGRADE_NOTE: Object aPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
							aPoint = New CPoint
							FileGet(ShpFileHandle, x)
							FileGet(ShpFileHandle, y)
							aPoint.x = x
							aPoint.y = y
							iPart.Add(aPoint)
						Next j
					Else
						For j = tParts(i) To TotPoint - 1 Step 1
							'UPGRADE_NOTE: Object aPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
							aPoint = New CPoint
							FileGet(ShpFileHandle, x)
							FileGet(ShpFileHandle, y)
							aPoint.x = x
							aPoint.y = y
							iPart.Add(aPoint)
						Next j
					End If
					aPolyline.Add(iPart)
				Next i
				ReadPolyLine = aPolyline
			Else
				Err.Raise(-2147220987, "CShapeFile::ReadPolyLine", "Index Record does not match main file Record")
			End If
		Else
			Err.Raise(-2147220986, "CShapeFile::ReadPolyLine", "The offset read from index file is larger then the mainfile size")
		End If
		
		
		Exit Function
ProcError: 
		
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Function
	
	''' <summary>
	''' Reads a polygon record with the same layout and checks as ReadPolyLine, building a CPolygon
	''' whose parts are filled in file order.
	''' </summary>
	Private Function ReadPolygon(ByVal index As Integer) As CPolygon
		
		On Error GoTo ProcError
		Dim iPart As CPart
		Dim aPolygon As CPolygon
		Dim aPoint As CPoint
		Dim i, j As Integer
		Dim x, y As Double
		Dim type As Integer
		Dim NumOfPart, TotPoint As Integer
		Dim tParts() As Integer
		If FindOffset(index) Then
			
			Call GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
			If ShpRecordHeader.RecordNumber = index Then
				FileGet(ShpFileHandle, type)
				If type <> shapeType And type <> SHAPEFILETYPE.typeNullShape Then
					Err.Raise(-2147220978, "CShapeFile::ReadPolygon", "A shape type does not match main header type.")
				End If
				If type = SHAPEFILETYPE.typeNullShape Then
					'UPGRADE_NOTE: Object aPolygon may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
					aPolygon = New CPolygon
					aPolygon.SetNull = True
					ReadPolygon = aPolygon
					Exit Function
				End If
				
				'UPGRADE_NOTE: Object aPolygon may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				aPolygon = New CPolygon
				FileGet(ShpFileHandle, x)
				aPolygon.Left_Renamed = x
				FileGet(ShpFileHandle, x)
				aPolygon.bottom = x
				FileGet(ShpFileHandle, x)
				aPolygon.Right_Renamed = x
				FileGet(ShpFileHandle, x)
				aPolygon.top = x
				
				FileGet(ShpFileHandle, NumOfPart)
				FileGet(ShpFileHandle, TotPoint)
				If NumOfPart < 0 Or TotPoint < 0 Or CLng(NumOfPart) * 4 + CLng(TotPoint) * 16 + 44 > CLng(ShpRecordHeader.ContentLength) * 2 Then
					Err.Raise(-2147220977, "CShapeFile::ReadPolygon", "The part or point count of a record does not fit its content length.")
				End If
				'UPGRADE_NOTE: Object tParts may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				ReDim tParts(NumOfPart - 1)
				FileGet(ShpFileHandle, tParts)
				If Not PartsAreValid(tParts, TotPoint) Then
					Err.Raise(-2147220977, "CShapeFile::ReadPolygon", "A part index of a record is out of range.")
				End If
				
				For i = 0 To NumOfPart - 1 Step 1
					'UPGRADE_NOTE: Object iPart may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
					iPart = New CPart
					If i <> NumOfPart - 1 Then
						For j = tParts(i) To tParts(i + 1) - 1 Step 1
							'UPGRADE_NOTE: Object aPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
							aPoint = New CPoint
							FileGet(ShpFileHandle, x)
							FileGet(ShpFileHandle, y)
							aPoint.x = x
							aPoint.y = y
							iPart.Add(aPoint)
						Next j
					Else
						For j = tParts(i) To TotPoint - 1 Step 1
							'UPGRADE_NOTE: Object aPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
							aPoint = New CPoint
							FileGet(ShpFileHandle, x)
							FileGet(ShpFileHandle, y)
							aPoint.x = x
							aPoint.y = y
							iPart.Add(aPoint)
						Next j
					End If
					aPolygon.Add(iPart)
				Next i
				ReadPolygon = aPolygon
			Else
				Err.Raise(-2147220987, "CShapeFile::ReadPolygon", "Index Record does not match main file Record")
			End If
		Else
			Err.Raise(-2147220986, "CShapeFile::ReadPolygon", "The offset read from index file is larger then the mainfile size")
		End If
		
		
		Exit Function
ProcError: 
		
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Function
	
	''' <summary>
	''' Reads a multipoint record of type, box, point count and then the points, adding each point
	''' directly to the CMultiPoint without parts.
	''' </summary>
	Private Function ReadMultiPoint(ByVal index As Integer) As CMultiPoint
		
		On Error GoTo ProcError
		Dim aMultiPoint As CMultiPoint
		Dim aPoint As CPoint
		Dim i As Integer
		Dim numPoints As Integer
		Dim type As Integer
		Dim x, y As Double
		If FindOffset(index) Then
			
			Call GetRecordHeader(ShxRecordHeader.offset * 2 + 1)
			If ShpRecordHeader.RecordNumber = index Then
				FileGet(ShpFileHandle, type)
				If type <> shapeType And type <> SHAPEFILETYPE.typeNullShape Then
					Err.Raise(-2147220978, "C_ShapeFile::ReadPolys", "A shape type does not match main header type.")
				End If
				If type = SHAPEFILETYPE.typeNullShape Then
					'UPGRADE_NOTE: Object aMultiPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
					aMultiPoint = New CMultiPoint
					aMultiPoint.SetNull = True
					ReadMultiPoint = aMultiPoint
					Exit Function
				End If
				
				'UPGRADE_NOTE: Object aMultiPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				aMultiPoint = New CMultiPoint
				FileGet(ShpFileHandle, x)
				aMultiPoint.Left_Renamed = x
				FileGet(ShpFileHandle, x)
				aMultiPoint.bottom = x
				FileGet(ShpFileHandle, x)
				aMultiPoint.Right_Renamed = x
				FileGet(ShpFileHandle, x)
				aMultiPoint.top = x
				
				FileGet(ShpFileHandle, numPoints)
				' Fixed content is 40 bytes (type 4, box 32, count 4) plus 16 per point, so 3
				' points need 88 bytes, a ContentLength of at least 44 words.
				If numPoints < 0 Or CLng(numPoints) * 16 + 40 > CLng(ShpRecordHeader.ContentLength) * 2 Then
					Err.Raise(-2147220977, "CShapeFile::ReadMultiPoint", "The point count of a record does not fit its content length.")
				End If
				
				For i = 0 To numPoints - 1 Step 1
					'UPGRADE_NOTE: Object aPoint may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
					aPoint = New CPoint
					FileGet(ShpFileHandle, x)
					FileGet(ShpFileHandle, y)
					aPoint.x = x
					aPoint.y = y
					aMultiPoint.Add(aPoint)
				Next i
				
				ReadMultiPoint = aMultiPoint
			Else
				Err.Raise(-2147220987, "CShape_IO::ReadMultiPoint", "Index Record does not match main file Record")
			End If
		Else
			Err.Raise(-2147220986, "C_ShapeFile::ReadMultiPoint", "The offset read from index file is larger then the mainfile size")
		End If
		
		Exit Function
ProcError: 
		
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Function
	
	''' <summary>
	''' Accepts part starts only when each lies in 0 to TotPoint and none is smaller than the one
	''' before it. This keeps every j range in the readers within the point count. For TotPoint 10,
	''' {0, 4} passes, while {0, 12} and {5, 3} fail. An empty array passes.
	''' </summary>
	Private Function PartsAreValid(ByRef tParts() As Integer, ByVal TotPoint As Integer) As Boolean
		Dim i As Integer
		For i = 0 To UBound(tParts)
			If tParts(i) < 0 Or tParts(i) > TotPoint Then Return False
			If i > 0 AndAlso tParts(i) < tParts(i - 1) Then Return False
		Next i
		Return True
	End Function
	
	''' <summary>
	''' Reads the index entry for a 1-based record number into ShxRecordHeader and swaps both fields
	''' to native order. It returns False when the entry would run past the index length held in
	''' ShxMainFileHeader.FileLength.
	''' </summary>
	Private Function FindOffset(ByVal RecordNumber As Integer) As Boolean
		
		On Error GoTo PropError
		Dim pos As Integer
		If RecordNumber = 1 Then
			pos = 101
		Else
			' Entry n starts at byte 100 + (n - 1) * 8 + 1, so record 3 is read at byte 117; the
			' formula also gives 101 for record 1.
			pos = CInt(CInt(CShapeFile.FILESIZES.MainHeaderSize) + (RecordNumber - 1) * CInt(CShapeFile.FILESIZES.IndexRecSize) + 1)
		End If
		' An 8-byte entry at pos ends at pos + 7, so the last valid start is the byte length minus
		' 7. With a length of 70 words (140 bytes), record 5 at byte 133 is read and record 6 at
		' byte 141 is refused.
		If pos > (ShxMainFileHeader.FileLength * 2 - 7) Then
			Return False
		End If
		FileGet(ShxFileHandle, ShxRecordHeader, pos)
		ShxRecordHeader.ContentLength = Swap_32(ShxRecordHeader.ContentLength)
		ShxRecordHeader.offset = Swap_32(ShxRecordHeader.offset)
		Return True
		
PropError: 
		Err.Source = "C_ShapeFile::FindOffset"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Function
	
	Private Structure FourByteType
		Dim b1 As Byte
		Dim b2 As Byte
		Dim b3 As Byte
		Dim b4 As Byte
	End Structure
	
	Private Structure LongType
		Dim l As Integer
	End Structure
	
	''' <summary>
	''' Reverses the four bytes of an Integer to convert between the big-endian header fields and
	''' native little-endian values; applying it twice returns the input. For example, 50 becomes
	''' 0x32000000, which FilePut writes as the bytes 00 00 00 32.
	''' </summary>
	Private Function Swap_32(ByRef n As Integer) As Integer
		
		On Error GoTo PropError
		
		Dim tLong As LongType
		Dim tByte() As Byte
		Dim tByte1() As Byte
		
		tLong.l = n
		ReDim tByte(3)
		ReDim tByte1(3)
		tByte = BitConverter.GetBytes(tLong.l)
		tByte1(0) = tByte(3)
		tByte1(1) = tByte(2)
		tByte1(2) = tByte(1)
		tByte1(3) = tByte(0)
		tLong.l = BitConverter.ToInt32(tByte1, 0)
		
		Swap_32 = tLong.l
		Exit Function
PropError: 
		
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Function
	
	''' <summary>
	''' Nine 4-byte integers and eight doubles, 100 bytes in all, in the on-disk order of the main
	''' header, so one FileGet or FilePut moves the whole header.
	''' </summary>
	Private Structure T_MainFileHeader
		Dim FileCode As Integer
		Dim u1 As Integer
		Dim u2 As Integer
		Dim u3 As Integer
		Dim u4 As Integer
		Dim u5 As Integer
		Dim FileLength As Integer
		Dim version As Integer
		Dim shapeType As Integer
		Dim BndBoxXmin As Double
		Dim BndBoxYmin As Double
		Dim BndBoxXmax As Double
		Dim BndBoxYmax As Double
		Dim BndBoxZmin As Double
		Dim BndBoxZmax As Double
		Dim BndboxMmin As Double
		Dim BndBoxMmax As Double
	End Structure
	
	''' <summary>
	''' 1-based byte positions of the header fields for positioned FilePut. FileLength at 25 and the
	''' Xmin to Ymax box at 37 to 61 are rewritten after records are appended.
	''' </summary>
	Private Enum HEADEROFFSETS
		FileCode = 1
		u1 = 5
		u2 = 9
		u3 = 13
		u4 = 17
		u5 = 21
		FileLength = 25
		version = 29
		ShpType = 33
		Xmin = 37
		Ymin = 45
		Xmax = 53
		Ymax = 61
		zmin = 69
		zmax = 77
		mmin = 85
		mmax = 93
	End Enum
	
	''' <summary>
	''' Writes identical headers to both new, empty files at their current position, which is byte 1
	''' after opening. Code and length are stored swapped so that they land big-endian, and the
	''' length of 50 words covers the header alone. Afterwards the in-memory index length is reset
	''' to native order from the real file size, so FindOffset can use it.
	''' </summary>
	Private Sub PutMainHeaders()
		
		On Error GoTo PropError
		
		ShxMainFileHeader.FileCode = Swap_32(shpFileCode)
		ShxMainFileHeader.version = 1000
		ShxMainFileHeader.shapeType = shapeType
		ShxMainFileHeader.u1 = 0
		ShxMainFileHeader.u2 = 0
		ShxMainFileHeader.u3 = 0
		ShxMainFileHeader.u4 = 0
		ShxMainFileHeader.u5 = 0
		ShxMainFileHeader.FileLength = Swap_32(50)
		
		ShxMainFileHeader.BndBoxXmax = Extent.Right_Renamed
		ShxMainFileHeader.BndBoxXmin = Extent.Left_Renamed
		ShxMainFileHeader.BndBoxYmax = Extent.top
		ShxMainFileHeader.BndBoxYmin = Extent.bottom
		ShxMainFileHeader.BndBoxMmax = 0
		ShxMainFileHeader.BndboxMmin = 0
		ShxMainFileHeader.BndBoxZmax = 0
		ShxMainFileHeader.BndBoxZmin = 0
		
		ShpMainFileHeader.FileCode = Swap_32(shpFileCode)
		ShpMainFileHeader.version = 1000
		ShpMainFileHeader.shapeType = shapeType
		ShpMainFileHeader.u1 = 0
		ShpMainFileHeader.u2 = 0
		ShpMainFileHeader.u3 = 0
		ShpMainFileHeader.u4 = 0
		ShpMainFileHeader.u5 = 0
		ShpMainFileHeader.FileLength = Swap_32(50)
		
		ShpMainFileHeader.BndBoxXmax = Extent.Right_Renamed
		ShpMainFileHeader.BndBoxXmin = Extent.Left_Renamed
		ShpMainFileHeader.BndBoxYmax = Extent.top
		ShpMainFileHeader.BndBoxYmin = Extent.bottom
		ShpMainFileHeader.BndBoxMmax = 0
		ShpMainFileHeader.BndboxMmin = 0
		ShpMainFileHeader.BndBoxZmax = 0
		ShpMainFileHeader.BndBoxZmin = 0
		
		
		FilePut(ShpFileHandle, ShpMainFileHeader)
		FilePut(ShxFileHandle, ShxMainFileHeader)
		ShxMainFileHeader.FileLength = LOF(ShxFileHandle) / 2
		
		Exit Sub
PropError: 
		Err.Source = "CShapeFile::PutMainHeaders"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Header before each .shp record: the 1-based record number and the content length in words,
	''' both big-endian.
	''' </summary>
	Private Structure T_ShpRecordHeader
		Dim RecordNumber As Integer
		Dim ContentLength As Integer
	End Structure
	
	''' <summary>
	''' One 8-byte .shx entry: the record's offset and content length, both in words and big-endian.
	''' </summary>
	Private Structure T_ShxRecordHeader
		Dim offset As Integer
		Dim ContentLength As Integer
	End Structure
	
	''' <summary>
	''' Appends a null record: an index entry pointing at the current end of the .shp file, then a
	''' record header with a content length of 2 words and a shape type of 0. Both file-length
	''' fields at byte 25 are then rewritten from the new sizes.
	''' </summary>
	Private Sub PutNull()
		
		On Error GoTo PropError
		
		' The index offset must be taken from the .shp length before the record is appended,
		' because that length in words is exactly where the new record begins. Position LOF + 1
		' appends, and the next FilePut without a position continues right after it.
		FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
		FilePut(ShxFileHandle, Swap_32(2))
		
		FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
		FilePut(ShpFileHandle, Swap_32(2))
		' The literal is an Integer, so this writes the 4-byte null shape type.
		FilePut(ShpFileHandle, 0)
		FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
		FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25)
		' Keeps the native index length current, so records appended in this session can be read
		' back through Item.
		ShxMainFileHeader.FileLength = LOF(ShxFileHandle) / 2
		RecordCount = RecordCount + 1
		Exit Sub
PropError: 
		Err.Source = "CShapeFile::PutNull"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Appends a point record of 10 words: a 4-byte shape type, then x and y at 8 bytes each.
	''' RecordCount is incremented before PutExtent, which relies on a count of 1 to recognise the
	''' first record.
	''' </summary>
	Private Sub PutPoint(ByRef aPoint As CPoint)
		
		On Error GoTo PropError
		FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
		FilePut(ShxFileHandle, Swap_32(10))
		
		FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
		FilePut(ShpFileHandle, Swap_32(10))
		FilePut(ShpFileHandle, shapeType)
		FilePut(ShpFileHandle, aPoint.x)
		FilePut(ShpFileHandle, aPoint.y)
		
		FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
		FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25)
		ShxMainFileHeader.FileLength = LOF(ShxFileHandle) / 2
		RecordCount = RecordCount + 1
		Call PutExtent(aPoint)
		Exit Sub
PropError: 
		Err.Source = "C_ShapeFile::PutPoints"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Appends a polyline record. The first pass over the parts builds each part's start index and
	''' the total point count. The second pass writes the points in the same order, so both passes
	''' must walk the parts identically.
	''' </summary>
	Private Sub PutPolyLine(ByRef aShape As CPolyLine)
		
		On Error GoTo PropError
		Dim iPart As CPart
		Dim aPoint As CPoint
		Dim RecLength, iTpts As Integer
		Dim tPoints As Integer
		Dim TotRecLength As Integer
		Dim tParts() As Integer
		Dim theShape As _IShape
		
		theShape = aShape
		' Count here is the number of parts, so tPoints is written as the part count and sizes
		' tParts, while TotRecLength accumulates the number of points.
		tPoints = aShape.Count
		TotRecLength = 0
		'UPGRADE_WARNING: Lower bound of array tParts was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AB1B-40DD-84EC-840F3C59B9AE"'
		ReDim tParts(tPoints - 1)
		iTpts = 0
		For Each iPart In aShape
			TotRecLength = TotRecLength + iPart.Count
			If iTpts = 0 Then
				
				tParts(iTpts) = 0
			Else
				' Each start is the number of points in all earlier parts, so parts of 3 and 4
				' points give starts {0, 3}.
				tParts(iTpts) = TotRecLength - iPart.Count
			End If
			iTpts = iTpts + 1
		Next iPart
		
		' Same size rule the readers check: for starts {0, 3} and 7 points, 2 * 4 + 7 * 16 + 44 =
		' 164 bytes, stored as 82 words.
		RecLength = tPoints * 4 + TotRecLength * 16 + 44
		
		FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
		FilePut(ShxFileHandle, Swap_32(RecLength / 2))
		
		FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
		FilePut(ShpFileHandle, Swap_32(RecLength / 2))
		FilePut(ShpFileHandle, shapeType)
		FilePut(ShpFileHandle, theShape.Left_Renamed)
		FilePut(ShpFileHandle, theShape.bottom)
		FilePut(ShpFileHandle, theShape.Right_Renamed)
		FilePut(ShpFileHandle, theShape.top)
		
		FilePut(ShpFileHandle, tPoints)
		FilePut(ShpFileHandle, TotRecLength)
		FilePut(ShpFileHandle, tParts)
		For Each iPart In aShape
			For Each aPoint In iPart
				FilePut(ShpFileHandle, aPoint.x)
				FilePut(ShpFileHandle, aPoint.y)
			Next aPoint
		Next iPart
		FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
		FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25)
		ShxMainFileHeader.FileLength = LOF(ShxFileHandle) / 2
		RecordCount = RecordCount + 1
		
		Call PutExtent(aShape)
		
		Exit Sub
PropError: 
		Err.Source = "CShapeFile::PutPolyLine"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Appends a polygon record with the same layout as PutPolyLine, walking the parts by 1-based
	''' Item index instead of For Each. Start indices are built in the first loop and points are
	''' written in the second.
	''' </summary>
	Private Sub PutPolygon(ByRef aShape As CPolygon)
		
		On Error GoTo PropError
		Dim iPart As CPart
		Dim aPoint As CPoint
		Dim i, j As Integer
		Dim iPoint As Integer
		Dim RecLength As Integer
		Dim tPoints As Integer
		Dim TotRecLength As Integer
		Dim tParts() As Integer
		Dim theShape As _IShape
		
		theShape = aShape
		tPoints = aShape.Count
		TotRecLength = 0
		'UPGRADE_WARNING: Lower bound of array tParts was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AB1B-40DD-84EC-840F3C59B9AE"'
		ReDim tParts(tPoints - 1)
		j = 0
		For i = 1 To aShape.Count Step 1
			iPart = aShape.Item(i)
			TotRecLength = TotRecLength + iPart.Count
			If j = 0 Then
				tParts(j) = 0
			Else
				tParts(j) = TotRecLength - iPart.Count
			End If
			j = j + 1
		Next i
		
		RecLength = tPoints * 4 + TotRecLength * 16 + 44
		FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
		FilePut(ShxFileHandle, Swap_32(RecLength / 2))
		
		FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
		FilePut(ShpFileHandle, Swap_32(RecLength / 2))
		FilePut(ShpFileHandle, shapeType)
		FilePut(ShpFileHandle, theShape.Left_Renamed)
		FilePut(ShpFileHandle, theShape.bottom)
		FilePut(ShpFileHandle, theShape.Right_Renamed)
		FilePut(ShpFileHandle, theShape.top)
		FilePut(ShpFileHandle, tPoints)
		FilePut(ShpFileHandle, TotRecLength)
		FilePut(ShpFileHandle, tParts)
		For i = 1 To aShape.Count Step 1
			iPart = aShape.Item(i)
			For iPoint = 1 To iPart.Count Step 1
				aPoint = iPart.Item(iPoint)
				FilePut(ShpFileHandle, aPoint.x)
				FilePut(ShpFileHandle, aPoint.y)
			Next iPoint
		Next i
		FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
		FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25)
		ShxMainFileHeader.FileLength = LOF(ShxFileHandle) / 2
		RecordCount = RecordCount + 1
		
		Call PutExtent(aShape)
		
		Exit Sub
PropError: 
		Err.Source = "CShapeFile::PutPolygon"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Appends a multipoint record of 40 fixed bytes plus 16 per point, so 3 points give 88 bytes,
	''' written as 44 words.
	''' </summary>
	Private Sub PutMultiPoint(ByRef aShape As CMultiPoint)
		
		On Error GoTo PropError
		Dim aPoint As CPoint
		Dim RecLength As Integer
		Dim tPoints As Integer
		Dim theShape As _IShape
		
		theShape = aShape
		tPoints = aShape.Count
		
		RecLength = tPoints * 16 + 40
		FilePut(ShxFileHandle, Swap_32(LOF(ShpFileHandle) / 2), LOF(ShxFileHandle) + 1)
		FilePut(ShxFileHandle, Swap_32(RecLength / 2))
		
		FilePut(ShpFileHandle, Swap_32(RecordCount + 1), LOF(ShpFileHandle) + 1)
		FilePut(ShpFileHandle, Swap_32(RecLength / 2))
		FilePut(ShpFileHandle, shapeType)
		FilePut(ShpFileHandle, theShape.Left_Renamed)
		FilePut(ShpFileHandle, theShape.bottom)
		FilePut(ShpFileHandle, theShape.Right_Renamed)
		FilePut(ShpFileHandle, theShape.top)
		
		FilePut(ShpFileHandle, tPoints)
		For Each aPoint In aShape
			FilePut(ShpFileHandle, aPoint.x)
			FilePut(ShpFileHandle, aPoint.y)
		Next aPoint
		FilePut(ShpFileHandle, Swap_32(LOF(ShpFileHandle) / 2), 25)
		FilePut(ShxFileHandle, Swap_32(LOF(ShxFileHandle) / 2), 25)
		ShxMainFileHeader.FileLength = LOF(ShxFileHandle) / 2
		RecordCount = RecordCount + 1
		Call PutExtent(aShape)
		Exit Sub
PropError: 
		Err.Source = "CShapeFile::PutMultiPoints"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Merges a shape's box into the file extent. Only when a side moved does it rewrite the four
	''' box doubles in both headers at their fixed positions. Callers increment RecordCount first,
	''' so a count of 1 marks the first record, and its box replaces the extent outright.
	''' </summary>
	Private Sub PutExtent(ByRef aShape As Object)
		
		On Error GoTo PropError
		Dim theShape As _IShape
		Dim changed As Boolean
		theShape = aShape
		changed = False
		If RecordCount = 1 Then
			Extent.Left_Renamed = theShape.Left_Renamed
			Extent.Right_Renamed = theShape.Right_Renamed
			Extent.top = theShape.top
			Extent.bottom = theShape.bottom
			changed = True
		Else
			If theShape.Left_Renamed < Extent.Left_Renamed Then
				Extent.Left_Renamed = theShape.Left_Renamed
				changed = True
			End If
			If theShape.Right_Renamed > Extent.Right_Renamed Then
				Extent.Right_Renamed = theShape.Right_Renamed
				changed = True
			End If
			' Top is the larger y and bottom the smaller, so the box grows upward when top
			' increases and downward when bottom decreases.
			If theShape.top > Extent.top Then
				Extent.top = theShape.top
				changed = True
			End If
			If theShape.bottom < Extent.bottom Then
				Extent.bottom = theShape.bottom
				changed = True
			End If
		End If
		
		If changed Then
			FilePut(ShpFileHandle, Extent.Right_Renamed, HEADEROFFSETS.Xmax)
			FilePut(ShpFileHandle, Extent.Left_Renamed, HEADEROFFSETS.Xmin)
			FilePut(ShpFileHandle, Extent.top, HEADEROFFSETS.Ymax)
			FilePut(ShpFileHandle, Extent.bottom, HEADEROFFSETS.Ymin)
			
			FilePut(ShxFileHandle, Extent.Right_Renamed, HEADEROFFSETS.Xmax)
			FilePut(ShxFileHandle, Extent.Left_Renamed, HEADEROFFSETS.Xmin)
			FilePut(ShxFileHandle, Extent.top, HEADEROFFSETS.Ymax)
			FilePut(ShxFileHandle, Extent.bottom, HEADEROFFSETS.Ymin)
		End If
		Exit Sub
PropError: 
		Err.Source = "CShapeFile::PutExtent"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Reads the 8-byte record header at a 1-based byte position and swaps both fields to native
	''' order. It leaves the file position at the first content byte, which the readers depend on
	''' for their unpositioned FileGet calls.
	''' </summary>
	Private Sub GetRecordHeader(ByRef offset As Integer)
		
		On Error GoTo PropError
		
		FileGet(ShpFileHandle, ShpRecordHeader, offset)
		ShpRecordHeader.ContentLength = Swap_32(ShpRecordHeader.ContentLength)
		ShpRecordHeader.RecordNumber = Swap_32(ShpRecordHeader.RecordNumber)
		
		Exit Sub
PropError: 
		Err.Source = "C_ShapeFile::GetRecordHeader"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	''' <summary>
	''' Creates the extent object that SetFileSpec and PutExtent write into; New calls this, so the
	''' extent exists before any file is bound.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		
		On Error GoTo PropError
		ShpIsOpen = False
		ShxIsOpen = False
		Extent = New CRect
		
		Exit Sub
PropError: 
		Err.Source = "C_ShapeFile::Class_Initialize"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	''' <summary>
	''' Closes both files and drops the extent, after which the object holds neither file open.
	''' </summary>
	Friend Sub Class_Terminate_Renamed()
		
		On Error GoTo PropError
		
		FileClose(ShpFileHandle)
		ShpIsOpen = False
		FileClose(ShxFileHandle)
		ShxIsOpen = False
		Extent = Nothing
		
		Exit Sub
PropError: 
		Err.Source = "C_ShapeFile::Class_Terminate"
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
End Class
