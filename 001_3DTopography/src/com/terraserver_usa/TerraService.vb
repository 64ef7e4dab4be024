Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.terraserver_usa

    ''' <summary>
    ''' SOAP client for the aerial-photo tile service: the tile grid that covers a rectangle, and
    ''' the image of one tile.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TerraServiceSoap", [Namespace]:="http://terraserver-usa.com/terraserver/")>  _
    Public Class TerraService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            ' The endpoint is a setting, as a web reference with a dynamic URL has it: the
            ' program's .config names the server.
            Me.Url = Global._3DTopography.My.MySettings.Default._3DTopography_com_terraserver_usa_TerraService
        End Sub

        ''' <summary>
        ''' The tiles at the corners of the area from upperLeft to lowerRight, for one theme and
        ''' scale.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://terraserver-usa.com/terraserver/GetAreaFromRect", RequestNamespace:="http://terraserver-usa.com/terraserver/", ResponseNamespace:="http://terraserver-usa.com/terraserver/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAreaFromRect(ByVal upperLeft As LonLatPt, ByVal lowerRight As LonLatPt, ByVal theme As Theme, ByVal scale As Scale) As AreaBoundingBox
            Dim results() As Object = Me.Invoke("GetAreaFromRect", New Object() {upperLeft, lowerRight, theme, scale})
            Return CType(results(0),AreaBoundingBox)
        End Function

        ''' <summary>
        ''' The image of one tile, as the bytes of an image file.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://terraserver-usa.com/terraserver/GetTile", RequestNamespace:="http://terraserver-usa.com/terraserver/", ResponseNamespace:="http://terraserver-usa.com/terraserver/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTile(ByVal id As TileID) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetTile", New Object() {id})
            Return CType(results(0),Byte())
        End Function
    End Class

    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")>  _
    Public Class LonLatPt

        Public Lon As Double

        Public Lat As Double
    End Class

    ''' <summary>
    ''' Tiles are numbered by X eastward and Y northward within a scene, for one theme and scale.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")>  _
    Public Class TileID

        Public Theme As Theme

        Public Scale As Scale

        Public Scene As Integer

        Public X As Integer

        Public Y As Integer
    End Class

    ''' <summary>
    ''' One tile: its id and the longitude and latitude of its corners.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")>  _
    Public Class TileMeta

        Public Id As TileID

        Public NorthWest As LonLatPt

        Public NorthEast As LonLatPt

        Public SouthWest As LonLatPt

        Public SouthEast As LonLatPt
    End Class

    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")>  _
    Public Class AreaCoordinate

        Public TileMeta As TileMeta
    End Class

    ''' <summary>
    ''' The corner tiles of an area.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")>  _
    Public Class AreaBoundingBox

        Public NorthWest As AreaCoordinate

        Public NorthEast As AreaCoordinate

        Public SouthWest As AreaCoordinate

        Public SouthEast As AreaCoordinate
    End Class

    ''' <summary>
    ''' Ground size of one pixel, each step double the last.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")>  _
    Public Enum Scale

        Scale1m

        Scale2m

        Scale4m

        Scale8m

        Scale16m

        Scale32m

        Scale64m

        Scale128m

        Scale256m

        Scale512m

        Scale1km

        Scale2km

        Scale4km

        Scale8km

        Scale16km
    End Enum
End Namespace
