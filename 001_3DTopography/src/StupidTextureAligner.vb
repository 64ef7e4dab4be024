Option Strict

Imports GeoTexture
Imports System.IO
Imports INIWriter
Imports System.Windows.Forms

''' <summary>
''' Creates a stupid texture that does not align the image being
''' used to texture the ground grid.
''' </summary>
Public Class StupidTextureAligner
    Implements TextureAligner


    ''' <summary>
    ''' The bitmap image data.
    ''' </summary>
    Private m_data As Bitmap

    ''' <summary>
    ''' This texture aligner always needs to be refreshed,
    ''' unless the bitmap image is null.
    ''' </summary>
    Private m_needsRefresh As Boolean

    ''' <summary>
    ''' Creates a new instance that will draw the image in the appropriate area
    ''' using Direct3D instructions.
    ''' </summary>
    ''' <param name="device">The immediate context to draw from.</param>
    ''' <param name="filename">The name of the bitmap file to start with.</param>
    ''' <remarks>No problem here, but do note that we have to throw an exception
    ''' if the file we're given is invalid.</remarks>
    Public Sub New(ByVal device As Microsoft.DirectX.Direct3D.Device, ByVal filename As String)
        ' Any failure to load the file propagates, so the object is never built without a bitmap.
        setBitmap(filename, device)
    End Sub

    ''' <summary>
    ''' This texture aligner does not have any UI.
    ''' </summary>
    ''' <param name="owner">No matter.</param>
    ''' <returns>CANCEL is the only option permitted by our calibration system.</returns>
    Public Function configure(ByVal owner As System.Windows.Forms.Form) As TextureAligner.ConfigureResults Implements TextureAligner.configure
        ' There is no dialog; owner is ignored and nothing changes.
        Return TextureAligner.ConfigureResults.Cancel
    End Function

    ''' <summary>
    ''' Because there is no UI and no one to control us, we must load our own
    ''' bitmap.
    ''' </summary>
    ''' <param name="filename">Which file to load.  We are not the boss, so we just
    ''' assume that the user passes us the right file, and we will have to throw
    ''' and exception if it is not valid.</param>
    ''' <param name="device">Wherever we are to draw from.</param>
    ''' <returns>Yes, we can redraw.</returns>
    Public Function setBitmap(ByVal filename As String, ByVal device As Microsoft.DirectX.Direct3D.Device) As TextureAligner.ConfigureResults Implements TextureAligner.setBitmap
        ' Loading first and then delegating keeps the refresh flag set in one place; a failed load
        ' leaves m_data unchanged.
        setBitmap(New Bitmap(filename), device)
    End Function

    ''' <summary>
    ''' Render the bitmap to the texture.
    ''' </summary>
    ''' <param name="g">The graphics context to draw from.</param>
    ''' <param name="texture">The texture to draw onto.</param>
    Public Sub render(ByVal g As System.Drawing.Graphics, ByVal texture As GeoTexture.GeoTexture) Implements TextureAligner.render
        With texture
            ' Stretches the picture across the texture's full extent, with no alignment region.
            .drawImage(.left, .top, .width, .height, g, m_data)
        End With
        ' Cleared only after drawImage returns, so a throwing draw leaves the flag set.
        m_needsRefresh = False
    End Sub

    ''' <summary>
    ''' The currently selected bitmap.
    ''' </summary>
    ''' <value>This read-only property returns the current bitmap image.</value>
    ''' <returns>The current bitmap image.</returns>
    Public ReadOnly Property bitmap() As System.Drawing.Bitmap Implements TextureAligner.bitmap
        Get
            Return m_data
        End Get
    End Property

    ''' <summary>
    ''' We do not display anything other than a picture here on the Direct3D context.
    ''' </summary>
    ''' <value>There is nothing else to control.</value>
    Public ReadOnly Property needsRender() As Boolean Implements TextureAligner.needsRender
        Get
            ' True after setBitmap until the next render.
            Return m_needsRefresh
        End Get
    End Property

    ''' <summary>
    ''' Create a new stupid calibration data packet.  There is nothing here.
    ''' </summary>
    ''' <returns>Yes.</returns>
    Public Property calibrationData() As Object Implements TextureAligner.calibrationData
        Get
            ' No calibration exists; SimpleTextureAligner's constructor rejects this Nothing with
            ' ArgumentNullException.
            Return Nothing
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    ''' <summary>
    ''' Changes the current bitmap that we expect to assign to the texture,
    ''' and flag the image as needing a redraw.
    ''' </summary>
    Public Function setBitmap(bitmap As System.Drawing.Bitmap, device As Microsoft.DirectX.Direct3D.Device) As TextureAligner.ConfigureResults Implements TextureAligner.setBitmap
        ' Nothing is accepted here unchecked, and the flag is still set.
        m_data = bitmap
        m_needsRefresh = True
    End Function

End Class
