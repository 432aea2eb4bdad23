Partial Class EditorForm
    Inherits System.Windows.Forms.Form

#Region " Vom Windows Form Designer generierter Code "

    Friend WithEvents C1CommandEditInvertSelection As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink27 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandEditSelectAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandEditToFront As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink26 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandEditDelete As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink25 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandEditPaste As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink24 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandEditCopy As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink23 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandEditCut As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink29 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandFileQuit As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink22 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandFilePrint As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink21 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandEditToBack As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandFilePreferences As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink20 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink30 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandFilePrintPreview As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandFileExportAsImage As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandToolsElement As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink19 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandFileExportAsPDF As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink18 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandFileExportAsCSD As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink17 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink31 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandToolsSumPoint As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandFileExport As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink32 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink16 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandToolsBranchPoint As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink33 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandFileImport As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandToolsInput As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink15 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink34 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandToolsOutput As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandFileSaveAs As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink35 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandToolsPath As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink14 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink36 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandToolsShowGrid As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandFileSave As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink37 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandToolsSnapToGrid As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink13 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandSimulatorStart As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandHelpContent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandFileOpen As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink38 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink12 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink28 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandHelpAbout As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandFileNew As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink39 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink11 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink40 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink41 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandMenuHelp As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1ToolBar2 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandLink10 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink42 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink43 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink9 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink44 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandMenuSimulator As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink45 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink46 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink8 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink47 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink7 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ToolBar3 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandLink48 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandMenuTools As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink49 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink6 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink50 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink51 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink52 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink53 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ToolBar4 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandLink54 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ToolBar5 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandMenuEdit As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink55 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents C1CommandMenuFile As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents StartupShieldTimer As System.Windows.Forms.Timer
    Friend WithEvents RtEditorControl1 As RTEditorControl
    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ToolBar1 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandLink56 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandDock1 As C1.Win.C1Command.C1CommandDock
    Friend WithEvents C1CommandLink57 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents C1MainMenu1 As C1.Win.C1Command.C1MainMenu
    Friend WithEvents C1CommandRTTextBox As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink60 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandRTMultiplier As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink61 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandRTDivider As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink62 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandFilePageSetup As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink59 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandRTPictureBox As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink58 As C1.Win.C1Command.C1CommandLink

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EditorForm))
        Me.C1MainMenu1 = New C1.Win.C1Command.C1MainMenu
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandMenuFile = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileNew = New C1.Win.C1Command.C1Command
        Me.C1CommandLink12 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileOpen = New C1.Win.C1Command.C1Command
        Me.C1CommandLink13 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileSave = New C1.Win.C1Command.C1Command
        Me.C1CommandLink14 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileSaveAs = New C1.Win.C1Command.C1Command
        Me.C1CommandLink15 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileImport = New C1.Win.C1Command.C1Command
        Me.C1CommandLink16 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileExport = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink17 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileExportAsCSD = New C1.Win.C1Command.C1Command
        Me.C1CommandLink18 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileExportAsPDF = New C1.Win.C1Command.C1Command
        Me.C1CommandLink30 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileExportAsImage = New C1.Win.C1Command.C1Command
        Me.C1CommandLink20 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFilePreferences = New C1.Win.C1Command.C1Command
        Me.C1CommandLink19 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFilePrintPreview = New C1.Win.C1Command.C1Command
        Me.C1CommandLink21 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFilePrint = New C1.Win.C1Command.C1Command
        Me.C1CommandLink22 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFileQuit = New C1.Win.C1Command.C1Command
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandMenuEdit = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditCut = New C1.Win.C1Command.C1Command
        Me.C1CommandLink23 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditCopy = New C1.Win.C1Command.C1Command
        Me.C1CommandLink24 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditPaste = New C1.Win.C1Command.C1Command
        Me.C1CommandLink25 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditDelete = New C1.Win.C1Command.C1Command
        Me.C1CommandLink26 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditSelectAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink27 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditInvertSelection = New C1.Win.C1Command.C1Command
        Me.C1CommandLink28 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditToFront = New C1.Win.C1Command.C1Command
        Me.C1CommandLink29 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandEditToBack = New C1.Win.C1Command.C1Command
        Me.C1CommandLink6 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandMenuTools = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink7 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsElement = New C1.Win.C1Command.C1Command
        Me.C1CommandLink31 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsSumPoint = New C1.Win.C1Command.C1Command
        Me.C1CommandLink32 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsBranchPoint = New C1.Win.C1Command.C1Command
        Me.C1CommandLink33 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsInput = New C1.Win.C1Command.C1Command
        Me.C1CommandLink34 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsOutput = New C1.Win.C1Command.C1Command
        Me.C1CommandLink35 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsPath = New C1.Win.C1Command.C1Command
        Me.C1CommandLink56 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandRTPictureBox = New C1.Win.C1Command.C1Command
        Me.C1CommandLink57 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandRTTextBox = New C1.Win.C1Command.C1Command
        Me.C1CommandLink60 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandRTMultiplier = New C1.Win.C1Command.C1Command
        Me.C1CommandLink61 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandRTDivider = New C1.Win.C1Command.C1Command
        Me.C1CommandLink62 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandFilePageSetup = New C1.Win.C1Command.C1Command
        Me.C1CommandLink36 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsShowGrid = New C1.Win.C1Command.C1Command
        Me.C1CommandLink37 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToolsSnapToGrid = New C1.Win.C1Command.C1Command
        Me.C1CommandLink8 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandMenuSimulator = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink9 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandSimulatorStart = New C1.Win.C1Command.C1Command
        Me.C1CommandLink10 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandMenuHelp = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink11 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandHelpContent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink38 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandHelpAbout = New C1.Win.C1Command.C1Command
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder
        Me.C1CommandDock1 = New C1.Win.C1Command.C1CommandDock
        Me.C1ToolBar5 = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandLink55 = New C1.Win.C1Command.C1CommandLink
        Me.C1ToolBar4 = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandLink54 = New C1.Win.C1Command.C1CommandLink
        Me.C1ToolBar3 = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandLink48 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink49 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink50 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink51 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink52 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink53 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink58 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink59 = New C1.Win.C1Command.C1CommandLink
        Me.C1ToolBar2 = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandLink42 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink43 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink44 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink45 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink46 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink47 = New C1.Win.C1Command.C1CommandLink
        Me.C1ToolBar1 = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink39 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink40 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink41 = New C1.Win.C1Command.C1CommandLink
        Me.RtEditorControl1 = New RegelungstechnikEditor.RTEditorControl
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.StartupShieldTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1CommandDock1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1CommandDock1.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1MainMenu1
        '
        Me.C1MainMenu1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink1, Me.C1CommandLink4, Me.C1CommandLink6, Me.C1CommandLink8, Me.C1CommandLink10})
        Me.C1MainMenu1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.C1MainMenu1.Name = "C1MainMenu1"
        Me.C1MainMenu1.Size = New System.Drawing.Size(696, 19)
        Me.C1MainMenu1.Text = "C1MainMenu1"
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.C1CommandMenuFile
        '
        'C1CommandMenuFile
        '
        Me.C1CommandMenuFile.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink3, Me.C1CommandLink12, Me.C1CommandLink13, Me.C1CommandLink14, Me.C1CommandLink15, Me.C1CommandLink16, Me.C1CommandLink20, Me.C1CommandLink19, Me.C1CommandLink62, Me.C1CommandLink21, Me.C1CommandLink22})
        Me.C1CommandMenuFile.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.C1CommandMenuFile.Name = "C1CommandMenuFile"
        Me.C1CommandMenuFile.Text = "Datei"
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.C1CommandFileNew
        '
        'C1CommandFileNew
        '
        Me.C1CommandFileNew.Image = CType(resources.GetObject("C1CommandFileNew.Image"), System.Drawing.Image)
        Me.C1CommandFileNew.Name = "C1CommandFileNew"
        Me.C1CommandFileNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.C1CommandFileNew.Text = "Neu..."
        '
        'C1CommandLink12
        '
        Me.C1CommandLink12.Command = Me.C1CommandFileOpen
        '
        'C1CommandFileOpen
        '
        Me.C1CommandFileOpen.Image = CType(resources.GetObject("C1CommandFileOpen.Image"), System.Drawing.Image)
        Me.C1CommandFileOpen.Name = "C1CommandFileOpen"
        Me.C1CommandFileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.C1CommandFileOpen.Text = "Öffnen..."
        '
        'C1CommandLink13
        '
        Me.C1CommandLink13.Command = Me.C1CommandFileSave
        Me.C1CommandLink13.Delimiter = True
        '
        'C1CommandFileSave
        '
        Me.C1CommandFileSave.Image = CType(resources.GetObject("C1CommandFileSave.Image"), System.Drawing.Image)
        Me.C1CommandFileSave.Name = "C1CommandFileSave"
        Me.C1CommandFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.C1CommandFileSave.Text = "Speichern"
        '
        'C1CommandLink14
        '
        Me.C1CommandLink14.Command = Me.C1CommandFileSaveAs
        '
        'C1CommandFileSaveAs
        '
        Me.C1CommandFileSaveAs.Image = CType(resources.GetObject("C1CommandFileSaveAs.Image"), System.Drawing.Image)
        Me.C1CommandFileSaveAs.Name = "C1CommandFileSaveAs"
        Me.C1CommandFileSaveAs.Text = "Speichern unter..."
        '
        'C1CommandLink15
        '
        Me.C1CommandLink15.Command = Me.C1CommandFileImport
        Me.C1CommandLink15.Delimiter = True
        '
        'C1CommandFileImport
        '
        Me.C1CommandFileImport.Image = CType(resources.GetObject("C1CommandFileImport.Image"), System.Drawing.Image)
        Me.C1CommandFileImport.Name = "C1CommandFileImport"
        Me.C1CommandFileImport.Text = "Importieren..."
        '
        'C1CommandLink16
        '
        Me.C1CommandLink16.Command = Me.C1CommandFileExport
        '
        'C1CommandFileExport
        '
        Me.C1CommandFileExport.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink17, Me.C1CommandLink18, Me.C1CommandLink30})
        Me.C1CommandFileExport.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.C1CommandFileExport.Image = CType(resources.GetObject("C1CommandFileExport.Image"), System.Drawing.Image)
        Me.C1CommandFileExport.Name = "C1CommandFileExport"
        Me.C1CommandFileExport.Text = "Exportieren"
        '
        'C1CommandLink17
        '
        Me.C1CommandLink17.Command = Me.C1CommandFileExportAsCSD
        '
        'C1CommandFileExportAsCSD
        '
        Me.C1CommandFileExportAsCSD.Image = CType(resources.GetObject("C1CommandFileExportAsCSD.Image"), System.Drawing.Image)
        Me.C1CommandFileExportAsCSD.Name = "C1CommandFileExportAsCSD"
        Me.C1CommandFileExportAsCSD.Text = "CSD"
        '
        'C1CommandLink18
        '
        Me.C1CommandLink18.Command = Me.C1CommandFileExportAsPDF
        '
        'C1CommandFileExportAsPDF
        '
        Me.C1CommandFileExportAsPDF.Image = CType(resources.GetObject("C1CommandFileExportAsPDF.Image"), System.Drawing.Image)
        Me.C1CommandFileExportAsPDF.Name = "C1CommandFileExportAsPDF"
        Me.C1CommandFileExportAsPDF.Text = "PDF"
        '
        'C1CommandLink30
        '
        Me.C1CommandLink30.Command = Me.C1CommandFileExportAsImage
        Me.C1CommandLink30.Delimiter = True
        '
        'C1CommandFileExportAsImage
        '
        Me.C1CommandFileExportAsImage.Name = "C1CommandFileExportAsImage"
        Me.C1CommandFileExportAsImage.Text = "Als Bild..."
        '
        'C1CommandLink20
        '
        Me.C1CommandLink20.Command = Me.C1CommandFilePreferences
        Me.C1CommandLink20.Delimiter = True
        '
        'C1CommandFilePreferences
        '
        Me.C1CommandFilePreferences.Image = CType(resources.GetObject("C1CommandFilePreferences.Image"), System.Drawing.Image)
        Me.C1CommandFilePreferences.Name = "C1CommandFilePreferences"
        Me.C1CommandFilePreferences.Text = "Einstellungen..."
        '
        'C1CommandLink19
        '
        Me.C1CommandLink19.Command = Me.C1CommandFilePrintPreview
        Me.C1CommandLink19.Delimiter = True
        '
        'C1CommandFilePrintPreview
        '
        Me.C1CommandFilePrintPreview.Image = CType(resources.GetObject("C1CommandFilePrintPreview.Image"), System.Drawing.Image)
        Me.C1CommandFilePrintPreview.Name = "C1CommandFilePrintPreview"
        Me.C1CommandFilePrintPreview.Text = "Druckvorschau..."
        '
        'C1CommandLink21
        '
        Me.C1CommandLink21.Command = Me.C1CommandFilePrint
        '
        'C1CommandFilePrint
        '
        Me.C1CommandFilePrint.Image = CType(resources.GetObject("C1CommandFilePrint.Image"), System.Drawing.Image)
        Me.C1CommandFilePrint.Name = "C1CommandFilePrint"
        Me.C1CommandFilePrint.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.C1CommandFilePrint.Text = "Drucken..."
        '
        'C1CommandLink22
        '
        Me.C1CommandLink22.Command = Me.C1CommandFileQuit
        Me.C1CommandLink22.Delimiter = True
        '
        'C1CommandFileQuit
        '
        Me.C1CommandFileQuit.Name = "C1CommandFileQuit"
        Me.C1CommandFileQuit.Text = "Beenden"
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.C1CommandMenuEdit
        '
        'C1CommandMenuEdit
        '
        Me.C1CommandMenuEdit.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink5, Me.C1CommandLink23, Me.C1CommandLink24, Me.C1CommandLink25, Me.C1CommandLink26, Me.C1CommandLink27, Me.C1CommandLink28, Me.C1CommandLink29})
        Me.C1CommandMenuEdit.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.C1CommandMenuEdit.Name = "C1CommandMenuEdit"
        Me.C1CommandMenuEdit.Text = "Bearbeiten"
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.C1CommandEditCut
        '
        'C1CommandEditCut
        '
        Me.C1CommandEditCut.Image = CType(resources.GetObject("C1CommandEditCut.Image"), System.Drawing.Image)
        Me.C1CommandEditCut.Name = "C1CommandEditCut"
        Me.C1CommandEditCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
        Me.C1CommandEditCut.Text = "Ausschneiden"
        '
        'C1CommandLink23
        '
        Me.C1CommandLink23.Command = Me.C1CommandEditCopy
        '
        'C1CommandEditCopy
        '
        Me.C1CommandEditCopy.Image = CType(resources.GetObject("C1CommandEditCopy.Image"), System.Drawing.Image)
        Me.C1CommandEditCopy.Name = "C1CommandEditCopy"
        Me.C1CommandEditCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.C1CommandEditCopy.Text = "Kopieren"
        '
        'C1CommandLink24
        '
        Me.C1CommandLink24.Command = Me.C1CommandEditPaste
        '
        'C1CommandEditPaste
        '
        Me.C1CommandEditPaste.Image = CType(resources.GetObject("C1CommandEditPaste.Image"), System.Drawing.Image)
        Me.C1CommandEditPaste.Name = "C1CommandEditPaste"
        Me.C1CommandEditPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.C1CommandEditPaste.Text = "Einfügen"
        '
        'C1CommandLink25
        '
        Me.C1CommandLink25.Command = Me.C1CommandEditDelete
        Me.C1CommandLink25.Delimiter = True
        '
        'C1CommandEditDelete
        '
        Me.C1CommandEditDelete.Image = CType(resources.GetObject("C1CommandEditDelete.Image"), System.Drawing.Image)
        Me.C1CommandEditDelete.Name = "C1CommandEditDelete"
        Me.C1CommandEditDelete.Text = "Löschen"
        '
        'C1CommandLink26
        '
        Me.C1CommandLink26.Command = Me.C1CommandEditSelectAll
        Me.C1CommandLink26.Delimiter = True
        '
        'C1CommandEditSelectAll
        '
        Me.C1CommandEditSelectAll.Name = "C1CommandEditSelectAll"
        Me.C1CommandEditSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.C1CommandEditSelectAll.Text = "Alles auswählen"
        '
        'C1CommandLink27
        '
        Me.C1CommandLink27.Command = Me.C1CommandEditInvertSelection
        '
        'C1CommandEditInvertSelection
        '
        Me.C1CommandEditInvertSelection.Name = "C1CommandEditInvertSelection"
        Me.C1CommandEditInvertSelection.Text = "Auswahl invertieren"
        '
        'C1CommandLink28
        '
        Me.C1CommandLink28.Command = Me.C1CommandEditToFront
        Me.C1CommandLink28.Delimiter = True
        '
        'C1CommandEditToFront
        '
        Me.C1CommandEditToFront.Image = CType(resources.GetObject("C1CommandEditToFront.Image"), System.Drawing.Image)
        Me.C1CommandEditToFront.Name = "C1CommandEditToFront"
        Me.C1CommandEditToFront.Text = "In den Vordergrund"
        '
        'C1CommandLink29
        '
        Me.C1CommandLink29.Command = Me.C1CommandEditToBack
        '
        'C1CommandEditToBack
        '
        Me.C1CommandEditToBack.Image = CType(resources.GetObject("C1CommandEditToBack.Image"), System.Drawing.Image)
        Me.C1CommandEditToBack.Name = "C1CommandEditToBack"
        Me.C1CommandEditToBack.Text = "In den Hintergrund"
        '
        'C1CommandLink6
        '
        Me.C1CommandLink6.Command = Me.C1CommandMenuTools
        '
        'C1CommandMenuTools
        '
        Me.C1CommandMenuTools.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink7, Me.C1CommandLink31, Me.C1CommandLink32, Me.C1CommandLink33, Me.C1CommandLink34, Me.C1CommandLink35, Me.C1CommandLink56, Me.C1CommandLink57, Me.C1CommandLink60, Me.C1CommandLink61, Me.C1CommandLink36, Me.C1CommandLink37})
        Me.C1CommandMenuTools.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.C1CommandMenuTools.Name = "C1CommandMenuTools"
        Me.C1CommandMenuTools.Text = "Werkzeuge"
        '
        'C1CommandLink7
        '
        Me.C1CommandLink7.Command = Me.C1CommandToolsElement
        '
        'C1CommandToolsElement
        '
        Me.C1CommandToolsElement.Image = CType(resources.GetObject("C1CommandToolsElement.Image"), System.Drawing.Image)
        Me.C1CommandToolsElement.Name = "C1CommandToolsElement"
        Me.C1CommandToolsElement.Text = "Block"
        '
        'C1CommandLink31
        '
        Me.C1CommandLink31.Command = Me.C1CommandToolsSumPoint
        Me.C1CommandLink31.Delimiter = True
        '
        'C1CommandToolsSumPoint
        '
        Me.C1CommandToolsSumPoint.Image = CType(resources.GetObject("C1CommandToolsSumPoint.Image"), System.Drawing.Image)
        Me.C1CommandToolsSumPoint.Name = "C1CommandToolsSumPoint"
        Me.C1CommandToolsSumPoint.Text = "Summierungspunkt"
        '
        'C1CommandLink32
        '
        Me.C1CommandLink32.Command = Me.C1CommandToolsBranchPoint
        '
        'C1CommandToolsBranchPoint
        '
        Me.C1CommandToolsBranchPoint.Image = CType(resources.GetObject("C1CommandToolsBranchPoint.Image"), System.Drawing.Image)
        Me.C1CommandToolsBranchPoint.Name = "C1CommandToolsBranchPoint"
        Me.C1CommandToolsBranchPoint.Text = "Verzweigungspunkt"
        '
        'C1CommandLink33
        '
        Me.C1CommandLink33.Command = Me.C1CommandToolsInput
        Me.C1CommandLink33.Delimiter = True
        '
        'C1CommandToolsInput
        '
        Me.C1CommandToolsInput.Image = CType(resources.GetObject("C1CommandToolsInput.Image"), System.Drawing.Image)
        Me.C1CommandToolsInput.Name = "C1CommandToolsInput"
        Me.C1CommandToolsInput.Text = "Eingabesignal"
        '
        'C1CommandLink34
        '
        Me.C1CommandLink34.Command = Me.C1CommandToolsOutput
        '
        'C1CommandToolsOutput
        '
        Me.C1CommandToolsOutput.Image = CType(resources.GetObject("C1CommandToolsOutput.Image"), System.Drawing.Image)
        Me.C1CommandToolsOutput.Name = "C1CommandToolsOutput"
        Me.C1CommandToolsOutput.Text = "Ausgabemonitor"
        '
        'C1CommandLink35
        '
        Me.C1CommandLink35.Command = Me.C1CommandToolsPath
        Me.C1CommandLink35.Delimiter = True
        '
        'C1CommandToolsPath
        '
        Me.C1CommandToolsPath.Image = CType(resources.GetObject("C1CommandToolsPath.Image"), System.Drawing.Image)
        Me.C1CommandToolsPath.Name = "C1CommandToolsPath"
        Me.C1CommandToolsPath.Text = "Verbindung"
        '
        'C1CommandLink56
        '
        Me.C1CommandLink56.Command = Me.C1CommandRTPictureBox
        Me.C1CommandLink56.Delimiter = True
        '
        'C1CommandRTPictureBox
        '
        Me.C1CommandRTPictureBox.Image = CType(resources.GetObject("C1CommandRTPictureBox.Image"), System.Drawing.Image)
        Me.C1CommandRTPictureBox.Name = "C1CommandRTPictureBox"
        Me.C1CommandRTPictureBox.Text = "Bild"
        '
        'C1CommandLink57
        '
        Me.C1CommandLink57.Command = Me.C1CommandRTTextBox
        '
        'C1CommandRTTextBox
        '
        Me.C1CommandRTTextBox.Image = CType(resources.GetObject("C1CommandRTTextBox.Image"), System.Drawing.Image)
        Me.C1CommandRTTextBox.Name = "C1CommandRTTextBox"
        Me.C1CommandRTTextBox.Text = "Text"
        '
        'C1CommandLink60
        '
        Me.C1CommandLink60.Command = Me.C1CommandRTMultiplier
        '
        'C1CommandRTMultiplier
        '
        Me.C1CommandRTMultiplier.Name = "C1CommandRTMultiplier"
        Me.C1CommandRTMultiplier.Text = "Multiplizierer"
        '
        'C1CommandLink61
        '
        Me.C1CommandLink61.Command = Me.C1CommandRTDivider
        '
        'C1CommandRTDivider
        '
        Me.C1CommandRTDivider.Name = "C1CommandRTDivider"
        Me.C1CommandRTDivider.Text = "Dividierer"
        '
        'C1CommandLink62
        '
        Me.C1CommandLink62.Command = Me.C1CommandFilePageSetup
        '
        'C1CommandFilePageSetup
        '
        Me.C1CommandFilePageSetup.Name = "C1CommandFilePageSetup"
        Me.C1CommandFilePageSetup.Text = "Seite einrichten..."
        '
        'C1CommandLink36
        '
        Me.C1CommandLink36.Command = Me.C1CommandToolsShowGrid
        Me.C1CommandLink36.Delimiter = True
        '
        'C1CommandToolsShowGrid
        '
        Me.C1CommandToolsShowGrid.Image = CType(resources.GetObject("C1CommandToolsShowGrid.Image"), System.Drawing.Image)
        Me.C1CommandToolsShowGrid.Name = "C1CommandToolsShowGrid"
        Me.C1CommandToolsShowGrid.Text = "Gitternetz anzeigen"
        '
        'C1CommandLink37
        '
        Me.C1CommandLink37.Command = Me.C1CommandToolsSnapToGrid
        '
        'C1CommandToolsSnapToGrid
        '
        Me.C1CommandToolsSnapToGrid.Image = CType(resources.GetObject("C1CommandToolsSnapToGrid.Image"), System.Drawing.Image)
        Me.C1CommandToolsSnapToGrid.Name = "C1CommandToolsSnapToGrid"
        Me.C1CommandToolsSnapToGrid.Text = "Am Gitternetz ausrichten"
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.C1CommandMenuSimulator
        '
        'C1CommandMenuSimulator
        '
        Me.C1CommandMenuSimulator.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink9})
        Me.C1CommandMenuSimulator.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.C1CommandMenuSimulator.Name = "C1CommandMenuSimulator"
        Me.C1CommandMenuSimulator.Text = "Simulator"
        '
        'C1CommandLink9
        '
        Me.C1CommandLink9.Command = Me.C1CommandSimulatorStart
        '
        'C1CommandSimulatorStart
        '
        Me.C1CommandSimulatorStart.Image = CType(resources.GetObject("C1CommandSimulatorStart.Image"), System.Drawing.Image)
        Me.C1CommandSimulatorStart.Name = "C1CommandSimulatorStart"
        Me.C1CommandSimulatorStart.Text = "Simulation starten..."
        '
        'C1CommandLink10
        '
        Me.C1CommandLink10.Command = Me.C1CommandMenuHelp
        '
        'C1CommandMenuHelp
        '
        Me.C1CommandMenuHelp.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink11, Me.C1CommandLink38})
        Me.C1CommandMenuHelp.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.C1CommandMenuHelp.Name = "C1CommandMenuHelp"
        Me.C1CommandMenuHelp.Text = "Hilfe"
        '
        'C1CommandLink11
        '
        Me.C1CommandLink11.Command = Me.C1CommandHelpContent
        '
        'C1CommandHelpContent
        '
        Me.C1CommandHelpContent.Image = CType(resources.GetObject("C1CommandHelpContent.Image"), System.Drawing.Image)
        Me.C1CommandHelpContent.Name = "C1CommandHelpContent"
        Me.C1CommandHelpContent.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.C1CommandHelpContent.Text = "Inhalt..."
        '
        'C1CommandLink38
        '
        Me.C1CommandLink38.Command = Me.C1CommandHelpAbout
        Me.C1CommandLink38.Delimiter = True
        '
        'C1CommandHelpAbout
        '
        Me.C1CommandHelpAbout.Image = CType(resources.GetObject("C1CommandHelpAbout.Image"), System.Drawing.Image)
        Me.C1CommandHelpAbout.Name = "C1CommandHelpAbout"
        Me.C1CommandHelpAbout.Text = "Über..."
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandMenuFile)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandMenuEdit)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandMenuTools)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandMenuSimulator)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandMenuHelp)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileNew)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileOpen)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileSave)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileSaveAs)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileImport)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileExport)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileExportAsCSD)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileExportAsPDF)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFilePrintPreview)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFilePreferences)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFilePrint)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileQuit)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditCut)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditCopy)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditPaste)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditDelete)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditSelectAll)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditInvertSelection)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditToFront)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandEditToBack)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFileExportAsImage)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsElement)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsSumPoint)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsBranchPoint)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsInput)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsOutput)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsPath)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsShowGrid)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandToolsSnapToGrid)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandSimulatorStart)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandHelpContent)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandHelpAbout)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRTTextBox)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRTMultiplier)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRTDivider)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandFilePageSetup)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRTPictureBox)
        Me.C1CommandHolder1.LookAndFeel = C1.Win.C1Command.LookAndFeelEnum.Office2003
        Me.C1CommandHolder1.Owner = Me
        '
        'C1CommandDock1
        '
        Me.C1CommandDock1.Controls.Add(Me.C1ToolBar5)
        Me.C1CommandDock1.Controls.Add(Me.C1ToolBar4)
        Me.C1CommandDock1.Controls.Add(Me.C1ToolBar3)
        Me.C1CommandDock1.Controls.Add(Me.C1ToolBar2)
        Me.C1CommandDock1.Controls.Add(Me.C1ToolBar1)
        Me.C1CommandDock1.Id = 1
        Me.C1CommandDock1.Location = New System.Drawing.Point(0, 19)
        Me.C1CommandDock1.Name = "C1CommandDock1"
        Me.C1CommandDock1.Size = New System.Drawing.Size(696, 24)
        '
        'C1ToolBar5
        '
        Me.C1ToolBar5.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink55})
        Me.C1ToolBar5.Location = New System.Drawing.Point(518, 0)
        Me.C1ToolBar5.Name = "C1ToolBar5"
        Me.C1ToolBar5.Size = New System.Drawing.Size(29, 24)
        Me.C1ToolBar5.Text = "Hilfe"
        '
        'C1CommandLink55
        '
        Me.C1CommandLink55.Command = Me.C1CommandHelpContent
        '
        'C1ToolBar4
        '
        Me.C1ToolBar4.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink54})
        Me.C1ToolBar4.Location = New System.Drawing.Point(487, 0)
        Me.C1ToolBar4.Name = "C1ToolBar4"
        Me.C1ToolBar4.Size = New System.Drawing.Size(29, 24)
        Me.C1ToolBar4.Text = "Simulator"
        '
        'C1CommandLink54
        '
        Me.C1CommandLink54.Command = Me.C1CommandSimulatorStart
        '
        'C1ToolBar3
        '
        Me.C1ToolBar3.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink48, Me.C1CommandLink49, Me.C1CommandLink50, Me.C1CommandLink51, Me.C1CommandLink52, Me.C1CommandLink53, Me.C1CommandLink58, Me.C1CommandLink59})
        Me.C1ToolBar3.Location = New System.Drawing.Point(274, 0)
        Me.C1ToolBar3.Name = "C1ToolBar3"
        Me.C1ToolBar3.Size = New System.Drawing.Size(209, 24)
        Me.C1ToolBar3.Text = "Werkzeuge"
        '
        'C1CommandLink48
        '
        Me.C1CommandLink48.Command = Me.C1CommandToolsElement
        '
        'C1CommandLink49
        '
        Me.C1CommandLink49.Command = Me.C1CommandToolsSumPoint
        Me.C1CommandLink49.Delimiter = True
        '
        'C1CommandLink50
        '
        Me.C1CommandLink50.Command = Me.C1CommandToolsBranchPoint
        '
        'C1CommandLink51
        '
        Me.C1CommandLink51.Command = Me.C1CommandToolsInput
        Me.C1CommandLink51.Delimiter = True
        '
        'C1CommandLink52
        '
        Me.C1CommandLink52.Command = Me.C1CommandToolsOutput
        '
        'C1CommandLink53
        '
        Me.C1CommandLink53.Command = Me.C1CommandToolsPath
        Me.C1CommandLink53.Delimiter = True
        '
        'C1CommandLink58
        '
        Me.C1CommandLink58.Command = Me.C1CommandRTPictureBox
        Me.C1CommandLink58.Delimiter = True
        '
        'C1CommandLink59
        '
        Me.C1CommandLink59.Command = Me.C1CommandRTTextBox
        '
        'C1ToolBar2
        '
        Me.C1ToolBar2.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink42, Me.C1CommandLink43, Me.C1CommandLink44, Me.C1CommandLink45, Me.C1CommandLink46, Me.C1CommandLink47})
        Me.C1ToolBar2.Location = New System.Drawing.Point(119, 0)
        Me.C1ToolBar2.Name = "C1ToolBar2"
        Me.C1ToolBar2.Size = New System.Drawing.Size(155, 24)
        Me.C1ToolBar2.Text = "Bearbeiten"
        '
        'C1CommandLink42
        '
        Me.C1CommandLink42.Command = Me.C1CommandEditCut
        '
        'C1CommandLink43
        '
        Me.C1CommandLink43.Command = Me.C1CommandEditCopy
        '
        'C1CommandLink44
        '
        Me.C1CommandLink44.Command = Me.C1CommandEditPaste
        '
        'C1CommandLink45
        '
        Me.C1CommandLink45.Command = Me.C1CommandEditDelete
        Me.C1CommandLink45.Delimiter = True
        '
        'C1CommandLink46
        '
        Me.C1CommandLink46.Command = Me.C1CommandEditToFront
        Me.C1CommandLink46.Delimiter = True
        '
        'C1CommandLink47
        '
        Me.C1CommandLink47.Command = Me.C1CommandEditToBack
        '
        'C1ToolBar1
        '
        Me.C1ToolBar1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink2, Me.C1CommandLink39, Me.C1CommandLink40, Me.C1CommandLink41})
        Me.C1ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.C1ToolBar1.Name = "C1ToolBar1"
        Me.C1ToolBar1.Size = New System.Drawing.Size(107, 24)
        Me.C1ToolBar1.Text = "Datei"
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.C1CommandFileNew
        '
        'C1CommandLink39
        '
        Me.C1CommandLink39.Command = Me.C1CommandFileOpen
        '
        'C1CommandLink40
        '
        Me.C1CommandLink40.Command = Me.C1CommandFileSave
        Me.C1CommandLink40.Delimiter = True
        '
        'C1CommandLink41
        '
        Me.C1CommandLink41.Command = Me.C1CommandFilePrintPreview
        Me.C1CommandLink41.Delimiter = True
        '
        'RtEditorControl1
        '
        Me.RtEditorControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RtEditorControl1.Equations = Nothing
        Me.RtEditorControl1.Location = New System.Drawing.Point(0, 43)
        Me.RtEditorControl1.LoopType = RegelungstechnikEditor.RTLoopType.CLOSED
        Me.RtEditorControl1.MathKernel = Nothing
        Me.RtEditorControl1.MathKernelLink = Nothing
        Me.RtEditorControl1.Name = "RtEditorControl1"
        Me.RtEditorControl1.PrefProperties = Nothing
        Me.RtEditorControl1.SimulatorProgress = Nothing
        Me.RtEditorControl1.Size = New System.Drawing.Size(696, 426)
        Me.RtEditorControl1.TabIndex = 3
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "doc\red.chm"
        '
        'StartupShieldTimer
        '
        Me.StartupShieldTimer.Interval = 5000
        '
        'EditorForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(696, 469)
        Me.Controls.Add(Me.RtEditorControl1)
        Me.Controls.Add(Me.C1CommandDock1)
        Me.Controls.Add(Me.C1MainMenu1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EditorForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Neuer Regelkreis"
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1CommandDock1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1CommandDock1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
