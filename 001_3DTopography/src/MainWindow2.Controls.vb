' Declares the Windows Forms controls that make up MainWindow2's interface, grouped by the feature
' each serves: panels, buttons, sliders, option boxes, text boxes and picture boxes. Every field
' is declared WithEvents, so any method in the class can attach to a control's events through a
' Handles clause. Those handlers follow the field when a new control is assigned to it. The form
' also implements the listed interfaces of the program.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form
    Implements BasicViewProvider.ParameterProvider, Compass.OrientationProvider, LightingControl, ProgressReporter.Display, CellStream, Templates.TemplateEnabled, Templates.TemplateBuilder

    '  *********************************************************************
    '  *                         Interface Components                       *
    '  *********************************************************************

    ' Panels
    ' Screen 
    Private WithEvents m_renderArea As Panel
    ''' <summary>
    ''' Nothing here sets a parent for either panel; the containment of one inside the other has to
    ''' be set up where the controls are created.
    ''' </summary>
    Private WithEvents m_renderControl As Panel


    ' Canvas
    Private WithEvents m_cmdRedraw As Button
    Private WithEvents m_progress As ProgressBar
    Private WithEvents m_renderTarget As PictureBox

    ' File Manager
    Private WithEvents m_fileHeader As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' Each collapsible section pairs a LinkLabel header with a Panel holding that section's
    ''' controls.
    ''' </summary>
    Private WithEvents m_filePanel As System.Windows.Forms.Panel
    ' Displayer
    Private WithEvents m_DisplayHeader As System.Windows.Forms.LinkLabel
    Private WithEvents m_displayPanel As System.Windows.Forms.Panel

    ' File Manager
    Private WithEvents m_fileSaveCmd As System.Windows.Forms.Button
    Private WithEvents m_fileSaveAsCmd As System.Windows.Forms.Button
    ''' <summary>
    ''' This field is a TextBox, not a Label, so it can take edits and raise text-change events.
    ''' </summary>
    Private WithEvents m_fileSaveNameLbl As System.Windows.Forms.TextBox
    Private WithEvents m_fileLoadCmd As System.Windows.Forms.Button
    ' Displayer
    Private WithEvents m_displayCompassOpt As System.Windows.Forms.CheckBox
    Private WithEvents m_displayCompassPosOpt As System.Windows.Forms.ComboBox
    Private WithEvents m_displayLegendPosOpt As System.Windows.Forms.ComboBox


    ' Sliders
    Private WithEvents m_viewRoll As NumericalScroll
    ''' <summary>
    ''' Each NumericalScroll is paired with a Label of the matching name, which gives it its
    ''' caption.
    ''' </summary>
    Private WithEvents m_viewRollLbl As System.Windows.Forms.Label

    Private WithEvents m_viewPitch As NumericalScroll
    Private WithEvents m_viewPitchLbl As System.Windows.Forms.Label

    ' View Control
    Private WithEvents m_viewLockAspectOpt As CheckBox


    Private WithEvents m_viewHeight As NumericalScroll
    Private WithEvents m_viewHeightLbl As Label


    Private WithEvents m_viewDepth As NumericalScroll
    Private WithEvents m_viewDepthLbl As Label


    Private WithEvents m_viewWidth As NumericalScroll
    Private WithEvents m_viewWidthLbl As Label

    Private WithEvents m_viewYShift As NumericalScroll
    Private WithEvents m_viewYShiftLbl As Label

    Private WithEvents m_viewXShift As NumericalScroll
    Private WithEvents m_viewXShiftLbl As Label


    ' Textures
    Private WithEvents m_textureDownloadCmd As Button
    Private WithEvents m_textureConfigCmd As Button
    Private WithEvents m_textureClearCmd As Button
    Private WithEvents m_textureLoadCmd As Button


    ' Lighting Info
    Private WithEvents m_lightDirLbl As Label
    Private WithEvents m_lightAmbientLbl As Label
    Private WithEvents m_lightAmbient As PictureBox

    Private WithEvents m_lightColorLbl As Label
    Private WithEvents m_lightColor As PictureBox

    Private WithEvents m_lightOption As CheckBox

    ''' <summary>
    ''' One statement declares both radio buttons, and the WithEvents modifier applies to each name.
    ''' </summary>
    Private WithEvents m_lightNW, m_lightNE As RadioButton


    ' Screen Update
    Private WithEvents m_redrawManualOpt As RadioButton
    ''' <summary>
    ''' Only one of these three buttons can be checked at a time, and then only if they share a
    ''' container.
    ''' </summary>
    Private WithEvents m_redrawAutoOpt As RadioButton
    Private WithEvents m_redrawAlwaysOpt As RadioButton


    ' File List
    Private WithEvents m_pointFileNameLbl As TextBox
    Private WithEvents m_pointFileLoadCmd As Button 'The loadfile button


    ' Color Schemes
    Private WithEvents m_colorSchemeOpt As ComboBox
    ''' <summary>
    ''' The file panel and the single-colour panel hold the inputs specific to the scheme chosen in
    ''' the combo box beside them.
    ''' </summary>
    Private WithEvents m_colorSchemeFilePanel As Panel
    Private WithEvents m_colorSchemeDataFileLbl As TextBox
    Private WithEvents m_colorSchemeDataFileLoadCmd As Button
    Private WithEvents m_colorSchemeSingleColorPanel As Panel
    Private WithEvents m_colorSchemeColorPic As PictureBox
End Class
