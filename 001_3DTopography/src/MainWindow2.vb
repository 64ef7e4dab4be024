' Sets up the program's main Form and declares its state fields. The form implements several
' provider interfaces (view parameters, compass orientation, lighting, progress display, cell
' stream and templates), so other objects can call back into it. The constructor runs in a fixed
' order: designer controls, then setupClasses, then a global progress reporter bound to this form,
' then the color list built over designer controls, and finally initializeDocument. The fields
' hold the renderer, points, colorer, texturer, legend and frame, plus Boolean flags for
' rebuilding, redrawing and saving.
#Region " Imports "

Imports Templates
Imports System.Environment

#End Region

Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form
    Implements BasicViewProvider.ParameterProvider, Compass.OrientationProvider, LightingControl, ProgressReporter.Display, CellStream, TemplateEnabled, TemplateBuilder

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        setupClasses()
        'Add any initialization after the InitializeComponent() call

        GlobalProgress.progress = New ProgressReporter(Me)
        ' This must follow InitializeComponent because it is handed the designer-created panel and
        ' add-color button, which are Nothing before that call.
        m_colorList = New ColorList(m_colorSchemeColorListPanel, m_colorSchemeAddColorCmd)

        ' This runs last, after the progress reporter and color list are assigned, so both are
        ' already set when it runs.
        initializeDocument()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit Dispose (disposing True); during
        ' finalization only the base cleanup runs.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Designer Variables "

    ''' <summary>
    ''' WithEvents lets methods bind to ColorList events with Handles clauses; the instance is
    ''' created in the constructor rather than by the designer.
    ''' </summary>
    Private WithEvents m_colorList As ColorList
    Private WithEvents m_boundaryList As BoundaryFileList
    Private WithEvents m_settingsPanel As System.Windows.Forms.Panel
    Private WithEvents m_settingsSplitter As System.Windows.Forms.Splitter
    Private WithEvents m_coloringPanel As System.Windows.Forms.Panel
    Private WithEvents m_boundaryFilesPanel As System.Windows.Forms.Panel
    Private WithEvents m_pointsFileHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_pointsFilePanel As System.Windows.Forms.Panel
    Private WithEvents m_colorSchemeAddColorCmd As System.Windows.Forms.Button
    Private WithEvents m_redrawPanelHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_redrawPanel As System.Windows.Forms.Panel
    Private WithEvents m_coloringHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_viewHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_lightE As System.Windows.Forms.RadioButton
    Private WithEvents m_lightingHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_lightN As System.Windows.Forms.RadioButton
    Private WithEvents m_boundaryFilesHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_viewPanel As System.Windows.Forms.Panel
    Private WithEvents m_colorSchemeColorListPanel As System.Windows.Forms.Panel
    Private WithEvents m_lightingPanel As System.Windows.Forms.Panel
    Private WithEvents m_texturePanel As System.Windows.Forms.Panel
    Private WithEvents m_lightW As System.Windows.Forms.RadioButton
    Private WithEvents m_textureHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_lightIn As System.Windows.Forms.RadioButton
    Private WithEvents m_textureFileLbl As System.Windows.Forms.TextBox

#End Region

    Private Const TEMPLATE_FILE_EXT As String = "sw3dt"

    Private Const DOC_FILE_EXT As String = "sw3dd"
    Private Const DOC_XML_EXT As String = "xml"
    ''' <summary>
    ''' This uses the description|pattern form of file dialog filters, so it matches only .bmp
    ''' files.
    ''' </summary>
    Private Const TEXTURE_FILTER As String = "Bitmaps|*.bmp" 'Only image supported in 3DDisplay

    'Data members
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private m_renderer As Renderer 'Used to display the image
    Private m_points As PointBuffer 'Actual points shown on the screen
    Private m_compass As Compass 'Compass used to identify directions
    Private m_colorer As Colorer 'Colors each point
    Private m_texturer As TextureAligner 'Reads texture from a file.
    Private m_needsRebuild As Boolean
    Private m_rebuildLegend As Boolean 'Does the legend need to be redone
    Private m_cancelAutoRedraw As Boolean
    Private m_frame As BoxFrame
    Private m_legend As Legend
    ''' <summary>
    ''' The list starts empty when the form is created, and m_curCell starts at 0 as an Integer
    ''' default.
    ''' </summary>
    Private m_cells As New System.Collections.ArrayList
    Private m_curCell As Integer
    Private m_visibleGridCells As System.Collections.ArrayList

    Private Const section_displayAndPrint As String = "Display and Print"
    Private Const section_gridFile As String = "Grid File"
    Private Const section_view As String = "View"
    Private Const section_lighting As String = "Lighting"
    Private Const section_coloring As String = "Coloring Scheme"
    Private Const section_boundary As String = "Boundary Files"
    Private Const section_image As String = "Image Overlay"
    Private Const section_redraw As String = "Redraw"

    'Classes
    Private m_classes As New System.Collections.ArrayList
    ''' <summary>
    ''' The array is declared without a size, so it stays Nothing until an array is assigned.
    ''' </summary>
    Private m_enabledClasses() As Boolean

    Private m_needsSave As Boolean
    Private m_filename As String
    Private m_formatter As System.Runtime.Serialization.IFormatter


End Class
