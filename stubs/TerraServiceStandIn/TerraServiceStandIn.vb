' Stand-in for the aerial-photo web service (TerraService2.asmx, namespace
' http://terraserver-usa.com/terraserver/) that 3DTopography's GetAerialPhotoOnline asks for tiles.
' That service can't be had, so this small server answers, on loopback only, the two SOAP calls the
' program's proxy (com.terraserver_usa.TerraService) makes:
'   GetAreaFromRect  the corner tiles (ids and corners) of the tile grid over a rectangle, for a
'                    theme and scale;
'   GetTile          a generated PNG image of one tile.
' The grid: tiles are TileSize pixels square, a pixel is 2^n metres at Scale n (Scale1m = 0), and
' a degree of latitude is taken as MetresPerDegree, so a tile is the same number of degrees wide
' and tall. X counts tiles eastward from longitude 0 and Y northward from the equator; one scene
' holds the whole grid. A tile's image is one colour with a darker border: red is X and green is Y
' (each modulo 256), blue the theme.

Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class Server
    Implements IDisposable

    Public Const TileSize As Integer = 200
    Public Const MetresPerDegree As Double = 111320.0
    Private Const Scene As Integer = 1
    Private Const TerraNamespace As String = "http://terraserver-usa.com/terraserver/"
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly ms_scales As String() = {"Scale1m", "Scale2m", "Scale4m", "Scale8m", "Scale16m", "Scale32m", "Scale64m", "Scale128m", "Scale256m", "Scale512m", "Scale1km", "Scale2km", "Scale4km", "Scale8km", "Scale16km"}
    Private Shared ReadOnly ms_themes As String() = {"Photo", "Topo", "Relief"}

    Private m_listener As New HttpListener
    Private m_url As String

    ''' <summary>Listens on 127.0.0.1 at port, or at a free port when port is 0.</summary>
    Public Sub New(ByVal port As Integer)
        If port = 0 Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        m_url = "http://127.0.0.1:" & port & "/TerraService2.asmx"
        m_listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        m_listener.Start()
        Dim worker As New Thread(AddressOf serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>The address to give the program's TerraService setting.</summary>
    Public ReadOnly Property Url() As String
        Get
            Return m_url
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        m_listener.Close()
    End Sub

    Private Sub serve()
        Do
            Dim context As HttpListenerContext
            Try
                context = m_listener.GetContext()
            Catch ex As Exception
                Exit Do ' closed
            End Try
            Dim status As Integer = 200
            Dim reply As String
            Try
                Dim request As New XmlDocument
                request.Load(context.Request.InputStream)
                Dim ns As New XmlNamespaceManager(request.NameTable)
                ns.AddNamespace("soap", SoapNamespace)
                ns.AddNamespace("t", TerraNamespace)
                Dim body As XmlElement = CType(request.SelectSingleNode("/soap:Envelope/soap:Body/*", ns), XmlElement)
                If body Is Nothing Then Throw New ArgumentException("No SOAP body.")
                Select Case body.LocalName
                    Case "GetAreaFromRect"
                        reply = areaFromRect(readPoint(body, "t:upperLeft", ns), readPoint(body, "t:lowerRight", ns), _
                                             text(body, "t:theme", ns), text(body, "t:scale", ns))
                    Case "GetTile"
                        reply = tile(body.SelectSingleNode("t:id", ns), ns)
                    Case Else
                        Throw New ArgumentException("Unknown method " & body.LocalName & ".")
                End Select
            Catch ex As Exception
                status = 500
                reply = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & Global.System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>"
            End Try
            Try
                Dim bytes As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNamespace & """><soap:Body>" & reply & "</soap:Body></soap:Envelope>")
                context.Response.StatusCode = status
                context.Response.ContentType = "text/xml; charset=utf-8"
                context.Response.ContentLength64 = bytes.Length
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Catch ex As Exception
                ' The client went away; serve the next request.
            End Try
        Loop
    End Sub

    ' GetAreaFromRect: the tiles holding the four corners of the rectangle.
    Private Function areaFromRect(ByVal upperLeft As Double(), ByVal lowerRight As Double(), ByVal theme As String, ByVal scale As String) As String
        Dim degrees As Double = tileDegrees(scale)
        checkTheme(theme)
        Dim west As Integer = CInt(Math.Floor(upperLeft(0) / degrees)), east As Integer = CInt(Math.Floor(lowerRight(0) / degrees))
        Dim north As Integer = CInt(Math.Floor(upperLeft(1) / degrees)), south As Integer = CInt(Math.Floor(lowerRight(1) / degrees))
        Return "<GetAreaFromRectResponse xmlns=""" & TerraNamespace & """><GetAreaFromRectResult>" & _
               corner("NorthWest", theme, scale, degrees, west, north) & corner("NorthEast", theme, scale, degrees, east, north) & _
               corner("SouthWest", theme, scale, degrees, west, south) & corner("SouthEast", theme, scale, degrees, east, south) & _
               "</GetAreaFromRectResult></GetAreaFromRectResponse>"
    End Function

    Private Shared Function corner(ByVal name As String, ByVal theme As String, ByVal scale As String, ByVal degrees As Double, ByVal x As Integer, ByVal y As Integer) As String
        Return "<" & name & "><TileMeta><Id><Theme>" & theme & "</Theme><Scale>" & scale & "</Scale><Scene>" & Scene & "</Scene><X>" & x & "</X><Y>" & y & "</Y></Id>" & _
               point("NorthWest", x * degrees, (y + 1) * degrees) & point("NorthEast", (x + 1) * degrees, (y + 1) * degrees) & _
               point("SouthWest", x * degrees, y * degrees) & point("SouthEast", (x + 1) * degrees, y * degrees) & _
               "</TileMeta></" & name & ">"
    End Function

    Private Shared Function point(ByVal name As String, ByVal lon As Double, ByVal lat As Double) As String
        Return "<" & name & "><Lon>" & XmlConvert.ToString(lon) & "</Lon><Lat>" & XmlConvert.ToString(lat) & "</Lat></" & name & ">"
    End Function

    ' GetTile: the image of the tile with this id, as base64 PNG bytes.
    Private Function tile(ByVal id As XmlNode, ByVal ns As XmlNamespaceManager) As String
        If id Is Nothing Then Throw New ArgumentException("No tile id.")
        Dim theme As String = text(id, "t:Theme", ns)
        tileDegrees(text(id, "t:Scale", ns))
        If XmlConvert.ToInt32(text(id, "t:Scene", ns)) <> Scene Then Throw New ArgumentException("No such scene.")
        Dim x As Integer = XmlConvert.ToInt32(text(id, "t:X", ns)), y As Integer = XmlConvert.ToInt32(text(id, "t:Y", ns))
        Dim fill As Drawing.Color = Drawing.Color.FromArgb(((x Mod 256) + 256) Mod 256, ((y Mod 256) + 256) Mod 256, checkTheme(theme) * 127)
        Using image As New Drawing.Bitmap(TileSize, TileSize), g As Drawing.Graphics = Drawing.Graphics.FromImage(image), png As New MemoryStream
            g.Clear(fill)
            g.DrawRectangle(Drawing.Pens.DimGray, 0, 0, TileSize - 1, TileSize - 1)
            image.Save(png, Drawing.Imaging.ImageFormat.Png)
            Return "<GetTileResponse xmlns=""" & TerraNamespace & """><GetTileResult>" & Convert.ToBase64String(png.ToArray) & "</GetTileResult></GetTileResponse>"
        End Using
    End Function

    Private Shared Function tileDegrees(ByVal scale As String) As Double
        Dim index As Integer = Array.IndexOf(ms_scales, scale)
        If index < 0 Then Throw New ArgumentException("Unknown scale " & scale & ".")
        Return TileSize * Math.Pow(2, index) / MetresPerDegree
    End Function

    Private Shared Function checkTheme(ByVal theme As String) As Integer
        checkTheme = Array.IndexOf(ms_themes, theme)
        If checkTheme < 0 Then Throw New ArgumentException("Unknown theme " & theme & ".")
    End Function

    Private Shared Function readPoint(ByVal parent As XmlNode, ByVal name As String, ByVal ns As XmlNamespaceManager) As Double()
        Dim node As XmlNode = parent.SelectSingleNode(name, ns)
        If node Is Nothing Then Throw New ArgumentException("No " & name & ".")
        Return New Double() {XmlConvert.ToDouble(text(node, "t:Lon", ns)), XmlConvert.ToDouble(text(node, "t:Lat", ns))}
    End Function

    Private Shared Function text(ByVal parent As XmlNode, ByVal name As String, ByVal ns As XmlNamespaceManager) As String
        Dim node As XmlNode = parent.SelectSingleNode(name, ns)
        If node Is Nothing Then Throw New ArgumentException("No " & name & ".")
        Return node.InnerText.Trim
    End Function

End Class

''' <summary>
''' Starts the stand-in: TerraServiceStandIn.exe [port] (8088 unless given; 0 picks a free port),
''' prints the address for the program's setting and serves until stopped (Ctrl+C).
''' </summary>
Public Module Program

    Public Sub Main(ByVal args As String())
        Dim port As Integer = 8088
        If args.Length > 0 Then port = Integer.Parse(args(0), CultureInfo.InvariantCulture)
        Dim server As New Server(port)
        Console.WriteLine("TerraService stand-in listening at " & server.Url)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module
