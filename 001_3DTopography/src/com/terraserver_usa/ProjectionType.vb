Imports System.Xml.Serialization

Namespace com.terraserver_usa

    ''' <remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")> _
    Public Enum ProjectionType

        '''<remarks/>
        Geographic

        '''<remarks/>
        UtmNad27

        '''<remarks/>
        UtmNad83

    End Enum
End Namespace
