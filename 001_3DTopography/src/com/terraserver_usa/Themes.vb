Imports System.Xml.Serialization

Namespace com.terraserver_usa

    ''' <remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/"), _
     System.FlagsAttribute()> _
    Public Enum Themes

        '''<remarks/>
        Photo = 1

        '''<remarks/>
        Topo = 2

        '''<remarks/>
        Relief = 4

    End Enum
End Namespace
