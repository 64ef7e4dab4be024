' Client proxy for a SOAP landmark web service. Each remote operation has a blocking method that
' calls Invoke and casts the first result, plus a Begin/End pair that runs the same call through
' BeginInvoke and EndInvoke. The remaining classes are the XML-serialized data types exchanged
' with it. Rectangles are given by two longitude/latitude corners, and landmark points inherit the
' shared name and type fields of LandmarkBase.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.terraserver_usa1

    ''' <summary>
    ''' Inherits SoapHttpClientProtocol, which handles the HTTP transport and XML serialization. The
    ''' binding attribute names the SOAP binding these methods belong to, and XmlInclude lets
    ''' LandmarkBase subclasses be deserialized.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(LandmarkBase)),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LandmarkServiceSoap", [Namespace]:="http://terraserver-usa.com/LandmarkServer/")>  _
    Public Class LandmarkService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol


        Public Sub New()
            MyBase.New()
            ' This is the default endpoint; callers can change Url before making calls.
            Me.Url = "http://terraserver-usa.com/landmarkservice.asmx"
        End Sub


        ''' <summary>
        ''' Takes no arguments, so an empty object array is sent; the first element of the reply
        ''' holds the array of landmark types.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://terraserver-usa.com/LandmarkServer/GetLandmarkTypes", RequestNamespace:="http://terraserver-usa.com/LandmarkServer/", ResponseNamespace:="http://terraserver-usa.com/LandmarkServer/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLandmarkTypes() As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> LandmarkType()
            Dim results() As Object = Me.Invoke("GetLandmarkTypes", New Object(-1) {})
            Return CType(results(0),LandmarkType())
        End Function


        ''' <summary>
        ''' Starts the same call without blocking and passes the callback and asyncState through;
        ''' the result is collected with EndGetLandmarkTypes.
        ''' </summary>
        Public Function BeginGetLandmarkTypes(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetLandmarkTypes", New Object(-1) {}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes a call started by BeginGetLandmarkTypes and casts its first result the same
        ''' way as the blocking version.
        ''' </summary>
        Public Function EndGetLandmarkTypes(ByVal asyncResult As System.IAsyncResult) As LandmarkType()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),LandmarkType())
        End Function

        ''' <summary>
        ''' The argument order in the array must match the wrapped request's parameters, rect then
        ''' types. It returns only how many point landmarks fall inside rect.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://terraserver-usa.com/LandmarkServer/CountOfLandmarkPointsByRect", RequestNamespace:="http://terraserver-usa.com/LandmarkServer/", ResponseNamespace:="http://terraserver-usa.com/LandmarkServer/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CountOfLandmarkPointsByRect(ByVal rect As BoundingRect, ByVal types() As String) As Integer
            Dim results() As Object = Me.Invoke("CountOfLandmarkPointsByRect", New Object() {rect, types})
            Return CType(results(0),Integer)
        End Function


        ''' <summary>
        ''' Asynchronous form of the point count, paired with EndCountOfLandmarkPointsByRect.
        ''' </summary>
        Public Function BeginCountOfLandmarkPointsByRect(ByVal rect As BoundingRect, ByVal types() As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CountOfLandmarkPointsByRect", New Object() {rect, types}, callback, asyncState)
        End Function

        Public Function EndCountOfLandmarkPointsByRect(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        ''' <summary>
        ''' Same request shape as the count call, but returns the landmark points themselves, each
        ''' with a name, a type and a LonLatPt location.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://terraserver-usa.com/LandmarkServer/GetLandmarkPointsByRect", RequestNamespace:="http://terraserver-usa.com/LandmarkServer/", ResponseNamespace:="http://terraserver-usa.com/LandmarkServer/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLandmarkPointsByRect(ByVal rect As BoundingRect, ByVal types() As String) As LandmarkPoint()
            Dim results() As Object = Me.Invoke("GetLandmarkPointsByRect", New Object() {rect, types})
            Return CType(results(0),LandmarkPoint())
        End Function


        Public Function BeginGetLandmarkPointsByRect(ByVal rect As BoundingRect, ByVal types() As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetLandmarkPointsByRect", New Object() {rect, types}, callback, asyncState)
        End Function

        Public Function EndGetLandmarkPointsByRect(ByVal asyncResult As System.IAsyncResult) As LandmarkPoint()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),LandmarkPoint())
        End Function

        ''' <summary>
        ''' Counts shape landmarks in rect, taking the same arguments as the point count.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://terraserver-usa.com/LandmarkServer/CountOfLandmarkShapesByRect", RequestNamespace:="http://terraserver-usa.com/LandmarkServer/", ResponseNamespace:="http://terraserver-usa.com/LandmarkServer/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CountOfLandmarkShapesByRect(ByVal rect As BoundingRect, ByVal types() As String) As Integer
            Dim results() As Object = Me.Invoke("CountOfLandmarkShapesByRect", New Object() {rect, types})
            Return CType(results(0),Integer)
        End Function


        ''' <summary>
        ''' Begin/End pair for the shape count, following the same pattern as the other asynchronous
        ''' methods.
        ''' </summary>
        Public Function BeginCountOfLandmarkShapesByRect(ByVal rect As BoundingRect, ByVal types() As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CountOfLandmarkShapesByRect", New Object() {rect, types}, callback, asyncState)
        End Function

        Public Function EndCountOfLandmarkShapesByRect(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
    End Class


    ''' <summary>
    ''' One entry from GetLandmarkTypes: a type name with its shape kind. Public fields are what
    ''' XmlSerializer reads and writes.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/LandmarkServer/")>  _
    Public Class LandmarkType

        Public ShapeType As ShapeType

        Public [Type] As String
    End Class


    ''' <summary>
    ''' Common fields for landmark results; the XmlInclude lets a serialized LandmarkPoint be read
    ''' back as its subclass.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/LandmarkServer/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(LandmarkPoint))>  _
    Public Class LandmarkBase

        Public [Type] As String

        Public Name As String

        Public FipsCode As String

        Public TypeDescription As String

        Public ShapeType As ShapeType
    End Class


    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/LandmarkServer/")>  _
    Public Class LandmarkPoint
        Inherits LandmarkBase

        Public Point As LonLatPt
    End Class

    ''' <summary>
    ''' Longitude and latitude as doubles, used both for landmark positions and for rectangle
    ''' corners.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/LandmarkServer/")>  _
    Public Class LonLatPt

        Public Lon As Double

        Public Lat As Double
    End Class

    ''' <summary>
    ''' Query area given by its upper-left and lower-right corners.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/LandmarkServer/")>  _
    Public Class BoundingRect

        Public UpperLeft As LonLatPt

        Public LowerRight As LonLatPt
    End Class

End Namespace
