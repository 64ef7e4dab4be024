' Declares the main-menu part of the MainWindow2 form. It inherits Form and commits the whole
' partial class to the listed provider and template interfaces. It holds WithEvents references to
' the display, template, tooltip and error controls, so methods of the class can handle their
' events through Handles clauses.
Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form
    Implements BasicViewProvider.ParameterProvider
    Implements Compass.OrientationProvider
    Implements LightingControl
    Implements ProgressReporter.Display
    Implements CellStream
    Implements Templates.TemplateEnabled
    Implements Templates.TemplateBuilder

#Region "Main menu"
#Region "Display"
    ''' <summary>
    ''' These three are RadioButtons, so when they share a parent container, checking one unchecks
    ''' the others. The frame CheckBox is independent and can be combined with any of them.
    ''' </summary>
    Private WithEvents m_displayNormalOpt As System.Windows.Forms.RadioButton
    Private WithEvents m_displayWireframeOpt As System.Windows.Forms.RadioButton
    Private WithEvents m_displayFrameOpt As System.Windows.Forms.CheckBox
    Private WithEvents m_displayPointsOpt As System.Windows.Forms.RadioButton
    Private WithEvents m_displayLegendConfigPanel As System.Windows.Forms.Panel
    Private WithEvents m_displayExportCmd As System.Windows.Forms.Button
    Private WithEvents m_displayLegendOpt As System.Windows.Forms.CheckBox
    Private WithEvents m_displayPrintCmd As System.Windows.Forms.Button
#End Region
#End Region 'Main menu
#Region "Templates"
    Private WithEvents m_fileMakeTemplateCmd As System.Windows.Forms.Button
    Private WithEvents m_fileLoadTemplateCmd As System.Windows.Forms.Button
#End Region
#Region "Color schemes"
#End Region
    Private WithEvents m_tips As System.Windows.Forms.ToolTip
    Private WithEvents m_errProvider As System.Windows.Forms.ErrorProvider
End Class
