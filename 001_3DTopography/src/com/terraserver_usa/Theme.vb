Imports System.Xml.Serialization

Namespace com.terraserver_usa

    ''' <remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")> _
    Public Enum Theme

        '''<remarks/>
        Photo

        '''<remarks/>
        Topo

        '''<remarks/>
        Relief

    End Enum
End Namespace
