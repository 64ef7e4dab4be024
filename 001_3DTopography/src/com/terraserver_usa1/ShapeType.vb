Imports System.Xml.Serialization

Namespace com.terraserver_usa1

    ''' <remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/LandmarkServer/")> _
    Public Enum ShapeType

        '''<remarks/>
        Null

        '''<remarks/>
        Point

        '''<remarks/>
        PolyLine

        '''<remarks/>
        Polygon

    End Enum
End Namespace
