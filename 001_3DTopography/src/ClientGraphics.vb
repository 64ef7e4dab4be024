' Pairs display text with values of the Theme and Scale enumerations from the web service proxy
' namespace, so a list control can show readable names while code reads back the enum member. Each
' class fills a shared list once in its shared constructor, in a fixed order, and exposes it as a
' typed array through types. ToString returns the text, which is what list controls display, and
' value returns the enum member.
Option Explicit On
Imports _3DTopography.com.terraserver_usa

Public Class ThemeType

    Private Shared ms_themes As New ArrayList

    Private m_text As String
    Private m_value As Theme

    Shared Sub New()

        With ms_themes
            .Add(New ThemeType("Black and White Aerial Photograph", Theme.Photo))
            .Add(New ThemeType("Topographic Map", Theme.Topo))
            .Add(New ThemeType("Shaded Relief", Theme.Relief))
        End With

    End Sub

    ''' <summary>
    ''' ArrayList.ToArray with a Type builds a new typed array on each call, so callers can't change
    ''' the shared list through it; the order matches the Add calls.
    ''' </summary>
    Public Shared ReadOnly Property types() As ThemeType()
        Get
            Return ms_themes.ToArray(GetType(ThemeType))
        End Get
    End Property

    Public Sub New(ByVal text As String, ByVal value As Theme)
        m_text = text
        m_value = value
    End Sub

    Public Overrides Function ToString() As String
        Return m_text
    End Function

    Public ReadOnly Property value() As Theme
        Get
            Return m_value
        End Get
    End Property

End Class

Public Class ScaleType

    Private Shared ms_scales As New ArrayList

    Private m_text As String
    Private m_value As Scale

    Shared Sub New()

        ' Entries run from finest to coarsest, so the array index grows with the ground size each
        ' label names.
        With ms_scales
            .Add(New ScaleType("1 Meter", Scale.Scale1m))
            .Add(New ScaleType("2 Meter", Scale.Scale2m))
            .Add(New ScaleType("4 Meter", Scale.Scale4m))
            .Add(New ScaleType("8 Meter", Scale.Scale8m))
            .Add(New ScaleType("16 Meter", Scale.Scale16m))
            .Add(New ScaleType("32 Meter", Scale.Scale32m))
            .Add(New ScaleType("64 Meter", Scale.Scale64m))
            .Add(New ScaleType("128 Meter", Scale.Scale128m))
            .Add(New ScaleType("256 Meter", Scale.Scale256m))
            .Add(New ScaleType("512 Meter", Scale.Scale512m))
            .Add(New ScaleType("1 Kilometer", Scale.Scale1km))
            .Add(New ScaleType("2 Kilometer", Scale.Scale2km))
            .Add(New ScaleType("4 Kilometer", Scale.Scale4km))
            .Add(New ScaleType("8 Kilometer", Scale.Scale8km))
            .Add(New ScaleType("16 Kilometer", Scale.Scale16km))
        End With

    End Sub

    Public Shared ReadOnly Property types() As ScaleType()
        Get
            Return ms_scales.ToArray(GetType(ScaleType))
        End Get
    End Property

    Public Sub New(ByVal text As String, ByVal value As Scale)
        m_text = text
        m_value = value
    End Sub

    Public Overrides Function ToString() As String
        Return m_text
    End Function

    Public ReadOnly Property value() As Scale
        Get
            Return m_value
        End Get
    End Property

End Class
