' A texture stage that is configured with an owner form and given a bitmap, either from a file
' name or as an object. configure and setBitmap report whether to cancel, redraw, or rebuild and
' redraw.
Imports GeoTexture, System.Windows.Forms, Microsoft.DirectX.Direct3D

Public Interface TextureAligner
    Inherits TextureStage

    Enum ConfigureResults

        Cancel
        Redraw
        RebuildRedraw

    End Enum

    Function configure(ByVal owner As Form) As ConfigureResults
    Property calibrationData() As Object
    ReadOnly Property bitmap() As Bitmap
    Function setBitmap(ByVal filename As String, ByVal device As Microsoft.DirectX.Direct3D.Device) As ConfigureResults
    Function setBitmap(ByVal bitmap As Bitmap, ByVal device As Microsoft.DirectX.Direct3D.Device) As ConfigureResults

End Interface
