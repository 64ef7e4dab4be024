Imports System.IO
Imports System.Windows.Forms
Imports ShapeToArray
Imports Xunit

Public Class ShapeToArrayTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a fresh instance for each test, so every test gets its own folder. The
    ''' constructor creates it and Dispose removes it with all its contents.
    ''' </summary>
    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "shp" & Guid.NewGuid().ToString("N"))

    ' Each record is a list of parts, each part x0, y0, x1, y1, ...; a record without parts is a null shape.
    Private Shared ReadOnly Points As Double()()() = {New Double()() {New Double() {1, 2}}, New Double()() {New Double() {3, 4}}, New Double()() {New Double() {-5, 6}}}
    ''' <summary>
    ''' Record 0 has one part and record 1 has two. The reader turns each part into its own object,
    ''' which gives three lines from two records.
    ''' </summary>
    Private Shared ReadOnly Lines As Double()()() = {New Double()() {New Double() {0, 0, 1, 1}}, New Double()() {New Double() {2, 2, 3, 3, 4, 2}, New Double() {5, 5, 6, 6}}}
    Private Shared ReadOnly Polygons As Double()()() = {New Double()() {New Double() {0, 0, 0, 4, 4, 4, 4, 0, 0, 0}, New Double() {1, 1, 2, 1, 2, 2, 1, 1}}}
    ''' <summary>
    ''' One multipoint record with two points, which the reader returns as two separate point
    ''' objects.
    ''' </summary>
    Private Shared ReadOnly MultiPoints As Double()()() = {New Double()() {New Double() {7, 8, 9, 10}}}

    Public Sub New()
        Directory.CreateDirectory(m_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_dir, True)
    End Sub

    ''' <summary>
    ''' Reverses the byte order so that BitConverter's little-endian output lands as big-endian. For
    ''' example, 1 is written as bytes 00 00 00 01, the order that the shapefile header fields and
    ''' the record headers need.
    ''' </summary>
    Private Shared Function BE(ByVal n As Integer) As Integer
        Dim b() As Byte = BitConverter.GetBytes(n)
        Array.Reverse(b)
        Return BitConverter.ToInt32(b, 0)
    End Function

    ' Writes name.shp, name.shx and name.dbf holding the records as shapes of the given type.
    Private Function WriteShapes(ByVal name As String, ByVal type As Integer, ByVal records As Double()()()) As String
        Dim shp As New MemoryStream, shx As New MemoryStream
        Dim sw As New BinaryWriter(shp), xw As New BinaryWriter(shx)
        ' Reserves the 100-byte file header in both streams. It is filled in after the loop, once
        ' the final stream lengths are known.
        sw.Write(New Byte(99) {}) : xw.Write(New Byte(99) {})
        For i As Integer = 0 To records.Length - 1
            Dim parts As Double()() = records(i)
            Dim all As Double() = parts.SelectMany(Function(p) p).ToArray()
            Dim nPts As Integer = all.Length \ 2
            ' Content bytes after the 8-byte record header. A null shape is 4 (type only). A point
            ' is 4+16. A multipoint is 4+32 (box) +4 (count) +16n. A line or polygon is
            ' 4+32+4+4+4·parts+16n. The two-part record of Lines gives 44+8+80=132.
            Dim content As Integer = If(nPts = 0, 4, If(type = 1, 20, If(type = 8, 40 + 16 * nPts, 44 + 4 * parts.Length + 16 * nPts)))
            ' The index entry holds the record's offset and length in 16-bit words, both
            ' big-endian. The first record starts at word 50, right after the header.
            xw.Write(BE(CInt(shp.Length \ 2))) : xw.Write(BE(content \ 2))
            ' Record numbers are 1-based and big-endian, while the shape type is little-endian. A
            ' record with no points is written as type 0, the null shape.
            sw.Write(BE(i + 1)) : sw.Write(BE(content \ 2)) : sw.Write(If(nPts = 0, 0, type))
            ' Points carry no box, part count or part index, only the coordinates written below.
            If type <> 1 And nPts > 0 Then
                Dim xs = all.Where(Function(v, k) k Mod 2 = 0), ys = all.Where(Function(v, k) k Mod 2 = 1)
                sw.Write(xs.Min()) : sw.Write(ys.Min()) : sw.Write(xs.Max()) : sw.Write(ys.Max())
                If type <> 8 Then sw.Write(parts.Length)
                sw.Write(nPts)
                Dim start As Integer = 0
                ' A multipoint has no part index, so the loop runs over an empty array.
                For Each p As Double() In If(type = 8, New Double()() {}, parts)
                    ' Each part index is the number of the part's first point. For the two-part
                    ' record of Lines this gives 0, then 3.
                    sw.Write(start) : start += p.Length \ 2
                Next
            End If
            For Each v As Double In all : sw.Write(v) : Next
        Next
        For Each s As MemoryStream In {shp, shx}
            Dim w As New BinaryWriter(s)
            ' The file code 9994 and the length in words are big-endian. The version 1000 and the
            ' shape type follow as little-endian. The header's bounding box is left as zeros.
            s.Position = 0 : w.Write(BE(9994))
            s.Position = 24 : w.Write(BE(CInt(s.Length \ 2))) : w.Write(1000) : w.Write(type)
        Next
        Dim file As String = Path.Combine(m_dir, name & ".shp")
        System.IO.File.WriteAllBytes(file, shp.ToArray())
        System.IO.File.WriteAllBytes(Path.ChangeExtension(file, "shx"), shx.ToArray())
        ' dBase III table with one numeric field ID, one row per record.
        Dim dbf As New MemoryStream, dw As New BinaryWriter(dbf)
        ' The dBase header carries the row count as a little-endian integer, then the header
        ' length and the row length as shorts.
        dw.Write(New Byte() {3, 126, 1, 1}) : dw.Write(records.Length) : dw.Write(CShort(65)) : dw.Write(CShort(5)) : dw.Write(New Byte(19) {})
        dw.Write(Text.Encoding.ASCII.GetBytes("ID")) : dw.Write(New Byte(8) {}) : dw.Write(AscW("N"c)) : dw.Write(New Byte(3) {})
        dw.Write(CByte(4)) : dw.Write(New Byte(14) {}) : dw.Write(CByte(13))
        ' Each row is 5 bytes: a blank deletion flag followed by the ID right-aligned in 4
        ' characters, matching the row length written in the header.
        For i As Integer = 1 To records.Length : dw.Write(Text.Encoding.ASCII.GetBytes(" " & CStr(i).PadLeft(4))) : Next
        ' Byte 26 ends the table.
        dw.Write(CByte(26))
        System.IO.File.WriteAllBytes(Path.ChangeExtension(file, "dbf"), dbf.ToArray())
        Return file
    End Function

    ''' <summary>
    ''' Produces the object type followed by every pair as "x,y", so a single string comparison
    ''' checks both the type and the whole geometry.
    ''' </summary>
    Private Shared Function Describe(ByVal o As BoundaryObject.BoundaryObject) As String
        Dim s As String = o.ObjectType.ToString()
        For i As Integer = 0 To o.NumPairs - 1
            s &= " " & o.PairByIndex(i).xVal & "," & o.PairByIndex(i).yVal
        Next
        Return s
    End Function

    ''' <summary>
    ''' Looks for any visible form. GetNextObject leaves one open while a file is being read, and
    ''' the other calls must leave none.
    ''' </summary>
    Private Shared Function DialogShown() As Boolean
        Return Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Visible)
    End Function

    <Fact>
    Public Sub GetArraysReturnsEveryPointPartAndRing()
        ' Each point of a multipoint, each part of a line and each polygon ring becomes its own
        ' object, and the null record in the middle is skipped.
        Dim cases = {
            Tuple.Create(WriteShapes("points", 1, Points), "bndPoint 1,2|bndPoint 3,4|bndPoint -5,6"),
            Tuple.Create(WriteShapes("lines", 3, Lines), "bndLine 0,0 1,1|bndLine 2,2 3,3 4,2|bndLine 5,5 6,6"),
            Tuple.Create(WriteShapes("polygons", 5, Polygons), "bndPolygon 0,0 0,4 4,4 4,0 0,0|bndPolygon 1,1 2,1 2,2 1,1"),
            Tuple.Create(WriteShapes("multipoints", 8, MultiPoints), "bndPoint 7,8|bndPoint 9,10"),
            Tuple.Create(WriteShapes("nulls", 3, {Lines(0), New Double()() {}, Lines(1)}), "bndLine 0,0 1,1|bndLine 2,2 3,3 4,2|bndLine 5,5 6,6")}
        For Each c In cases
            Dim objects() As BoundaryObject.BoundaryObject = New SHPtoArrayNET().GetArrays(c.Item1)
            Assert.Equal(c.Item2, String.Join("|", objects.Select(AddressOf Describe)))
            Assert.False(DialogShown())
        Next
    End Sub

    <Fact>
    Public Sub GetNextObjectReturnsOneObjectPerCallThenNothing()
        Dim file As String = WriteShapes("lines", 3, Lines)
        Dim reader As New SHPtoArrayNET
        ' The reader keeps the file and its form open between calls and hands back one part per
        ' call. After the last part it returns Nothing and closes the form.
        Assert.Equal("bndLine 0,0 1,1", Describe(reader.GetNextObject(file)))
        Assert.True(DialogShown())
        Assert.Equal("bndLine 2,2 3,3 4,2", Describe(reader.GetNextObject(file)))
        Assert.Equal("bndLine 5,5 6,6", Describe(reader.GetNextObject(file)))
        Assert.Null(reader.GetNextObject(file))
        Assert.False(DialogShown())
    End Sub

    <Fact>
    Public Sub MoveToObjectLoadsOnePartOfOneShape()
        Dim reader As New SHPtoArrayNET
        Assert.Equal(2, reader.OpenSHPFile(WriteShapes("lines", 3, Lines)))
        ' The record index starts at 0 and the part number at 1, so (1, 2) loads the second part
        ' of the second line record. numParts still counts all parts of that record.
        Assert.True(reader.MoveToObject(1, 2))
        ' The default property reader(1) returns the same value as xVal(1).
        Assert.Equal({2, 2, 5.0, 5.0, 6.0, 6.0}, {reader.numPairs, reader.numParts, reader.xVal(0), reader.yVal(0), reader(1), reader.yVal(1)})
        Assert.Equal(" ", reader.SHPDesc)
        Assert.Equal(SHPtoArrayNET.shapeType.shpLine, reader.SHPType)

        reader.OpenSHPFile(WriteShapes("polygons", 5, Polygons))
        Assert.True(reader.MoveToObject(0, 2))
        Assert.Equal({4, 2, 2.0, 1.0}, {reader.numPairs, reader.numParts, reader.xVal(1), reader.yVal(1)})
        Assert.Equal(SHPtoArrayNET.shapeType.shpPolygon, reader.SHPType)

        reader.OpenSHPFile(WriteShapes("points", 1, Points))
        Assert.True(reader.MoveToObject(0))
        Assert.Equal({1, 1, 1.0, 2.0}, {reader.numPairs, reader.numParts, reader.xVal(0), reader.yVal(0)})
        Assert.Equal(SHPtoArrayNET.shapeType.shpPoint, reader.SHPType)

        reader.OpenSHPFile(WriteShapes("multipoints", 8, MultiPoints))
        Assert.True(reader.MoveToObject(0))
        ' A multipoint reports each of its points as a separate part.
        Assert.Equal({2, 2, 9.0, 10.0}, {reader.numPairs, reader.numParts, reader.xVal(1), reader.yVal(1)})
    End Sub

    <Fact>
    Public Sub ReadingReleasesTheFile()
        Dim file As String = WriteShapes("lines", 3, Lines)
        Assert.Equal(3, New SHPtoArrayNET().GetArrays(file).Length)
        Assert.Equal(3, New SHPtoArrayNET().GetArrays(file).Length)
        Dim reader As New SHPtoArrayNET
        Assert.Equal(2, reader.OpenSHPFile(file))
        ' Index 2 is past the last of the two records. The reopen that follows only succeeds if
        ' the file was not left held by this failed move or by the earlier reads.
        Assert.False(reader.MoveToObject(2))
        Assert.Equal(2, reader.OpenSHPFile(file))
    End Sub

    <Fact>
    Public Sub OpenRefusesWhatIsNoShapeFile()
        Dim good As String = WriteShapes("lines", 3, Lines)
        Dim wrongCode As String = WriteShapes("wrong", 3, Lines)
        Dim bytes() As Byte = System.IO.File.ReadAllBytes(wrongCode)
        ' Byte 3 is the low byte of the big-endian file code, so zeroing it turns 9994 into a
        ' different code.
        bytes(3) = 0
        System.IO.File.WriteAllBytes(wrongCode, bytes)
        Dim reader As New SHPtoArrayNET
        ' A relative name, a missing file, a path through "..", and a wrong file code are all
        ' refused with 0. The same reader then still opens a good file afterwards.
        For Each spec As String In {"lines.shp", Path.Combine(m_dir, "none.shp"), Path.Combine(m_dir, "..", Path.GetFileName(m_dir), "lines.shp"), wrongCode}
            Assert.Equal(0, reader.OpenSHPFile(spec))
        Next
        Assert.Null(New SHPtoArrayNET().GetArrays(Path.Combine(m_dir, "none.shp")))
        Assert.Equal(2, reader.OpenSHPFile(good))
    End Sub

    <Fact>
    Public Sub CorruptRecordEndsReading()
        Dim file As String = WriteShapes("lines", 3, Lines)
        Dim bytes() As Byte = System.IO.File.ReadAllBytes(file)
        ' The part count of record 1 (after the 100-byte header, the record header, the type and the box).
        BitConverter.GetBytes(1000).CopyTo(bytes, 144)
        System.IO.File.WriteAllBytes(file, bytes)
        Assert.Null(New SHPtoArrayNET().GetArrays(file))
        Assert.False(DialogShown())
    End Sub

    <Fact>
    Public Sub CancelEndsReading()
        ' One line of three parts; the cancel comes inside it, and the next read starts again.
        Dim file As String = WriteShapes("lines", 3, {New Double()() {Lines(0)(0), Lines(1)(0), Lines(1)(1)}})
        Dim reader As New SHPtoArrayNET
        ' The first part comes back while the form stays open. The form's only button cancels the
        ' read, so the next call returns Nothing and a later GetArrays starts from the beginning
        ' again.
        Assert.NotNull(reader.GetNextObject(file))
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Visible)
        dialog.Controls.OfType(Of Button)().Single().PerformClick()
        Assert.Null(reader.GetNextObject(file))
        Assert.False(DialogShown())
        Assert.Equal(3, reader.GetArrays(file).Length)
    End Sub
End Class
