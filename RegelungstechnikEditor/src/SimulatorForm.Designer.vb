Partial Class SimulatorForm
    Inherits System.Windows.Forms.Form

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabPageResponse As System.Windows.Forms.TabPage
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents C1CommandResponseFunction As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandQuasiInputFunction As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandInputFunction As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandDisturbanceTransferFunction As C1.Win.C1Command.C1Command
    Friend WithEvents PanelBodeTop As System.Windows.Forms.Panel
    Friend WithEvents FunctionControlBode As BodeFunctionControl
    Friend WithEvents PanelRootLocusTop As System.Windows.Forms.Panel
    Friend WithEvents FunctionControlRootLocus As RootLocusFunctionControl
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents ControlPanel As System.Windows.Forms.Panel
    Friend WithEvents RtPropertyControl1 As RegelungstechnikEditor.RTPropertyControl
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents RtPreviewControl1 As RegelungstechnikEditor.RTPreviewControl
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents ImageListTabIcons As System.Windows.Forms.ImageList
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents PanelFormulaTop As System.Windows.Forms.Panel
    Friend WithEvents TabPageNyquist As System.Windows.Forms.TabPage
    Friend WithEvents FormulaControl1 As RegelungstechnikEditor.FormulaControl
    Friend WithEvents TabPageBode As System.Windows.Forms.TabPage
    Friend WithEvents TabPageRootLocus As System.Windows.Forms.TabPage
    Friend WithEvents TabPageFormula As System.Windows.Forms.TabPage
    Friend WithEvents PanelResponseTop As System.Windows.Forms.Panel
    Friend WithEvents C1CommandRootLocusContourPhase As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandRootLocusContourAmplitude As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandBodeAmplitude As C1.Win.C1Command.C1Command
    Friend WithEvents FunctionControlResponse As RegelungstechnikEditor.FunctionControl
    Friend WithEvents PanelNyquistTop As System.Windows.Forms.Panel
    Friend WithEvents C1CommandRootLocus3DPhase As C1.Win.C1Command.C1Command
    Friend WithEvents FunctionControlNyquist As RegelungstechnikEditor.ParametricFunctionControl
    Friend WithEvents C1CommandRootLocus3DAmplitude As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandRootLocus As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandBodeBoth As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandBodePhase As C1.Win.C1Command.C1Command

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Sie kann mit dem Windows Form-Designer verändert werden.  
    'Das Verändern mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SimulatorForm))
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.ControlPanel = New System.Windows.Forms.Panel
        Me.RtPropertyControl1 = New RegelungstechnikEditor.RTPropertyControl
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.RtPreviewControl1 = New RegelungstechnikEditor.RTPreviewControl
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageResponse = New System.Windows.Forms.TabPage
        Me.FunctionControlResponse = New RegelungstechnikEditor.FunctionControl
        Me.PanelResponseTop = New System.Windows.Forms.Panel
        Me.TabPageNyquist = New System.Windows.Forms.TabPage
        Me.FunctionControlNyquist = New RegelungstechnikEditor.ParametricFunctionControl
        Me.PanelNyquistTop = New System.Windows.Forms.Panel
        Me.TabPageBode = New System.Windows.Forms.TabPage
        Me.FunctionControlBode = New RegelungstechnikEditor.BodeFunctionControl
        Me.PanelBodeTop = New System.Windows.Forms.Panel
        Me.TabPageRootLocus = New System.Windows.Forms.TabPage
        Me.FunctionControlRootLocus = New RegelungstechnikEditor.RootLocusFunctionControl
        Me.PanelRootLocusTop = New System.Windows.Forms.Panel
        Me.TabPageFormula = New System.Windows.Forms.TabPage
        Me.FormulaControl1 = New RegelungstechnikEditor.FormulaControl
        Me.PanelFormulaTop = New System.Windows.Forms.Panel
        Me.ImageListTabIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder
        Me.C1CommandResponseFunction = New C1.Win.C1Command.C1Command
        Me.C1CommandQuasiInputFunction = New C1.Win.C1Command.C1Command
        Me.C1CommandInputFunction = New C1.Win.C1Command.C1Command
        Me.C1CommandDisturbanceTransferFunction = New C1.Win.C1Command.C1Command
        Me.C1CommandBodeAmplitude = New C1.Win.C1Command.C1Command
        Me.C1CommandBodePhase = New C1.Win.C1Command.C1Command
        Me.C1CommandBodeBoth = New C1.Win.C1Command.C1Command
        Me.C1CommandRootLocus = New C1.Win.C1Command.C1Command
        Me.C1CommandRootLocus3DAmplitude = New C1.Win.C1Command.C1Command
        Me.C1CommandRootLocus3DPhase = New C1.Win.C1Command.C1Command
        Me.C1CommandRootLocusContourAmplitude = New C1.Win.C1Command.C1Command
        Me.C1CommandRootLocusContourPhase = New C1.Win.C1Command.C1Command
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ControlPanel.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageResponse.SuspendLayout()
        Me.TabPageNyquist.SuspendLayout()
        Me.TabPageBode.SuspendLayout()
        Me.TabPageRootLocus.SuspendLayout()
        Me.TabPageFormula.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 695)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.StatusBar1.Size = New System.Drawing.Size(704, 22)
        Me.StatusBar1.TabIndex = 3
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Text = "StatusBarPanel1"
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Text = "StatusBarPanel2"
        '
        'ControlPanel
        '
        Me.ControlPanel.Controls.Add(Me.RtPropertyControl1)
        Me.ControlPanel.Controls.Add(Me.Splitter2)
        Me.ControlPanel.Controls.Add(Me.RtPreviewControl1)
        Me.ControlPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ControlPanel.Location = New System.Drawing.Point(0, 439)
        Me.ControlPanel.Name = "ControlPanel"
        Me.ControlPanel.Size = New System.Drawing.Size(704, 256)
        Me.ControlPanel.TabIndex = 4
        '
        'RtPropertyControl1
        '
        Me.RtPropertyControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RtPropertyControl1.Document = Nothing
        Me.RtPropertyControl1.Location = New System.Drawing.Point(259, 0)
        Me.RtPropertyControl1.Name = "RtPropertyControl1"
        Me.RtPropertyControl1.Simulator = Nothing
        Me.RtPropertyControl1.Size = New System.Drawing.Size(445, 256)
        Me.RtPropertyControl1.TabIndex = 2
        '
        'Splitter2
        '
        Me.Splitter2.Location = New System.Drawing.Point(256, 0)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(3, 256)
        Me.Splitter2.TabIndex = 1
        Me.Splitter2.TabStop = False
        '
        'RtPreviewControl1
        '
        Me.RtPreviewControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.RtPreviewControl1.Document = Nothing
        Me.RtPreviewControl1.Location = New System.Drawing.Point(0, 0)
        Me.RtPreviewControl1.Name = "RtPreviewControl1"
        Me.RtPreviewControl1.SelectedElement = Nothing
        Me.RtPreviewControl1.Size = New System.Drawing.Size(256, 256)
        Me.RtPreviewControl1.TabIndex = 0
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 436)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(704, 3)
        Me.Splitter1.TabIndex = 5
        Me.Splitter1.TabStop = False
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.TabControl1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(704, 436)
        Me.PanelTop.TabIndex = 6
        '
        'TabControl1
        '
        Me.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabControl1.Controls.Add(Me.TabPageResponse)
        Me.TabControl1.Controls.Add(Me.TabPageNyquist)
        Me.TabControl1.Controls.Add(Me.TabPageBode)
        Me.TabControl1.Controls.Add(Me.TabPageRootLocus)
        Me.TabControl1.Controls.Add(Me.TabPageFormula)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.ImageList = Me.ImageListTabIcons
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(704, 436)
        Me.TabControl1.TabIndex = 0
        '
        'TabPageResponse
        '
        Me.TabPageResponse.Controls.Add(Me.FunctionControlResponse)
        Me.TabPageResponse.Controls.Add(Me.PanelResponseTop)
        Me.TabPageResponse.ImageIndex = 4
        Me.TabPageResponse.Location = New System.Drawing.Point(4, 4)
        Me.TabPageResponse.Name = "TabPageResponse"
        Me.TabPageResponse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TabPageResponse.Size = New System.Drawing.Size(696, 407)
        Me.TabPageResponse.TabIndex = 0
        Me.TabPageResponse.Text = "Antwort"
        '
        'FunctionControlResponse
        '
        Me.FunctionControlResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FunctionControlResponse.IsUpToDate = True
        Me.FunctionControlResponse.IsValid = True
        Me.FunctionControlResponse.KernelLink = Nothing
        Me.FunctionControlResponse.Location = New System.Drawing.Point(0, 24)
        Me.FunctionControlResponse.Name = "FunctionControlResponse"
        Me.FunctionControlResponse.PictureType = "Metafile"
        Me.FunctionControlResponse.PlotRangeYAutomatic = True
        Me.FunctionControlResponse.PrefProperties = Nothing
        Me.FunctionControlResponse.Resolution = ResolutionEnum.HIGH
        Me.FunctionControlResponse.Size = New System.Drawing.Size(696, 383)
        Me.FunctionControlResponse.TabIndex = 2
        Me.FunctionControlResponse.UseFrontEnd = True
        '
        'PanelResponseTop
        '
        Me.PanelResponseTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelResponseTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelResponseTop.Name = "PanelResponseTop"
        Me.PanelResponseTop.Size = New System.Drawing.Size(696, 24)
        Me.PanelResponseTop.TabIndex = 0
        Me.PanelResponseTop.Visible = False
        '
        'TabPageNyquist
        '
        Me.TabPageNyquist.Controls.Add(Me.FunctionControlNyquist)
        Me.TabPageNyquist.Controls.Add(Me.PanelNyquistTop)
        Me.TabPageNyquist.ImageIndex = 4
        Me.TabPageNyquist.Location = New System.Drawing.Point(4, 4)
        Me.TabPageNyquist.Name = "TabPageNyquist"
        Me.TabPageNyquist.Size = New System.Drawing.Size(696, 407)
        Me.TabPageNyquist.TabIndex = 1
        Me.TabPageNyquist.Text = "Ortskurve"
        '
        'FunctionControlNyquist
        '
        Me.FunctionControlNyquist.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FunctionControlNyquist.IsUpToDate = True
        Me.FunctionControlNyquist.IsValid = True
        Me.FunctionControlNyquist.KernelLink = Nothing
        Me.FunctionControlNyquist.Location = New System.Drawing.Point(0, 24)
        Me.FunctionControlNyquist.Name = "FunctionControlNyquist"
        Me.FunctionControlNyquist.PackageName = "Regelungstechnik.m"
        Me.FunctionControlNyquist.PackagePath = "C:\Programme\Microsoft Visual Studio .NET 2003\Common7\IDE"
        Me.FunctionControlNyquist.PictureType = "Metafile"
        Me.FunctionControlNyquist.PlotRangeYAutomatic = True
        Me.FunctionControlNyquist.PrefProperties = Nothing
        Me.FunctionControlNyquist.Resolution = ResolutionEnum.HIGH
        Me.FunctionControlNyquist.Size = New System.Drawing.Size(696, 383)
        Me.FunctionControlNyquist.TabIndex = 2
        Me.FunctionControlNyquist.UseFrontEnd = True
        '
        'PanelNyquistTop
        '
        Me.PanelNyquistTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelNyquistTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelNyquistTop.Name = "PanelNyquistTop"
        Me.PanelNyquistTop.Size = New System.Drawing.Size(696, 24)
        Me.PanelNyquistTop.TabIndex = 0
        Me.PanelNyquistTop.Visible = False
        '
        'TabPageBode
        '
        Me.TabPageBode.Controls.Add(Me.FunctionControlBode)
        Me.TabPageBode.Controls.Add(Me.PanelBodeTop)
        Me.TabPageBode.ImageIndex = 4
        Me.TabPageBode.Location = New System.Drawing.Point(4, 4)
        Me.TabPageBode.Name = "TabPageBode"
        Me.TabPageBode.Size = New System.Drawing.Size(696, 407)
        Me.TabPageBode.TabIndex = 2
        Me.TabPageBode.Text = "Bode Diagramm"
        '
        'FunctionControlBode
        '
        Me.FunctionControlBode.DiagramType = RegelungstechnikEditor.BodeType.BOTH
        Me.FunctionControlBode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FunctionControlBode.IsUpToDate = True
        Me.FunctionControlBode.IsValid = True
        Me.FunctionControlBode.KernelLink = Nothing
        Me.FunctionControlBode.Location = New System.Drawing.Point(0, 48)
        Me.FunctionControlBode.Name = "FunctionControlBode"
        Me.FunctionControlBode.PackageName = "Regelungstechnik.m"
        Me.FunctionControlBode.PackagePath = "C:\Programme\Microsoft Visual Studio .NET 2003\Common7\IDE"
        Me.FunctionControlBode.PictureType = "Metafile"
        Me.FunctionControlBode.PlotRangeYAutomatic = True
        Me.FunctionControlBode.PrefProperties = Nothing
        Me.FunctionControlBode.Resolution = ResolutionEnum.HIGH
        Me.FunctionControlBode.Size = New System.Drawing.Size(696, 359)
        Me.FunctionControlBode.TabIndex = 2
        Me.FunctionControlBode.UseFrontEnd = True
        '
        'PanelBodeTop
        '
        Me.PanelBodeTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelBodeTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelBodeTop.Name = "PanelBodeTop"
        Me.PanelBodeTop.Size = New System.Drawing.Size(696, 48)
        Me.PanelBodeTop.TabIndex = 0
        Me.PanelBodeTop.Visible = False
        '
        'TabPageRootLocus
        '
        Me.TabPageRootLocus.Controls.Add(Me.FunctionControlRootLocus)
        Me.TabPageRootLocus.Controls.Add(Me.PanelRootLocusTop)
        Me.TabPageRootLocus.ImageIndex = 4
        Me.TabPageRootLocus.Location = New System.Drawing.Point(4, 4)
        Me.TabPageRootLocus.Name = "TabPageRootLocus"
        Me.TabPageRootLocus.Size = New System.Drawing.Size(696, 407)
        Me.TabPageRootLocus.TabIndex = 3
        Me.TabPageRootLocus.Text = "Wurzelortskurve"
        '
        'FunctionControlRootLocus
        '
        Me.FunctionControlRootLocus.DiagramType = RegelungstechnikEditor.RootLocusType.NORMAL
        Me.FunctionControlRootLocus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FunctionControlRootLocus.IsUpToDate = True
        Me.FunctionControlRootLocus.IsValid = True
        Me.FunctionControlRootLocus.KernelLink = Nothing
        Me.FunctionControlRootLocus.Location = New System.Drawing.Point(0, 48)
        Me.FunctionControlRootLocus.Name = "FunctionControlRootLocus"
        Me.FunctionControlRootLocus.PackageName = "Regelungstechnik.m"
        Me.FunctionControlRootLocus.PackagePath = "C:\Programme\Microsoft Visual Studio .NET 2003\Common7\IDE"
        Me.FunctionControlRootLocus.PictureType = "Metafile"
        Me.FunctionControlRootLocus.PlotRangeYAutomatic = True
        Me.FunctionControlRootLocus.PrefProperties = Nothing
        Me.FunctionControlRootLocus.Resolution = ResolutionEnum.HIGH
        Me.FunctionControlRootLocus.Size = New System.Drawing.Size(696, 359)
        Me.FunctionControlRootLocus.TabIndex = 2
        Me.FunctionControlRootLocus.UseFrontEnd = True
        '
        'PanelRootLocusTop
        '
        Me.PanelRootLocusTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRootLocusTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelRootLocusTop.Name = "PanelRootLocusTop"
        Me.PanelRootLocusTop.Size = New System.Drawing.Size(696, 48)
        Me.PanelRootLocusTop.TabIndex = 0
        Me.PanelRootLocusTop.Visible = False
        '
        'TabPageFormula
        '
        Me.TabPageFormula.Controls.Add(Me.FormulaControl1)
        Me.TabPageFormula.Controls.Add(Me.PanelFormulaTop)
        Me.TabPageFormula.ImageIndex = 4
        Me.TabPageFormula.Location = New System.Drawing.Point(4, 4)
        Me.TabPageFormula.Name = "TabPageFormula"
        Me.TabPageFormula.Size = New System.Drawing.Size(696, 407)
        Me.TabPageFormula.TabIndex = 4
        Me.TabPageFormula.Text = "Formeln"
        '
        'FormulaControl1
        '
        Me.FormulaControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FormulaControl1.IsUpToDate = True
        Me.FormulaControl1.IsValid = True
        Me.FormulaControl1.Location = New System.Drawing.Point(0, 48)
        Me.FormulaControl1.Name = "FormulaControl1"
        Me.FormulaControl1.Simulator = Nothing
        Me.FormulaControl1.Size = New System.Drawing.Size(696, 359)
        Me.FormulaControl1.TabIndex = 1
        '
        'PanelFormulaTop
        '
        Me.PanelFormulaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFormulaTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelFormulaTop.Name = "PanelFormulaTop"
        Me.PanelFormulaTop.Size = New System.Drawing.Size(696, 48)
        Me.PanelFormulaTop.TabIndex = 0
        Me.PanelFormulaTop.Visible = False
        '
        'ImageListTabIcons
        '
        Me.ImageListTabIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListTabIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListTabIcons.ImageStream = CType(resources.GetObject("ImageListTabIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListTabIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandResponseFunction)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandQuasiInputFunction)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandInputFunction)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandDisturbanceTransferFunction)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandBodeAmplitude)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandBodePhase)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandBodeBoth)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRootLocus)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRootLocus3DAmplitude)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRootLocus3DPhase)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRootLocusContourAmplitude)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRootLocusContourPhase)
        Me.C1CommandHolder1.LookAndFeel = CType(3, C1.Win.C1Command.LookAndFeelEnum)
        Me.C1CommandHolder1.Owner = Me
        '
        'C1CommandResponseFunction
        '
        Me.C1CommandResponseFunction.Name = "C1CommandResponseFunction"
        Me.C1CommandResponseFunction.Text = "Antwortfunktion"
        '
        'C1CommandQuasiInputFunction
        '
        Me.C1CommandQuasiInputFunction.Name = "C1CommandQuasiInputFunction"
        Me.C1CommandQuasiInputFunction.Text = "Quasiführungsgröße"
        '
        'C1CommandInputFunction
        '
        Me.C1CommandInputFunction.Name = "C1CommandInputFunction"
        Me.C1CommandInputFunction.Text = "Größe"
        '
        'C1CommandDisturbanceTransferFunction
        '
        Me.C1CommandDisturbanceTransferFunction.Name = "C1CommandDisturbanceTransferFunction"
        Me.C1CommandDisturbanceTransferFunction.Text = "Übertragungsgröße"
        '
        'C1CommandBodeAmplitude
        '
        Me.C1CommandBodeAmplitude.Name = "C1CommandBodeAmplitude"
        Me.C1CommandBodeAmplitude.Text = "Amplitudengang"
        '
        'C1CommandBodePhase
        '
        Me.C1CommandBodePhase.Name = "C1CommandBodePhase"
        Me.C1CommandBodePhase.Text = "Phasengang"
        '
        'C1CommandBodeBoth
        '
        Me.C1CommandBodeBoth.Name = "C1CommandBodeBoth"
        Me.C1CommandBodeBoth.Text = "Amplituden- und Phasengang"
        '
        'C1CommandRootLocus
        '
        Me.C1CommandRootLocus.Name = "C1CommandRootLocus"
        Me.C1CommandRootLocus.Text = "Wurzelortskurve"
        '
        'C1CommandRootLocus3DAmplitude
        '
        Me.C1CommandRootLocus3DAmplitude.Name = "C1CommandRootLocus3DAmplitude"
        Me.C1CommandRootLocus3DAmplitude.Text = "Wurzelortskurve - 3D-Amplitudenraum"
        '
        'C1CommandRootLocus3DPhase
        '
        Me.C1CommandRootLocus3DPhase.Name = "C1CommandRootLocus3DPhase"
        Me.C1CommandRootLocus3DPhase.Text = "Wurzelortskurve - 3D-Phasenraum"
        '
        'C1CommandRootLocusContourAmplitude
        '
        Me.C1CommandRootLocusContourAmplitude.Name = "C1CommandRootLocusContourAmplitude"
        Me.C1CommandRootLocusContourAmplitude.Text = "Wurzelortskurve - Kontur Amplitudenraum"
        '
        'C1CommandRootLocusContourPhase
        '
        Me.C1CommandRootLocusContourPhase.Name = "C1CommandRootLocusContourPhase"
        Me.C1CommandRootLocusContourPhase.Text = "Wurzelortskurve - Kontur Phasenraum"
        '
        'SimulatorForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(704, 717)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.ControlPanel)
        Me.Controls.Add(Me.StatusBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SimulatorForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Simulator"
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ControlPanel.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageResponse.ResumeLayout(False)
        Me.TabPageNyquist.ResumeLayout(False)
        Me.TabPageBode.ResumeLayout(False)
        Me.TabPageRootLocus.ResumeLayout(False)
        Me.TabPageFormula.ResumeLayout(False)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
