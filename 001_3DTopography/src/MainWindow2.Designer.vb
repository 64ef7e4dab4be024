Imports System.IO
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Math

Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form
    Implements LightingControl, BasicViewProvider.ParameterProvider, CellStream
    Implements Templates.TemplateBuilder, Templates.TemplateEnabled
    Implements Compass.OrientationProvider, ProgressReporter.Display

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainWindow2))
        Me.m_settingsPanel = New System.Windows.Forms.Panel
        Me.m_fileHeader = New System.Windows.Forms.LinkLabel
        Me.m_filePanel = New System.Windows.Forms.Panel
        Me.m_fileLoadTemplateCmd = New System.Windows.Forms.Button
        Me.m_fileMakeTemplateCmd = New System.Windows.Forms.Button
        Me.m_fileLoadCmd = New System.Windows.Forms.Button
        Me.m_fileSaveNameLbl = New System.Windows.Forms.TextBox
        Me.m_fileSaveAsCmd = New System.Windows.Forms.Button
        Me.m_fileSaveCmd = New System.Windows.Forms.Button
        Me.m_DisplayHeader = New System.Windows.Forms.LinkLabel
        Me.m_displayPanel = New System.Windows.Forms.Panel
        Me.m_displayPrintCmd = New System.Windows.Forms.Button
        Me.m_displayExportCmd = New System.Windows.Forms.Button
        Me.m_displayNormalOpt = New System.Windows.Forms.RadioButton
        Me.m_displayWireframeOpt = New System.Windows.Forms.RadioButton
        Me.m_displayPointsOpt = New System.Windows.Forms.RadioButton
        Me.m_displayFrameOpt = New System.Windows.Forms.CheckBox
        Me.m_displayLegendConfigPanel = New System.Windows.Forms.Panel
        Me.m_displayLegendPosOpt = New System.Windows.Forms.ComboBox
        Me.m_displayLegendOpt = New System.Windows.Forms.CheckBox
        Me.m_displayCompassPosOpt = New System.Windows.Forms.ComboBox
        Me.m_displayCompassOpt = New System.Windows.Forms.CheckBox
        Me.m_pointsFileHeader = New System.Windows.Forms.LinkLabel
        Me.m_pointsFilePanel = New System.Windows.Forms.Panel
        Me.m_pointFileNameLbl = New System.Windows.Forms.TextBox
        Me.m_pointFileLoadCmd = New System.Windows.Forms.Button
        Me.m_viewHeader = New System.Windows.Forms.LinkLabel
        Me.m_viewPanel = New System.Windows.Forms.Panel
        Me.m_viewRoll = New NumericalScroll
        Me.m_viewRollLbl = New System.Windows.Forms.Label
        Me.m_viewPitch = New NumericalScroll
        Me.m_viewPitchLbl = New System.Windows.Forms.Label
        Me.m_viewLockAspectOpt = New System.Windows.Forms.CheckBox
        Me.m_viewHeight = New NumericalScroll
        Me.m_viewHeightLbl = New System.Windows.Forms.Label
        Me.m_viewDepth = New NumericalScroll
        Me.m_viewDepthLbl = New System.Windows.Forms.Label
        Me.m_viewWidth = New NumericalScroll
        Me.m_viewWidthLbl = New System.Windows.Forms.Label
        Me.m_viewYShift = New NumericalScroll
        Me.m_viewYShiftLbl = New System.Windows.Forms.Label
        Me.m_viewXShift = New NumericalScroll
        Me.m_viewXShiftLbl = New System.Windows.Forms.Label
        Me.m_lightingHeader = New System.Windows.Forms.LinkLabel
        Me.m_lightingPanel = New System.Windows.Forms.Panel
        Me.m_lightDirLbl = New System.Windows.Forms.Label
        Me.m_lightNE = New System.Windows.Forms.RadioButton
        Me.m_lightNW = New System.Windows.Forms.RadioButton
        Me.m_lightW = New System.Windows.Forms.RadioButton
        Me.m_lightE = New System.Windows.Forms.RadioButton
        Me.m_lightN = New System.Windows.Forms.RadioButton
        Me.m_lightIn = New System.Windows.Forms.RadioButton
        Me.m_lightAmbientLbl = New System.Windows.Forms.Label
        Me.m_lightAmbient = New System.Windows.Forms.PictureBox
        Me.m_lightColorLbl = New System.Windows.Forms.Label
        Me.m_lightColor = New System.Windows.Forms.PictureBox
        Me.m_lightOption = New System.Windows.Forms.CheckBox
        Me.m_coloringHeader = New System.Windows.Forms.LinkLabel
        Me.m_coloringPanel = New System.Windows.Forms.Panel
        Me.m_colorSchemeOpt = New System.Windows.Forms.ComboBox
        Me.m_colorSchemeFilePanel = New System.Windows.Forms.Panel
        Me.m_colorSchemeDataFileLbl = New System.Windows.Forms.TextBox
        Me.m_colorSchemeDataFileLoadCmd = New System.Windows.Forms.Button
        Me.m_colorSchemeSingleColorPanel = New System.Windows.Forms.Panel
        Me.m_colorSchemeColorPic = New System.Windows.Forms.PictureBox
        Me.m_colorSchemeColorListPanel = New System.Windows.Forms.Panel
        Me.m_colorSchemeAddColorCmd = New System.Windows.Forms.Button
        Me.m_boundaryFilesHeader = New System.Windows.Forms.LinkLabel
        Me.m_boundaryFilesPanel = New System.Windows.Forms.Panel
        Me.m_textureHeader = New System.Windows.Forms.LinkLabel
        Me.m_texturePanel = New System.Windows.Forms.Panel
        Me.m_textureDownloadCmd = New System.Windows.Forms.Button
        Me.m_textureConfigCmd = New System.Windows.Forms.Button
        Me.m_textureClearCmd = New System.Windows.Forms.Button
        Me.m_textureLoadCmd = New System.Windows.Forms.Button
        Me.m_textureFileLbl = New System.Windows.Forms.TextBox
        Me.m_redrawPanelHeader = New System.Windows.Forms.LinkLabel
        Me.m_redrawPanel = New System.Windows.Forms.Panel
        Me.m_redrawAlwaysOpt = New System.Windows.Forms.RadioButton
        Me.m_redrawAutoOpt = New System.Windows.Forms.RadioButton
        Me.m_redrawManualOpt = New System.Windows.Forms.RadioButton
        Me.m_settingsSplitter = New System.Windows.Forms.Splitter
        Me.m_renderArea = New System.Windows.Forms.Panel
        Me.m_renderTarget = New System.Windows.Forms.PictureBox
        Me.m_renderControl = New System.Windows.Forms.Panel
        Me.m_progress = New System.Windows.Forms.ProgressBar
        Me.m_cmdRedraw = New System.Windows.Forms.Button
        Me.m_tips = New System.Windows.Forms.ToolTip(Me.components)
        Me.m_errProvider = New System.Windows.Forms.ErrorProvider
        Me.m_settingsPanel.SuspendLayout()
        Me.m_filePanel.SuspendLayout()
        Me.m_displayPanel.SuspendLayout()
        Me.m_pointsFilePanel.SuspendLayout()
        Me.m_viewPanel.SuspendLayout()
        Me.m_lightingPanel.SuspendLayout()
        Me.m_coloringPanel.SuspendLayout()
        Me.m_colorSchemeFilePanel.SuspendLayout()
        Me.m_colorSchemeSingleColorPanel.SuspendLayout()
        Me.m_colorSchemeColorListPanel.SuspendLayout()
        Me.m_texturePanel.SuspendLayout()
        Me.m_redrawPanel.SuspendLayout()
        Me.m_renderArea.SuspendLayout()
        Me.m_renderControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_settingsPanel
        '
        Me.m_settingsPanel.AutoScroll = True
        Me.m_settingsPanel.Controls.Add(Me.m_fileHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_filePanel)
        Me.m_settingsPanel.Controls.Add(Me.m_DisplayHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_displayPanel)
        Me.m_settingsPanel.Controls.Add(Me.m_pointsFileHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_pointsFilePanel)
        Me.m_settingsPanel.Controls.Add(Me.m_viewHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_viewPanel)
        Me.m_settingsPanel.Controls.Add(Me.m_lightingHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_lightingPanel)
        Me.m_settingsPanel.Controls.Add(Me.m_coloringHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_coloringPanel)
        Me.m_settingsPanel.Controls.Add(Me.m_boundaryFilesHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_boundaryFilesPanel)
        Me.m_settingsPanel.Controls.Add(Me.m_textureHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_texturePanel)
        Me.m_settingsPanel.Controls.Add(Me.m_redrawPanelHeader)
        Me.m_settingsPanel.Controls.Add(Me.m_redrawPanel)
        Me.m_settingsPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.m_settingsPanel.Location = New System.Drawing.Point(0, 0)
        Me.m_settingsPanel.Name = "m_settingsPanel"
        Me.m_settingsPanel.Size = New System.Drawing.Size(248, 374)
        Me.m_settingsPanel.TabIndex = 0
        '
        'm_fileHeader
        '
        Me.m_fileHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_fileHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_fileHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_fileHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_fileHeader.Name = "m_fileHeader"
        Me.m_fileHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_fileHeader.TabIndex = 18
        Me.m_fileHeader.TabStop = True
        Me.m_fileHeader.Text = "File"
        '
        'm_filePanel
        '
        Me.m_filePanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_filePanel.Controls.Add(Me.m_fileLoadTemplateCmd)
        Me.m_filePanel.Controls.Add(Me.m_fileMakeTemplateCmd)
        Me.m_filePanel.Controls.Add(Me.m_fileLoadCmd)
        Me.m_filePanel.Controls.Add(Me.m_fileSaveNameLbl)
        Me.m_filePanel.Controls.Add(Me.m_fileSaveAsCmd)
        Me.m_filePanel.Controls.Add(Me.m_fileSaveCmd)
        Me.m_filePanel.Location = New System.Drawing.Point(24, 32)
        Me.m_filePanel.Name = "m_filePanel"
        Me.m_filePanel.Size = New System.Drawing.Size(217, 160)
        Me.m_filePanel.TabIndex = 19
        Me.m_filePanel.Visible = False
        '
        'm_fileLoadTemplateCmd
        '
        Me.m_fileLoadTemplateCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_fileLoadTemplateCmd.Location = New System.Drawing.Point(0, 136)
        Me.m_fileLoadTemplateCmd.Name = "m_fileLoadTemplateCmd"
        Me.m_fileLoadTemplateCmd.Size = New System.Drawing.Size(216, 24)
        Me.m_fileLoadTemplateCmd.TabIndex = 5
        Me.m_fileLoadTemplateCmd.Text = "Load Te&mplate..."
        '
        'm_fileMakeTemplateCmd
        '
        Me.m_fileMakeTemplateCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_fileMakeTemplateCmd.Location = New System.Drawing.Point(0, 112)
        Me.m_fileMakeTemplateCmd.Name = "m_fileMakeTemplateCmd"
        Me.m_fileMakeTemplateCmd.Size = New System.Drawing.Size(216, 24)
        Me.m_fileMakeTemplateCmd.TabIndex = 4
        Me.m_fileMakeTemplateCmd.Text = "Make &Template..."
        '
        'm_fileLoadCmd
        '
        Me.m_fileLoadCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_fileLoadCmd.Location = New System.Drawing.Point(0, 80)
        Me.m_fileLoadCmd.Name = "m_fileLoadCmd"
        Me.m_fileLoadCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_fileLoadCmd.TabIndex = 3
        Me.m_fileLoadCmd.Text = "&Open..."
        '
        'm_fileSaveNameLbl
        '
        Me.m_fileSaveNameLbl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_fileSaveNameLbl.BackColor = System.Drawing.SystemColors.Control
        Me.m_fileSaveNameLbl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.m_fileSaveNameLbl.Location = New System.Drawing.Point(0, 0)
        Me.m_fileSaveNameLbl.Name = "m_fileSaveNameLbl"
        Me.m_fileSaveNameLbl.ReadOnly = True
        Me.m_fileSaveNameLbl.Size = New System.Drawing.Size(217, 16)
        Me.m_fileSaveNameLbl.TabIndex = 2
        Me.m_fileSaveNameLbl.Text = "(Not Saved)"
        '
        'm_fileSaveAsCmd
        '
        Me.m_fileSaveAsCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_fileSaveAsCmd.Location = New System.Drawing.Point(0, 48)
        Me.m_fileSaveAsCmd.Name = "m_fileSaveAsCmd"
        Me.m_fileSaveAsCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_fileSaveAsCmd.TabIndex = 1
        Me.m_fileSaveAsCmd.Text = "Save &As..."
        '
        'm_fileSaveCmd
        '
        Me.m_fileSaveCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_fileSaveCmd.Location = New System.Drawing.Point(0, 24)
        Me.m_fileSaveCmd.Name = "m_fileSaveCmd"
        Me.m_fileSaveCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_fileSaveCmd.TabIndex = 0
        Me.m_fileSaveCmd.Text = "&Save"
        '
        'm_DisplayHeader
        '
        Me.m_DisplayHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_DisplayHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_DisplayHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_DisplayHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_DisplayHeader.Name = "m_DisplayHeader"
        Me.m_DisplayHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_DisplayHeader.TabIndex = 20
        Me.m_DisplayHeader.TabStop = True
        Me.m_DisplayHeader.Text = section_displayAndPrint
        '
        'm_displayPanel
        '
        Me.m_displayPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayPanel.Controls.Add(Me.m_displayPrintCmd)
        Me.m_displayPanel.Controls.Add(Me.m_displayExportCmd)
        Me.m_displayPanel.Controls.Add(Me.m_displayNormalOpt)
        Me.m_displayPanel.Controls.Add(Me.m_displayWireframeOpt)
        Me.m_displayPanel.Controls.Add(Me.m_displayPointsOpt)
        Me.m_displayPanel.Controls.Add(Me.m_displayFrameOpt)
        Me.m_displayPanel.Controls.Add(Me.m_displayLegendConfigPanel)
        Me.m_displayPanel.Controls.Add(Me.m_displayLegendPosOpt)
        Me.m_displayPanel.Controls.Add(Me.m_displayLegendOpt)
        Me.m_displayPanel.Controls.Add(Me.m_displayCompassPosOpt)
        Me.m_displayPanel.Controls.Add(Me.m_displayCompassOpt)
        Me.m_displayPanel.Location = New System.Drawing.Point(24, 32)
        Me.m_displayPanel.Name = "m_displayPanel"
        Me.m_displayPanel.Size = New System.Drawing.Size(217, 178)
        Me.m_displayPanel.TabIndex = 21
        Me.m_displayPanel.Visible = False
        '
        'm_displayPrintCmd
        '
        Me.m_displayPrintCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayPrintCmd.Location = New System.Drawing.Point(0, 154)
        Me.m_displayPrintCmd.Name = "m_displayPrintCmd"
        Me.m_displayPrintCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_displayPrintCmd.TabIndex = 10
        Me.m_displayPrintCmd.Text = "Print..."
        '
        'm_displayExportCmd
        '
        Me.m_displayExportCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayExportCmd.Location = New System.Drawing.Point(0, 130)
        Me.m_displayExportCmd.Name = "m_displayExportCmd"
        Me.m_displayExportCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_displayExportCmd.TabIndex = 9
        Me.m_displayExportCmd.Text = "Export..."
        '
        'm_displayNormalOpt
        '
        Me.m_displayNormalOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayNormalOpt.Location = New System.Drawing.Point(0, 70)
        Me.m_displayNormalOpt.Name = "m_displayNormalOpt"
        Me.m_displayNormalOpt.Size = New System.Drawing.Size(217, 16)
        Me.m_displayNormalOpt.TabIndex = 8
        Me.m_displayNormalOpt.Text = "Surface"
        '
        'm_displayWireframeOpt
        '
        Me.m_displayWireframeOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayWireframeOpt.Location = New System.Drawing.Point(0, 90)
        Me.m_displayWireframeOpt.Name = "m_displayWireframeOpt"
        Me.m_displayWireframeOpt.Size = New System.Drawing.Size(217, 16)
        Me.m_displayWireframeOpt.TabIndex = 7
        Me.m_displayWireframeOpt.Text = "Wireframe"
        '
        'm_displayPointsOpt
        '
        Me.m_displayPointsOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayPointsOpt.Location = New System.Drawing.Point(0, 110)
        Me.m_displayPointsOpt.Name = "m_displayPointsOpt"
        Me.m_displayPointsOpt.Size = New System.Drawing.Size(217, 16)
        Me.m_displayPointsOpt.TabIndex = 6
        Me.m_displayPointsOpt.Text = "Points"
        '
        'm_displayFrameOpt
        '
        Me.m_displayFrameOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayFrameOpt.Location = New System.Drawing.Point(0, 50)
        Me.m_displayFrameOpt.Name = "m_displayFrameOpt"
        Me.m_displayFrameOpt.Size = New System.Drawing.Size(217, 16)
        Me.m_displayFrameOpt.TabIndex = 5
        Me.m_displayFrameOpt.Text = "Show Image Frame"
        '
        'm_displayLegendConfigPanel
        '
        Me.m_displayLegendConfigPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayLegendConfigPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.m_displayLegendConfigPanel.Location = New System.Drawing.Point(1, 50)
        Me.m_displayLegendConfigPanel.Name = "m_displayLegendConfigPanel"
        Me.m_displayLegendConfigPanel.Size = New System.Drawing.Size(215, 0)
        Me.m_displayLegendConfigPanel.TabIndex = 4
        Me.m_displayLegendConfigPanel.Visible = False
        '
        'm_displayLegendPosOpt
        '
        Me.m_displayLegendPosOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayLegendPosOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_displayLegendPosOpt.Items.AddRange(New Object() {"Top", "Top-Right", "Right", "Bottom-Right", "Bottom", "Bottom-Left", "Left", "Top-Left"})
        Me.m_displayLegendPosOpt.Location = New System.Drawing.Point(108, 24)
        Me.m_displayLegendPosOpt.Name = "m_displayLegendPosOpt"
        Me.m_displayLegendPosOpt.Size = New System.Drawing.Size(109, 21)
        Me.m_displayLegendPosOpt.TabIndex = 3
        '
        'm_displayLegendOpt
        '
        Me.m_displayLegendOpt.Location = New System.Drawing.Point(0, 24)
        Me.m_displayLegendOpt.Name = "m_displayLegendOpt"
        Me.m_displayLegendOpt.Size = New System.Drawing.Size(104, 16)
        Me.m_displayLegendOpt.TabIndex = 2
        Me.m_displayLegendOpt.Text = "Show Legend"
        '
        'm_displayCompassPosOpt
        '
        Me.m_displayCompassPosOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_displayCompassPosOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_displayCompassPosOpt.Items.AddRange(New Object() {"Top", "Top-Right", "Right", "Bottom-Right", "Bottom", "Bottom-Left", "Left", "Top-Left"})
        Me.m_displayCompassPosOpt.Location = New System.Drawing.Point(108, 0)
        Me.m_displayCompassPosOpt.Name = "m_displayCompassPosOpt"
        Me.m_displayCompassPosOpt.Size = New System.Drawing.Size(109, 21)
        Me.m_displayCompassPosOpt.TabIndex = 1
        '
        'm_displayCompassOpt
        '
        Me.m_displayCompassOpt.Location = New System.Drawing.Point(0, 0)
        Me.m_displayCompassOpt.Name = "m_displayCompassOpt"
        Me.m_displayCompassOpt.Size = New System.Drawing.Size(104, 16)
        Me.m_displayCompassOpt.TabIndex = 0
        Me.m_displayCompassOpt.Text = "Show Compass"
        '
        'm_pointsFileHeader
        '
        Me.m_pointsFileHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_pointsFileHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_pointsFileHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_pointsFileHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_pointsFileHeader.Name = "m_pointsFileHeader"
        Me.m_pointsFileHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_pointsFileHeader.TabIndex = 0
        Me.m_pointsFileHeader.TabStop = True
        Me.m_pointsFileHeader.Text = "Select Grid File"
        '
        'm_pointsFilePanel
        '
        Me.m_pointsFilePanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_pointsFilePanel.Controls.Add(Me.m_pointFileNameLbl)
        Me.m_pointsFilePanel.Controls.Add(Me.m_pointFileLoadCmd)
        Me.m_pointsFilePanel.Location = New System.Drawing.Point(24, 32)
        Me.m_pointsFilePanel.Name = "m_pointsFilePanel"
        Me.m_pointsFilePanel.Size = New System.Drawing.Size(217, 72)
        Me.m_pointsFilePanel.TabIndex = 9
        Me.m_pointsFilePanel.Visible = False
        '
        'm_pointFileNameLbl
        '
        Me.m_pointFileNameLbl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_pointFileNameLbl.BackColor = System.Drawing.SystemColors.Control
        Me.m_pointFileNameLbl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.m_pointFileNameLbl.Location = New System.Drawing.Point(0, 0)
        Me.m_pointFileNameLbl.Name = "m_pointFileNameLbl"
        Me.m_pointFileNameLbl.ReadOnly = True
        Me.m_pointFileNameLbl.Size = New System.Drawing.Size(217, 16)
        Me.m_pointFileNameLbl.TabIndex = 1
        Me.m_pointFileNameLbl.Text = "(Random Set)"
        '
        'm_pointFileLoadCmd
        '
        Me.m_pointFileLoadCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_pointFileLoadCmd.Location = New System.Drawing.Point(0, 24)
        Me.m_pointFileLoadCmd.Name = "m_pointFileLoadCmd"
        Me.m_pointFileLoadCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_pointFileLoadCmd.TabIndex = 2
        Me.m_pointFileLoadCmd.Text = "&Load..."
        '
        'm_viewHeader
        '
        Me.m_viewHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_viewHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_viewHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_viewHeader.Name = "m_viewHeader"
        Me.m_viewHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_viewHeader.TabIndex = 14
        Me.m_viewHeader.TabStop = True
        Me.m_viewHeader.Text = section_view
        '
        'm_viewPanel
        '
        Me.m_viewPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewPanel.Controls.Add(Me.m_viewRoll)
        Me.m_viewPanel.Controls.Add(Me.m_viewRollLbl)
        Me.m_viewPanel.Controls.Add(Me.m_viewPitch)
        Me.m_viewPanel.Controls.Add(Me.m_viewPitchLbl)
        Me.m_viewPanel.Controls.Add(Me.m_viewLockAspectOpt)
        Me.m_viewPanel.Controls.Add(Me.m_viewHeight)
        Me.m_viewPanel.Controls.Add(Me.m_viewHeightLbl)
        Me.m_viewPanel.Controls.Add(Me.m_viewDepth)
        Me.m_viewPanel.Controls.Add(Me.m_viewDepthLbl)
        Me.m_viewPanel.Controls.Add(Me.m_viewWidth)
        Me.m_viewPanel.Controls.Add(Me.m_viewWidthLbl)
        Me.m_viewPanel.Controls.Add(Me.m_viewYShift)
        Me.m_viewPanel.Controls.Add(Me.m_viewYShiftLbl)
        Me.m_viewPanel.Controls.Add(Me.m_viewXShift)
        Me.m_viewPanel.Controls.Add(Me.m_viewXShiftLbl)
        Me.m_viewPanel.Location = New System.Drawing.Point(24, 32)
        Me.m_viewPanel.Name = "m_viewPanel"
        Me.m_viewPanel.Size = New System.Drawing.Size(217, 200)
        Me.m_viewPanel.TabIndex = 15
        Me.m_viewPanel.Visible = False
        '
        'm_viewRoll
        '
        Me.m_viewRoll.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewRoll.cyclical = True
        Me.m_viewRoll.largeScrollDelay = 100
        Me.m_viewRoll.largeStep = 5
        Me.m_viewRoll.Location = New System.Drawing.Point(56, 176)
        Me.m_viewRoll.maxValue = 180
        Me.m_viewRoll.minValue = -180
        Me.m_viewRoll.Name = "m_viewRoll"
        Me.m_viewRoll.rangeChangeBehavior = NumericalScroll.RangeChangeBehaviors.ForceValueChange
        Me.m_viewRoll.Size = New System.Drawing.Size(161, 24)
        Me.m_viewRoll.smallScrollDelay = 250
        Me.m_viewRoll.smallStep = 1
        Me.m_viewRoll.TabIndex = 14
        Me.m_viewRoll.textBoxColor = System.Drawing.SystemColors.Window
        Me.m_viewRoll.value = 0
        '
        'm_viewRollLbl
        '
        Me.m_viewRollLbl.Location = New System.Drawing.Point(0, 176)
        Me.m_viewRollLbl.Name = "m_viewRollLbl"
        Me.m_viewRollLbl.Size = New System.Drawing.Size(48, 16)
        Me.m_viewRollLbl.TabIndex = 13
        Me.m_viewRollLbl.Text = "Roll:"
        Me.m_viewRollLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_viewPitch
        '
        Me.m_viewPitch.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewPitch.cyclical = True
        Me.m_viewPitch.largeScrollDelay = 100
        Me.m_viewPitch.largeStep = 5
        Me.m_viewPitch.Location = New System.Drawing.Point(56, 152)
        Me.m_viewPitch.maxValue = 180
        Me.m_viewPitch.minValue = -180
        Me.m_viewPitch.Name = "m_viewPitch"
        Me.m_viewPitch.rangeChangeBehavior = NumericalScroll.RangeChangeBehaviors.ForceValueChange
        Me.m_viewPitch.Size = New System.Drawing.Size(161, 24)
        Me.m_viewPitch.smallScrollDelay = 250
        Me.m_viewPitch.smallStep = 1
        Me.m_viewPitch.TabIndex = 12
        Me.m_viewPitch.textBoxColor = System.Drawing.SystemColors.Window
        Me.m_viewPitch.value = 0
        '
        'm_viewPitchLbl
        '
        Me.m_errProvider.SetIconAlignment(Me.m_viewPitchLbl, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.m_errProvider.SetIconPadding(Me.m_viewPitchLbl, -17)
        Me.m_viewPitchLbl.Location = New System.Drawing.Point(0, 152)
        Me.m_viewPitchLbl.Name = "m_viewPitchLbl"
        Me.m_viewPitchLbl.Size = New System.Drawing.Size(48, 16)
        Me.m_viewPitchLbl.TabIndex = 11
        Me.m_viewPitchLbl.Text = "Pitch:"
        Me.m_viewPitchLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_viewLockAspectOpt
        '
        Me.m_viewLockAspectOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewLockAspectOpt.Checked = True
        Me.m_viewLockAspectOpt.Location = New System.Drawing.Point(56, 130)
        Me.m_viewLockAspectOpt.Name = "m_viewLockAspectOpt"
        Me.m_viewLockAspectOpt.Size = New System.Drawing.Size(161, 16)
        Me.m_viewLockAspectOpt.TabIndex = 10
        Me.m_viewLockAspectOpt.Text = "Lock Aspect Ratio"
        '
        'm_viewHeight
        '
        Me.m_viewHeight.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewHeight.cyclical = False
        Me.m_viewHeight.largeScrollDelay = 100
        Me.m_viewHeight.largeStep = 10
        Me.m_viewHeight.Location = New System.Drawing.Point(56, 104)
        Me.m_viewHeight.maxValue = 2000
        Me.m_viewHeight.minValue = 1
        Me.m_viewHeight.Name = "m_viewHeight"
        Me.m_viewHeight.rangeChangeBehavior = NumericalScroll.RangeChangeBehaviors.ForceValueChange
        Me.m_viewHeight.Size = New System.Drawing.Size(161, 24)
        Me.m_viewHeight.smallScrollDelay = 250
        Me.m_viewHeight.smallStep = 1
        Me.m_viewHeight.TabIndex = 9
        Me.m_viewHeight.textBoxColor = System.Drawing.SystemColors.Window
        Me.m_viewHeight.value = 1
        '
        'm_viewHeightLbl
        '
        Me.m_viewHeightLbl.Location = New System.Drawing.Point(0, 104)
        Me.m_viewHeightLbl.Name = "m_viewHeightLbl"
        Me.m_viewHeightLbl.Size = New System.Drawing.Size(48, 16)
        Me.m_viewHeightLbl.TabIndex = 8
        Me.m_viewHeightLbl.Text = "Height:"
        Me.m_viewHeightLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_viewDepth
        '
        Me.m_viewDepth.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewDepth.cyclical = False
        Me.m_viewDepth.largeScrollDelay = 100
        Me.m_viewDepth.largeStep = 10
        Me.m_viewDepth.Location = New System.Drawing.Point(56, 80)
        Me.m_viewDepth.maxValue = 2000
        Me.m_viewDepth.minValue = 1
        Me.m_viewDepth.Name = "m_viewDepth"
        Me.m_viewDepth.rangeChangeBehavior = NumericalScroll.RangeChangeBehaviors.ForceValueChange
        Me.m_viewDepth.Size = New System.Drawing.Size(161, 24)
        Me.m_viewDepth.smallScrollDelay = 250
        Me.m_viewDepth.smallStep = 1
        Me.m_viewDepth.TabIndex = 7
        Me.m_viewDepth.textBoxColor = System.Drawing.SystemColors.Window
        Me.m_viewDepth.value = 1
        '
        'm_viewDepthLbl
        '
        Me.m_viewDepthLbl.Location = New System.Drawing.Point(0, 80)
        Me.m_viewDepthLbl.Name = "m_viewDepthLbl"
        Me.m_viewDepthLbl.Size = New System.Drawing.Size(48, 16)
        Me.m_viewDepthLbl.TabIndex = 6
        Me.m_viewDepthLbl.Text = "Depth:"
        Me.m_viewDepthLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_viewWidth
        '
        Me.m_viewWidth.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewWidth.cyclical = False
        Me.m_viewWidth.largeScrollDelay = 100
        Me.m_viewWidth.largeStep = 10
        Me.m_viewWidth.Location = New System.Drawing.Point(56, 56)
        Me.m_viewWidth.maxValue = 2000
        Me.m_viewWidth.minValue = 1
        Me.m_viewWidth.Name = "m_viewWidth"
        Me.m_viewWidth.rangeChangeBehavior = NumericalScroll.RangeChangeBehaviors.ForceValueChange
        Me.m_viewWidth.Size = New System.Drawing.Size(161, 24)
        Me.m_viewWidth.smallScrollDelay = 250
        Me.m_viewWidth.smallStep = 1
        Me.m_viewWidth.TabIndex = 5
        Me.m_viewWidth.textBoxColor = System.Drawing.SystemColors.Window
        Me.m_viewWidth.value = 1
        '
        'm_viewWidthLbl
        '
        Me.m_viewWidthLbl.Location = New System.Drawing.Point(0, 56)
        Me.m_viewWidthLbl.Name = "m_viewWidthLbl"
        Me.m_viewWidthLbl.Size = New System.Drawing.Size(48, 16)
        Me.m_viewWidthLbl.TabIndex = 4
        Me.m_viewWidthLbl.Text = "Width:"
        Me.m_viewWidthLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_viewYShift
        '
        Me.m_viewYShift.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewYShift.cyclical = False
        Me.m_viewYShift.largeScrollDelay = 100
        Me.m_viewYShift.largeStep = 10
        Me.m_viewYShift.Location = New System.Drawing.Point(56, 24)
        Me.m_viewYShift.maxValue = 1000
        Me.m_viewYShift.minValue = -1000
        Me.m_viewYShift.Name = "m_viewYShift"
        Me.m_viewYShift.rangeChangeBehavior = NumericalScroll.RangeChangeBehaviors.ForceValueChange
        Me.m_viewYShift.Size = New System.Drawing.Size(161, 24)
        Me.m_viewYShift.smallScrollDelay = 250
        Me.m_viewYShift.smallStep = 1
        Me.m_viewYShift.TabIndex = 3
        Me.m_viewYShift.textBoxColor = System.Drawing.SystemColors.Window
        Me.m_viewYShift.value = 0
        '
        'm_viewYShiftLbl
        '
        Me.m_viewYShiftLbl.Location = New System.Drawing.Point(0, 24)
        Me.m_viewYShiftLbl.Name = "m_viewYShiftLbl"
        Me.m_viewYShiftLbl.Size = New System.Drawing.Size(48, 16)
        Me.m_viewYShiftLbl.TabIndex = 2
        Me.m_viewYShiftLbl.Text = "Y Shift:"
        Me.m_viewYShiftLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_viewXShift
        '
        Me.m_viewXShift.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_viewXShift.cyclical = False
        Me.m_viewXShift.largeScrollDelay = 100
        Me.m_viewXShift.largeStep = 10
        Me.m_viewXShift.Location = New System.Drawing.Point(56, 0)
        Me.m_viewXShift.maxValue = 1000
        Me.m_viewXShift.minValue = -1000
        Me.m_viewXShift.Name = "m_viewXShift"
        Me.m_viewXShift.rangeChangeBehavior = NumericalScroll.RangeChangeBehaviors.ForceValueChange
        Me.m_viewXShift.Size = New System.Drawing.Size(161, 24)
        Me.m_viewXShift.smallScrollDelay = 250
        Me.m_viewXShift.smallStep = 1
        Me.m_viewXShift.TabIndex = 1
        Me.m_viewXShift.textBoxColor = System.Drawing.SystemColors.Window
        Me.m_viewXShift.value = 0
        '
        'm_viewXShiftLbl
        '
        Me.m_viewXShiftLbl.Location = New System.Drawing.Point(0, 0)
        Me.m_viewXShiftLbl.Name = "m_viewXShiftLbl"
        Me.m_viewXShiftLbl.Size = New System.Drawing.Size(48, 16)
        Me.m_viewXShiftLbl.TabIndex = 0
        Me.m_viewXShiftLbl.Text = "X Shift:"
        Me.m_viewXShiftLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_lightingHeader
        '
        Me.m_lightingHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_lightingHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_lightingHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_lightingHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_lightingHeader.Name = "m_lightingHeader"
        Me.m_lightingHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_lightingHeader.TabIndex = 16
        Me.m_lightingHeader.TabStop = True
        Me.m_lightingHeader.Text = section_lighting
        '
        'm_lightingPanel
        '
        Me.m_lightingPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_lightingPanel.Controls.Add(Me.m_lightDirLbl)
        Me.m_lightingPanel.Controls.Add(Me.m_lightNE)
        Me.m_lightingPanel.Controls.Add(Me.m_lightNW)
        Me.m_lightingPanel.Controls.Add(Me.m_lightW)
        Me.m_lightingPanel.Controls.Add(Me.m_lightE)
        Me.m_lightingPanel.Controls.Add(Me.m_lightN)
        Me.m_lightingPanel.Controls.Add(Me.m_lightIn)
        Me.m_lightingPanel.Controls.Add(Me.m_lightAmbientLbl)
        Me.m_lightingPanel.Controls.Add(Me.m_lightAmbient)
        Me.m_lightingPanel.Controls.Add(Me.m_lightColorLbl)
        Me.m_lightingPanel.Controls.Add(Me.m_lightColor)
        Me.m_lightingPanel.Controls.Add(Me.m_lightOption)
        Me.m_lightingPanel.Location = New System.Drawing.Point(24, 32)
        Me.m_lightingPanel.Name = "m_lightingPanel"
        Me.m_lightingPanel.Size = New System.Drawing.Size(217, 160)
        Me.m_lightingPanel.TabIndex = 17
        Me.m_lightingPanel.Visible = False
        '
        'm_lightDirLbl
        '
        Me.m_lightDirLbl.Location = New System.Drawing.Point(0, 136)
        Me.m_lightDirLbl.Name = "m_lightDirLbl"
        Me.m_lightDirLbl.Size = New System.Drawing.Size(80, 16)
        Me.m_lightDirLbl.TabIndex = 13
        Me.m_lightDirLbl.Text = "(Light Position)"
        Me.m_lightDirLbl.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'm_lightNE
        '
        Me.m_lightNE.Location = New System.Drawing.Point(56, 88)
        Me.m_lightNE.Name = "m_lightNE"
        Me.m_lightNE.Size = New System.Drawing.Size(16, 16)
        Me.m_lightNE.TabIndex = 12
        Me.m_lightNE.Text = "RadioButton7"
        '
        'm_lightNW
        '
        Me.m_lightNW.Location = New System.Drawing.Point(8, 88)
        Me.m_lightNW.Name = "m_lightNW"
        Me.m_lightNW.Size = New System.Drawing.Size(16, 16)
        Me.m_lightNW.TabIndex = 11
        Me.m_lightNW.Text = "RadioButton6"
        '
        'm_lightW
        '
        Me.m_lightW.Location = New System.Drawing.Point(0, 112)
        Me.m_lightW.Name = "m_lightW"
        Me.m_lightW.Size = New System.Drawing.Size(16, 16)
        Me.m_lightW.TabIndex = 10
        Me.m_lightW.Text = "RadioButton5"
        '
        'm_lightE
        '
        Me.m_lightE.Location = New System.Drawing.Point(64, 112)
        Me.m_lightE.Name = "m_lightE"
        Me.m_lightE.Size = New System.Drawing.Size(16, 16)
        Me.m_lightE.TabIndex = 9
        Me.m_lightE.Text = "RadioButton3"
        '
        'm_lightN
        '
        Me.m_lightN.Location = New System.Drawing.Point(32, 80)
        Me.m_lightN.Name = "m_lightN"
        Me.m_lightN.Size = New System.Drawing.Size(16, 16)
        Me.m_lightN.TabIndex = 8
        Me.m_lightN.Text = "RadioButton2"
        '
        'm_lightIn
        '
        Me.m_lightIn.Location = New System.Drawing.Point(32, 112)
        Me.m_lightIn.Name = "m_lightIn"
        Me.m_lightIn.Size = New System.Drawing.Size(16, 16)
        Me.m_lightIn.TabIndex = 7
        Me.m_lightIn.Text = "RadioButton1"
        '
        'm_lightAmbientLbl
        '
        Me.m_lightAmbientLbl.Location = New System.Drawing.Point(0, 48)
        Me.m_lightAmbientLbl.Name = "m_lightAmbientLbl"
        Me.m_lightAmbientLbl.Size = New System.Drawing.Size(100, 16)
        Me.m_lightAmbientLbl.TabIndex = 5
        Me.m_lightAmbientLbl.Text = "Ambient Color:"
        Me.m_lightAmbientLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_lightAmbient
        '
        Me.m_lightAmbient.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_lightAmbient.BackColor = System.Drawing.Color.Black
        Me.m_lightAmbient.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.m_lightAmbient.Location = New System.Drawing.Point(103, 48)
        Me.m_lightAmbient.Name = "m_lightAmbient"
        Me.m_lightAmbient.Size = New System.Drawing.Size(114, 21)
        Me.m_lightAmbient.TabIndex = 4
        Me.m_lightAmbient.TabStop = False
        '
        'm_lightColorLbl
        '
        Me.m_lightColorLbl.Location = New System.Drawing.Point(0, 25)
        Me.m_lightColorLbl.Name = "m_lightcolorlbl"
        Me.m_lightColorLbl.Size = New System.Drawing.Size(100, 16)
        Me.m_lightColorLbl.TabIndex = 2
        Me.m_lightColorLbl.Text = "Light Color:"
        Me.m_lightColorLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_lightColor
        '
        Me.m_lightColor.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_lightColor.BackColor = System.Drawing.Color.White
        Me.m_lightColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.m_lightColor.Location = New System.Drawing.Point(103, 25)
        Me.m_lightColor.Name = "m_lightColor"
        Me.m_lightColor.Size = New System.Drawing.Size(114, 21)
        Me.m_lightColor.TabIndex = 1
        Me.m_lightColor.TabStop = False
        '
        'm_lightOption
        '
        Me.m_lightOption.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_lightOption.Location = New System.Drawing.Point(0, 0)
        Me.m_lightOption.Name = "m_lightOption"
        Me.m_lightOption.Size = New System.Drawing.Size(217, 16)
        Me.m_lightOption.TabIndex = 0
        Me.m_lightOption.Text = "Enable Lighting"
        '
        'm_coloringHeader
        '
        Me.m_coloringHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_coloringHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_coloringHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_coloringHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_coloringHeader.Name = "m_coloringHeader"
        Me.m_coloringHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_coloringHeader.TabIndex = 4
        Me.m_coloringHeader.TabStop = True
        Me.m_coloringHeader.Text = section_coloring
        '
        'm_coloringPanel
        '
        Me.m_coloringPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_coloringPanel.Controls.Add(Me.m_colorSchemeOpt)
        Me.m_coloringPanel.Controls.Add(Me.m_colorSchemeFilePanel)
        Me.m_coloringPanel.Controls.Add(Me.m_colorSchemeSingleColorPanel)
        Me.m_coloringPanel.Controls.Add(Me.m_colorSchemeColorListPanel)
        Me.m_coloringPanel.Location = New System.Drawing.Point(24, 32)
        Me.m_coloringPanel.Name = "m_coloringPanel"
        Me.m_coloringPanel.Size = New System.Drawing.Size(217, 160)
        Me.m_coloringPanel.TabIndex = 8
        Me.m_coloringPanel.Visible = False
        '
        'm_colorSchemeOpt
        '
        Me.m_colorSchemeOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_colorSchemeOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_colorSchemeOpt.Items.AddRange(New Object() {"Single Color", "Elevation Gradient", "Elevation Ranges", "Data File Gradient", "Data File Ranges"})
        Me.m_colorSchemeOpt.Location = New System.Drawing.Point(0, 0)
        Me.m_colorSchemeOpt.Name = "m_colorSchemeOpt"
        Me.m_colorSchemeOpt.Size = New System.Drawing.Size(217, 21)
        Me.m_colorSchemeOpt.TabIndex = 5
        '
        'm_colorSchemeFilePanel
        '
        Me.m_colorSchemeFilePanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_colorSchemeFilePanel.Controls.Add(Me.m_colorSchemeDataFileLbl)
        Me.m_colorSchemeFilePanel.Controls.Add(Me.m_colorSchemeDataFileLoadCmd)
        Me.m_colorSchemeFilePanel.Location = New System.Drawing.Point(0, 32)
        Me.m_colorSchemeFilePanel.Name = "m_colorSchemeFilePanel"
        Me.m_colorSchemeFilePanel.Size = New System.Drawing.Size(217, 72)
        Me.m_colorSchemeFilePanel.TabIndex = 6
        '
        'm_colorSchemeDataFileLbl
        '
        Me.m_colorSchemeDataFileLbl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_colorSchemeDataFileLbl.BackColor = System.Drawing.SystemColors.Control
        Me.m_colorSchemeDataFileLbl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.m_colorSchemeDataFileLbl.Location = New System.Drawing.Point(0, 0)
        Me.m_colorSchemeDataFileLbl.Name = "m_colorSchemeDataFileLbl"
        Me.m_colorSchemeDataFileLbl.ReadOnly = True
        Me.m_colorSchemeDataFileLbl.Size = New System.Drawing.Size(217, 16)
        Me.m_colorSchemeDataFileLbl.TabIndex = 0
        Me.m_colorSchemeDataFileLbl.Text = "(Random Set)"
        '
        'm_colorSchemeDataFileLoadCmd
        '
        Me.m_colorSchemeDataFileLoadCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_colorSchemeDataFileLoadCmd.Location = New System.Drawing.Point(0, 24)
        Me.m_colorSchemeDataFileLoadCmd.Name = "m_colorSchemeDataFileLoadCmd"
        Me.m_colorSchemeDataFileLoadCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_colorSchemeDataFileLoadCmd.TabIndex = 1
        Me.m_colorSchemeDataFileLoadCmd.Text = "L&oad..."
        '
        'm_colorSchemeSingleColorPanel
        '
        Me.m_colorSchemeSingleColorPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_colorSchemeSingleColorPanel.Controls.Add(Me.m_colorSchemeColorPic)
        Me.m_colorSchemeSingleColorPanel.Location = New System.Drawing.Point(0, 112)
        Me.m_colorSchemeSingleColorPanel.Name = "m_colorSchemeSingleColorPanel"
        Me.m_colorSchemeSingleColorPanel.Size = New System.Drawing.Size(217, 24)
        Me.m_colorSchemeSingleColorPanel.TabIndex = 7
        '
        'm_colorSchemeColorPic
        '
        Me.m_colorSchemeColorPic.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.m_colorSchemeColorPic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_colorSchemeColorPic.Location = New System.Drawing.Point(0, 0)
        Me.m_colorSchemeColorPic.Name = "m_colorSchemeColorPic"
        Me.m_colorSchemeColorPic.Size = New System.Drawing.Size(217, 24)
        Me.m_colorSchemeColorPic.TabIndex = 0
        Me.m_colorSchemeColorPic.TabStop = False
        '
        'm_colorSchemeColorListPanel
        '
        Me.m_colorSchemeColorListPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_colorSchemeColorListPanel.Controls.Add(Me.m_colorSchemeAddColorCmd)
        Me.m_colorSchemeColorListPanel.Location = New System.Drawing.Point(0, 144)
        Me.m_colorSchemeColorListPanel.Name = "m_colorSchemeColorListPanel"
        Me.m_colorSchemeColorListPanel.Size = New System.Drawing.Size(217, 16)
        Me.m_colorSchemeColorListPanel.TabIndex = 8
        '
        'm_colorSchemeAddColorCmd
        '
        Me.m_colorSchemeAddColorCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_colorSchemeAddColorCmd.Location = New System.Drawing.Point(0, 0)
        Me.m_colorSchemeAddColorCmd.Name = "m_colorSchemeAddColorCmd"
        Me.m_colorSchemeAddColorCmd.Size = New System.Drawing.Size(216, 24)
        Me.m_colorSchemeAddColorCmd.TabIndex = 0
        Me.m_colorSchemeAddColorCmd.Text = "Add Color"
        '
        'm_boundaryFilesHeader
        '
        Me.m_boundaryFilesHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_boundaryFilesHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_boundaryFilesHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_boundaryFilesHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_boundaryFilesHeader.Name = "m_boundaryFilesHeader"
        Me.m_boundaryFilesHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_boundaryFilesHeader.TabIndex = 10
        Me.m_boundaryFilesHeader.TabStop = True
        Me.m_boundaryFilesHeader.Text = section_boundary
        '
        'm_boundaryFilesPanel
        '
        Me.m_boundaryFilesPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_boundaryFilesPanel.Location = New System.Drawing.Point(24, 32)
        Me.m_boundaryFilesPanel.Name = "m_boundaryFilesPanel"
        Me.m_boundaryFilesPanel.Size = New System.Drawing.Size(217, 16)
        Me.m_boundaryFilesPanel.TabIndex = 11
        Me.m_boundaryFilesPanel.Visible = False
        '
        'm_textureHeader
        '
        Me.m_textureHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_textureHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_textureHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_textureHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_textureHeader.Name = "m_textureHeader"
        Me.m_textureHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_textureHeader.TabIndex = 12
        Me.m_textureHeader.TabStop = True
        Me.m_textureHeader.Text = section_image
        '
        'm_texturePanel
        '
        Me.m_texturePanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_texturePanel.Controls.Add(Me.m_textureDownloadCmd)
        Me.m_texturePanel.Controls.Add(Me.m_textureConfigCmd)
        Me.m_texturePanel.Controls.Add(Me.m_textureClearCmd)
        Me.m_texturePanel.Controls.Add(Me.m_textureLoadCmd)
        Me.m_texturePanel.Controls.Add(Me.m_textureFileLbl)
        Me.m_texturePanel.Location = New System.Drawing.Point(24, 32)
        Me.m_texturePanel.Name = "m_texturePanel"
        Me.m_texturePanel.Size = New System.Drawing.Size(217, 134)
        Me.m_texturePanel.TabIndex = 13
        Me.m_texturePanel.Visible = False
        '
        'm_textureDownloadCmd
        '
        Me.m_textureDownloadCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_textureDownloadCmd.Location = New System.Drawing.Point(0, 110)
        Me.m_textureDownloadCmd.Name = "m_texturedownloadCmd"
        Me.m_textureDownloadCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_textureDownloadCmd.TabIndex = 4
        Me.m_textureDownloadCmd.Text = "&Download..."
        '
        'm_textureConfigCmd
        '
        Me.m_textureConfigCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_textureConfigCmd.Location = New System.Drawing.Point(0, 80)
        Me.m_textureConfigCmd.Name = "m_textureConfigCmd"
        Me.m_textureConfigCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_textureConfigCmd.TabIndex = 3
        Me.m_textureConfigCmd.Text = "Con&figure..."
        '
        'm_textureClearCmd
        '
        Me.m_textureClearCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_textureClearCmd.Location = New System.Drawing.Point(0, 48)
        Me.m_textureClearCmd.Name = "m_textureClearCmd"
        Me.m_textureClearCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_textureClearCmd.TabIndex = 2
        Me.m_textureClearCmd.Text = "&Clear"
        '
        'm_textureLoadCmd
        '
        Me.m_textureLoadCmd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_textureLoadCmd.Location = New System.Drawing.Point(0, 24)
        Me.m_textureLoadCmd.Name = "m_textureLoadCmd"
        Me.m_textureLoadCmd.Size = New System.Drawing.Size(217, 24)
        Me.m_textureLoadCmd.TabIndex = 1
        Me.m_textureLoadCmd.Text = "Loa&d..."
        '
        'm_textureFileLbl
        '
        Me.m_textureFileLbl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_textureFileLbl.BackColor = System.Drawing.SystemColors.Control
        Me.m_textureFileLbl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.m_textureFileLbl.Location = New System.Drawing.Point(0, 0)
        Me.m_textureFileLbl.Name = "m_textureFileLbl"
        Me.m_textureFileLbl.ReadOnly = True
        Me.m_textureFileLbl.Size = New System.Drawing.Size(217, 16)
        Me.m_textureFileLbl.TabIndex = 0
        Me.m_textureFileLbl.Text = "(None)"
        '
        'm_redrawPanelHeader
        '
        Me.m_redrawPanelHeader.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_redrawPanelHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_redrawPanelHeader.LinkColor = System.Drawing.SystemColors.ControlText
        Me.m_redrawPanelHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_redrawPanelHeader.Name = "m_redrawPanelHeader"
        Me.m_redrawPanelHeader.Size = New System.Drawing.Size(233, 16)
        Me.m_redrawPanelHeader.TabIndex = 14
        Me.m_redrawPanelHeader.TabStop = True
        Me.m_redrawPanelHeader.Text = section_redraw
        '
        'm_redrawPanel
        '
        Me.m_redrawPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_redrawPanel.Controls.Add(Me.m_redrawAlwaysOpt)
        Me.m_redrawPanel.Controls.Add(Me.m_redrawAutoOpt)
        Me.m_redrawPanel.Controls.Add(Me.m_redrawManualOpt)
        Me.m_redrawPanel.Location = New System.Drawing.Point(24, 32)
        Me.m_redrawPanel.Name = "m_redrawPanel"
        Me.m_redrawPanel.Size = New System.Drawing.Size(217, 58)
        Me.m_redrawPanel.TabIndex = 15
        Me.m_redrawPanel.Visible = False
        '
        'm_redrawAlwaysOpt
        '
        Me.m_redrawAlwaysOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_redrawAlwaysOpt.Location = New System.Drawing.Point(0, 42)
        Me.m_redrawAlwaysOpt.Name = "m_redrawAlwaysOpt"
        Me.m_redrawAlwaysOpt.Size = New System.Drawing.Size(234, 16)
        Me.m_redrawAlwaysOpt.TabIndex = 1
        Me.m_redrawAlwaysOpt.Text = "Always"
        '
        'm_redrawAutoOpt
        '
        Me.m_redrawAutoOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_redrawAutoOpt.Location = New System.Drawing.Point(0, 20)
        Me.m_redrawAutoOpt.Name = "m_redrawAutoOpt"
        Me.m_redrawAutoOpt.Size = New System.Drawing.Size(234, 16)
        Me.m_redrawAutoOpt.TabIndex = 1
        Me.m_redrawAutoOpt.Text = "Quick drawing only"
        '
        'm_redrawManualOpt
        '
        Me.m_redrawManualOpt.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_redrawManualOpt.Location = New System.Drawing.Point(0, 0)
        Me.m_redrawManualOpt.Name = "m_redrawManualOpt"
        Me.m_redrawManualOpt.Size = New System.Drawing.Size(234, 16)
        Me.m_redrawManualOpt.TabIndex = 1
        Me.m_redrawManualOpt.Text = "Manually"
        '
        'm_settingsSplitter
        '
        Me.m_settingsSplitter.BackColor = System.Drawing.SystemColors.ControlDark
        Me.m_settingsSplitter.Location = New System.Drawing.Point(248, 0)
        Me.m_settingsSplitter.MinExtra = 50
        Me.m_settingsSplitter.MinSize = 220
        Me.m_settingsSplitter.Name = "m_settingsSplitter"
        Me.m_settingsSplitter.Size = New System.Drawing.Size(8, 374)
        Me.m_settingsSplitter.TabIndex = 1
        Me.m_settingsSplitter.TabStop = False
        '
        'm_renderArea
        '
        Me.m_renderArea.Controls.Add(Me.m_renderTarget)
        Me.m_renderArea.Controls.Add(Me.m_renderControl)
        Me.m_renderArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_renderArea.Location = New System.Drawing.Point(256, 0)
        Me.m_renderArea.Name = "m_renderArea"
        Me.m_renderArea.Size = New System.Drawing.Size(336, 374)
        Me.m_renderArea.TabIndex = 2
        '
        'm_renderTarget
        '
        Me.m_renderTarget.BackColor = System.Drawing.SystemColors.Window
        Me.m_renderTarget.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_renderTarget.Location = New System.Drawing.Point(0, 0)
        Me.m_renderTarget.Name = "m_renderTarget"
        Me.m_renderTarget.Size = New System.Drawing.Size(336, 350)
        Me.m_renderTarget.TabIndex = 1
        Me.m_renderTarget.TabStop = False
        '
        'm_renderControl
        '
        Me.m_renderControl.Controls.Add(Me.m_progress)
        Me.m_renderControl.Controls.Add(Me.m_cmdRedraw)
        Me.m_renderControl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.m_renderControl.Location = New System.Drawing.Point(0, 350)
        Me.m_renderControl.Name = "m_renderControl"
        Me.m_renderControl.Size = New System.Drawing.Size(336, 24)
        Me.m_renderControl.TabIndex = 0
        '
        'm_progress
        '
        Me.m_progress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_progress.Location = New System.Drawing.Point(0, 0)
        Me.m_progress.Name = "m_progress"
        Me.m_progress.Size = New System.Drawing.Size(224, 24)
        Me.m_progress.TabIndex = 1
        '
        'm_cmdRedraw
        '
        Me.m_cmdRedraw.Dock = System.Windows.Forms.DockStyle.Right
        Me.m_cmdRedraw.Location = New System.Drawing.Point(224, 0)
        Me.m_cmdRedraw.Name = "m_cmdRedraw"
        Me.m_cmdRedraw.Size = New System.Drawing.Size(112, 24)
        Me.m_cmdRedraw.TabIndex = 0
        Me.m_cmdRedraw.Text = "&Redraw"
        '
        'm_errProvider
        '
        Me.m_errProvider.ContainerControl = Me
        Me.m_errProvider.Icon = CType(resources.GetObject("m_errProvider.Icon"), System.Drawing.Icon)
        '
        'MainWindow2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 374)
        Me.Controls.Add(Me.m_renderArea)
        Me.Controls.Add(Me.m_settingsSplitter)
        Me.Controls.Add(Me.m_settingsPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "MainWindow2"
        Me.Text = "3D Display"
        Me.m_settingsPanel.ResumeLayout(False)
        Me.m_filePanel.ResumeLayout(False)
        Me.m_displayPanel.ResumeLayout(False)
        Me.m_pointsFilePanel.ResumeLayout(False)
        Me.m_viewPanel.ResumeLayout(False)
        Me.m_lightingPanel.ResumeLayout(False)
        Me.m_coloringPanel.ResumeLayout(False)
        Me.m_colorSchemeFilePanel.ResumeLayout(False)
        Me.m_colorSchemeSingleColorPanel.ResumeLayout(False)
        Me.m_colorSchemeColorListPanel.ResumeLayout(False)
        Me.m_texturePanel.ResumeLayout(False)
        Me.m_redrawPanel.ResumeLayout(False)
        Me.m_renderArea.ResumeLayout(False)
        Me.m_renderControl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
