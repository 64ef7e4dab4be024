Option Strict

Imports GeoTexture
Imports System.IO
Imports INIWriter
Imports System.Windows.Forms
Imports TwoDGeom
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' This is an implementation of a texture aligner, using the Windows Form system.  Further
''' edits should just change the .NET verions, so everything is compatible, and should
''' not need any new serialization classes.
''' </summary>
Partial Public Class SimpleTextureAligner
    Implements TextureAligner

    ''' <summary>
    ''' The bitmap that we are currently aligning.
    ''' </summary>
    ''' <remarks>This changes every time.</remarks>
    Private m_data As Bitmap

    ''' <summary>
    ''' The name of the bitmap that we currently have selected.
    ''' </summary>
    ''' <remarks>This is not really that critical for anything.</remarks>
    Private m_filename As String

    ''' <summary>
    ''' Just keeps track of where the last refresh was.
    ''' </summary>
    Private m_needsRefresh As Boolean

    ''' <summary>
    ''' Holds all of the critical data for calibration here.  At the moment,
    ''' this means the rectangle region
    ''' </summary>
    Private m_region As TwoDGeom.Rectangle

    ''' <summary>
    ''' Creates a new texture aligner for this particular bitmap.  
    ''' </summary>
    ''' <param name="data">The bitmap to align.</param>
    ''' <param name="device">The device that gets the data.</param>
    ''' <param name="savedData">A dump of the calibration data we are
    ''' expected to use to align the bitmap.  We also expect this dump to help
    ''' us figure out how to align the bitmap in the form.</param>
    ''' <exception cref="ArgumentNullException">If either the texture
    ''' or calibration data is null.</exception>
    ''' <exception cref="ArgumentException">This calibration data packet does not belong to this
    ''' type of information.</exception>
    ''' <remarks>Note that the caller must dispose of this object.
    ''' It's up to us to do any other cleaning up.</remarks>
    Public Sub New(ByVal data As Bitmap, ByVal device As Microsoft.DirectX.Direct3D.Device, ByVal savedData As Object)
        InitializeComponent()

        'Check the input for null references, and the calibration data to
        'ensure that it is the correct type.
        If (data Is Nothing) Or (savedData Is Nothing) Then Throw New ArgumentNullException()
        ' CalData is a private structure, so only a packet taken from the calibrationData getter
        ' of a SimpleTextureAligner passes this check.
        If Not (TypeOf savedData Is CalData) Then Throw New ArgumentException

        'Save the new bitmap and restore the calibration data.
        setBitmap(data, device)
        ' The bitmap path leaves m_filename empty, so a later accepted configure writes nothing to
        ' 3DD.INI; the region comes only from the packet.
        DirectCast(savedData, CalData).restore(Me)
    End Sub


    ''' <summary>
    ''' This constructor attempts to re-create the desired texture alignment.
    ''' If it is unable to do that, then it will prompt the user to
    ''' create a new texture alignment.
    ''' </summary>
    ''' <param name="device">The Direct3D device we are drawing to and from.</param>
    ''' <param name="filename">The name of the bitmap file to use.</param>
    ''' <param name="owner">The form that will own the WinForms instance if
    ''' that is made.</param>
    ''' <exception cref="ArgumentNullException">If device is null.</exception>
    Public Sub New(ByVal device As Microsoft.DirectX.Direct3D.Device, filename As String, _
                        ByVal owner As Form)

        'Check the input.
        If (device Is Nothing) Then Throw New ArgumentNullException()
        InitializeComponent()

        'Now look at setting the geosciences bitmap.  First, we load the file
        'for this bitmap.  Then we see if we can load the 3DD.INI file that
        'contains our geosciences information.
        setBitmap(filename, device)
        ' This default region supplies the fallback values read below and what loadSettings shows
        ' if the dialog has to open.
        m_region = New TwoDGeom.Rectangle(0, 0, 1, 1)
        Dim configFile As String = _
            Path.Combine(VB6.GetPath, "3DD.INI")

        'Does the INI file exist, and is the existance of this particular
        'bitmap indicated?
        If Not (INI.readINIString( _
                configFile, filename, "exists", "false").Trim.ToLower = "true") Then
            ' A missing file, section or "exists" key yields "false", so the user is prompted; the
            ' check ignores case and surrounding spaces.
            configure(owner)
            Return
        End If


        'Now we can read in the data.
        Dim sLeft As String
        Dim [sTop] As String
        Dim sBottom As String
        Dim sRight As String
        Dim left As Single = m_region.left
        Dim top As Single = m_region.top
        Dim right As Single = m_region.right
        Dim bottom As Single = m_region.bottom

        sLeft = INI.readINIString(configFile, filename, "left", "")
        [sTop] = INI.readINIString(configFile, filename, "top", "")
        sBottom = INI.readINIString(configFile, filename, "bottom", "")
        sRight = INI.readINIString(configFile, filename, "right", "")

        'Save the data and check the error returns.  If we have errors, then
        'we attempt to reconfigure the box.
        Try
            ' A missing key reads as "", which CSng rejects; the Try then stops at the first bad
            ' value, and the user is prompted.
            left = CSng(sLeft)
            top = CSng([sTop])
            right = CSng(sRight)
            bottom = CSng(sBottom)
        Catch
            configure(owner)
            Return
        End Try

        ' The same rule checkInput enforces: right above left, and top above bottom, so y grows
        ' upward. Anything else reopens the dialog.
        If (left < right) And (bottom < top) Then
            m_region = TwoDGeom.Rectangle.fromLTRB(left, top, right, bottom)
        Else
            configure(owner)
        End If

    End Sub

    ''' <summary>
    ''' Launch the alignment process for the bitmap.
    ''' </summary>
    ''' <param name="owner">The form that will be the parent for this
    ''' modal dialog.</param>
    ''' <returns>If we are cancelled, then we do not change 
    ''' the image to align.  If we are accepted, then we tell the 
    ''' image to reload.  If we it wants to reload, then we 
    ''' re-draw </returns>
    Public Function configure(ByVal owner As System.Windows.Forms.Form) As TextureAligner.ConfigureResults Implements TextureAligner.configure
        ' The OK button is enabled only when checkInput found no errors, and okClicked has already
        ' stored m_region by the time ShowDialog returns OK.
        Dim results As DialogResult = MyBase.ShowDialog(owner)
        If (results = Windows.Forms.DialogResult.OK) Then
            'First save the box to an INI file, if we can.  If we can't save
            'the box, then we don't bother complaining.
            Dim configFile As String = _
                Path.Combine(VB6.GetPath, "3DD.INI")
            ' A bitmap set directly has no file name to key the INI section, so only the in-memory
            ' region changes.
            If m_filename <> "" Then
                INI.saveKey(configFile, m_filename, "exists", "true")
                ' Values are written in the current culture's number format, the same format the
                ' constructor's CSng reads back.
                INI.saveKey(configFile, m_filename, "left", m_region.left.ToString)
                INI.saveKey(configFile, m_filename, "top", m_region.top.ToString)
                INI.saveKey(configFile, m_filename, "right", m_region.right.ToString)
                INI.saveKey(configFile, m_filename, "bottom", m_region.bottom.ToString)
            End If

            'Then return that we have a different picture that need a
            'redraw.
            m_needsRefresh = True
            ' m_needsRefresh stays True until render runs, so needsRender reports the new region.
            configure = TextureAligner.ConfigureResults.Redraw
        Else
            ' Cancel leaves both m_region and the refresh flag as they were.
            configure = TextureAligner.ConfigureResults.Cancel
        End If
    End Function

    ''' <summary>
    ''' We do want the ability to change the picture we use to align.
    ''' </summary>
    Public Function setBitmap(ByVal filename As String, ByVal device As Microsoft.DirectX.Direct3D.Device) As TextureAligner.ConfigureResults Implements TextureAligner.setBitmap
        ' The Bitmap constructor throws when the file cannot be loaded, before m_filename or the
        ' flag change.
        m_data = New Bitmap(filename)
        m_filename = filename
        m_needsRefresh = True
    End Function

    ''' <summary>
    ''' We do want the ability to change the picture we use on the fly.
    ''' </summary>
    Public Function setBitmap(ByVal bitmap As System.Drawing.Bitmap, ByVal device As Microsoft.DirectX.Direct3D.Device) As TextureAligner.ConfigureResults Implements TextureAligner.setBitmap
        ' Clearing the name stops configure from saving under the previous file's section and
        ' stops render from reloading that file.
        m_filename = ""
        m_data = bitmap
        m_needsRefresh = True
    End Function

    ''' <summary>
    ''' We implement this as a packed value, meaning that the user
    ''' should not fiddle with the value of these objects in any way.  The user
    ''' should save this for future use.  Through serialization.  Not that
    ''' you know where that statement came from or why I put it here.
    ''' </summary>
    ''' <exclude />
    <Serializable()> Private Structure CalData

        ''' <summary>
        ''' Where our rectangle is.
        ''' </summary>
        Public m_region As TwoDGeom.Rectangle

        ''' <summary>
        ''' Create a new immutable data packet.
        ''' </summary>
        Public Sub New(ByVal source As SimpleTextureAligner)
            ' The packet holds only the region; the bitmap and file name are not part of it.
            m_region = source.m_region
        End Sub

        ''' <summary>
        ''' Restores the data to this object.
        ''' </summary>
        Public Sub restore(ByVal dest As SimpleTextureAligner)
            ' Only the region is set; needsRender is left as it was.
            dest.m_region = m_region
        End Sub
    End Structure
    ''' <summary>
    ''' Creates a new calibration that we can use at a later date.
    ''' </summary>
    Public Property calibrationData() As Object Implements TextureAligner.calibrationData
        Get
            'Create our data and give out our data.
            Return New CalData(Me)
        End Get
        Set(ByVal Value As Object)
            'We reject null tests.
            If (Value Is Nothing) Then Throw New InvalidOperationException()
            ' Only packets from this class's getter are accepted, because CalData is private.
            If Not (TypeOf Value Is CalData) Then Throw New InvalidOperationException()
            DirectCast(Value, CalData).restore(Me)
        End Set
    End Property

    ''' <summary>
    ''' This texture aligner needs a re-draw until it is told otherwise.
    ''' </summary>
    Public ReadOnly Property needsRender() As Boolean Implements TextureAligner.needsRender
        Get
            ' True after setBitmap or an accepted configure, false once render has drawn.
            Return m_needsRefresh
        End Get
    End Property

    ''' <summary>
    ''' Causes the 3D bitmap to render.  Note that we shift the pattern so that the
    ''' image region is tiled correctly.
    ''' </summary>
    Public Sub render(ByVal g As System.Drawing.Graphics, ByVal texture As GeoTexture.GeoTexture) Implements TextureAligner.render
        'Load the bitmap if we can.
        If (m_data Is Nothing) And (m_filename <> "") Then
            ' A reload is only possible when a file name is known; a bitmap set directly has no
            ' file behind it.
            m_data = New Bitmap(m_filename)
        End If

        'Tell the image to draw here.
        texture.drawImage(m_region.left, m_region.top, m_region.width, m_region.height, g, m_data)
        ' Cleared only after drawImage returns, so a throwing draw leaves the flag set.
        m_needsRefresh = False
    End Sub

    ''' <summary>
    ''' We allow visitors to see what bitmap we currently have.
    ''' </summary>
    Public ReadOnly Property bitmap() As System.Drawing.Bitmap Implements TextureAligner.bitmap
        Get
            Return m_data
        End Get
    End Property

    ''' <summary>
    ''' Tells the system what values we have for the item.
    ''' </summary>
    Private Sub loadSettings(sender As Object, args As EventArgs) Handles MyBase.Load
        ' Each assignment raises TextChanged, so checkInput runs; after the last box is filled,
        ' the errors and the OK button reflect the loaded region.
        m_txtTopY.Text = m_region.top.ToString()
        m_txtBottomY.Text = m_region.bottom.ToString()
        m_txtLeftX.Text = m_region.left.ToString()
        m_txtRightX.Text = m_region.right.ToString()
    End Sub

    ''' <summary>
    ''' Checks the input from the form and makes sure that it makes sense.  If it doesn't
    ''' make any sense, then we generate an error.
    ''' </summary>
    Private Sub checkInput()
        'Check the input of the form, and make sure that it all makes sense.
        Dim inputOK As Boolean = True                   'Start with valid input
        'since we test for invalid input.
        Dim xOK As Boolean = True                       'Start with valid X coords
        'because we test for an invalid
        'value.
        Dim biggerXRequired As Boolean = False          'The next check we make is
        'to see if we need to force a
        'valid state to be enabled.

        'First check is to see if we have a number.
        If Not (Utilities.IsSingle(m_txtTopY.Text)) Then
            ' The top box's error is cleared only by the ordering check below, once both Y values
            ' parse.
            m_Errors.SetError(m_txtTopY, "Please enter a numeric value.")
            inputOK = False
        End If
        If Not (Utilities.IsSingle(m_txtBottomY.Text)) Then
            m_Errors.SetError(m_txtBottomY, "Please enter a numeric value.")
            inputOK = False
        Else
            m_Errors.SetError(m_txtBottomY, "")
        End If
        If Not (Utilities.IsSingle(m_txtLeftX.Text)) Then
            m_Errors.SetError(m_txtLeftX, "Please enter a numeric value.")
            xOK = False
        Else
            m_Errors.SetError(m_txtLeftX, "")
        End If
        If Not (Utilities.IsSingle(m_txtRightX.Text)) Then
            m_Errors.SetError(m_txtRightX, "Please enter a numeric value.")
            xOK = False
        End If

        'Second check is to make sure that we are not already invalid.
        If Not (xOK) Or Not (inputOK) Then biggerXRequired = True

        'Third check, actual precedence of the region.
        If (inputOK) Then
            ' Runs only when both Y boxes passed IsSingle. Equal values are rejected: top 10 with
            ' bottom 10 disables OK.
            If (CSng(m_txtTopY.Text) <= CSng(m_txtBottomY.Text)) Then
                m_Errors.SetError(m_txtTopY, "The value for the top y coordinate must be greater than " & _
                    "the value for the bottom y coordinate.")
                biggerXRequired = True
            Else
                m_Errors.SetError(m_txtTopY, "")
            End If
        End If
        If (xOK) Then
            ' Equal values are rejected here too; the right box's error is cleared only in the
            ' Else below.
            If (CSng(m_txtRightX.Text) <= CSng(m_txtLeftX.Text)) Then
                m_Errors.SetError(m_txtRightX, "The value for the right x coordinate must be greater than " & _
                    "the value for the left x coordinate.")
                biggerXRequired = True
            Else
                m_Errors.SetError(m_txtRightX, "")
            End If
        End If

        'Error fifth check, now force the contraint or not.
        m_okCmd.Enabled = Not biggerXRequired
    End Sub

    ''' <summary>
    ''' When the text changes, we check it.
    ''' </summary>
    Private Sub inputChanged(ByVal sender As System.Object, ByVal args As EventArgs) _
        Handles m_txtTopY.TextChanged, _
                m_txtBottomY.TextChanged, _
                m_txtLeftX.TextChanged, _
                m_txtRightX.TextChanged

        'Note this code is never hit, if the user clicks on the OK
        'button.
        checkInput()
    End Sub
    ''' <summary>
    ''' Set the region.
    ''' </summary>
    ''' <param name="sender">The OK button.</param>
    ''' <param name="args">Its args.</param>
    Private Sub okClicked(ByVal sender As System.Object, ByVal args As EventArgs) _
        Handles m_okCmd.Click

        'Note the fact that none of the error code can be hit unless
        'we meet the conditions for a real rectangle.
        m_region = TwoDGeom.Rectangle.fromLTRB(CSng(m_txtLeftX.Text), _
                                      CSng(m_txtTopY.Text), _
                                      CSng(m_txtRightX.Text), _
                                      CSng(m_txtBottomY.Text))
    End Sub
End Class
