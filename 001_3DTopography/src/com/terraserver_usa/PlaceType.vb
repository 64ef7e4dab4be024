Imports System.Xml.Serialization

Namespace com.terraserver_usa

    ''' <remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://terraserver-usa.com/terraserver/")> _
    Public Enum PlaceType

        '''<remarks/>
        UnknownPlaceType

        '''<remarks/>
        AirRailStation

        '''<remarks/>
        BayGulf

        '''<remarks/>
        CapePeninsula

        '''<remarks/>
        CityTown

        '''<remarks/>
        HillMountain

        '''<remarks/>
        Island

        '''<remarks/>
        Lake

        '''<remarks/>
        OtherLandFeature

        '''<remarks/>
        OtherWaterFeature

        '''<remarks/>
        ParkBeach

        '''<remarks/>
        PointOfInterest

        '''<remarks/>
        River

    End Enum
End Namespace
