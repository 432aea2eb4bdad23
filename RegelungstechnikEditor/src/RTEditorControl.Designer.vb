Partial Class RTEditorControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents SideBar As System.Windows.Forms.Panel
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents RulerControlVertical As GraphicEditorLibIII.RulerControl
    Friend WithEvents RulerControlHorizontal As GraphicEditorLibIII.RulerControl
    Friend WithEvents editor As GraphicEditorLibIII.GraphicEditor
    Friend WithEvents doc As GraphicEditorLibIII.GraphicDocument
    Friend WithEvents Properties As GraphicEditorLibIII.PropertyControl
    Friend WithEvents C1ContextMenuDoc As C1.Win.C1Command.C1ContextMenu
    Friend WithEvents C1CommandExportXML As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandExportImage As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandExportPDF As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink8 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandCut As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink9 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandCopy As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink10 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandPaste As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink11 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandDelete As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink17 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandSelectAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink18 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandInvertSelection As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink19 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandShowGrid As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink20 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandSnapToGrid As C1.Win.C1Command.C1Command
    Friend WithEvents preview As GraphicEditorLibIII.PreviewControl
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents C1CommandAddPathPoint As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandDeletePathPoint As C1.Win.C1Command.C1Command
    Friend WithEvents C1ContextMenuPath As C1.Win.C1Command.C1ContextMenu
    Friend WithEvents C1CommandLink30 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink31 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink32 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink33 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink37 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink38 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink39 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink40 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink44 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ContextMenuPathPoint As C1.Win.C1Command.C1ContextMenu
    Friend WithEvents C1CommandLink51 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink52 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink53 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink54 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink58 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink59 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink60 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink61 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink65 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents _C1CommandHolder As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents C1CommandReversePath As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink66 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandToFront As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandToBack As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink67 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink68 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandRTPath As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandRTInput As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandRTOutput As C1.Win.C1Command.C1Command
    Friend WithEvents ImageListRTElementTypes As System.Windows.Forms.ImageList
    Friend WithEvents ImageListRTVariables As System.Windows.Forms.ImageList
    Friend WithEvents C1CommandAbortEvaluation As C1.Win.C1Command.C1Command
    Friend WithEvents ImageListRTElementFormulaImages As System.Windows.Forms.ImageList
    Friend WithEvents ImageListRTInputInfoImages As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RTEditorControl))
        Me.SideBar = New System.Windows.Forms.Panel
        Me.Properties = New GraphicEditorLibIII.PropertyControl
        Me.doc = New GraphicEditorLibIII.GraphicDocument
        Me.editor = New GraphicEditorLibIII.GraphicEditor
        Me.RulerControlHorizontal = New GraphicEditorLibIII.RulerControl
        Me.RulerControlVertical = New GraphicEditorLibIII.RulerControl
        Me.preview = New GraphicEditorLibIII.PreviewControl
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me._C1CommandHolder = New C1.Win.C1Command.C1CommandHolder
        Me.C1CommandSelectAll = New C1.Win.C1Command.C1Command
        Me.C1ContextMenuDoc = New C1.Win.C1Command.C1ContextMenu
        Me.C1CommandLink8 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandCut = New C1.Win.C1Command.C1Command
        Me.C1CommandLink9 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandCopy = New C1.Win.C1Command.C1Command
        Me.C1CommandLink10 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandPaste = New C1.Win.C1Command.C1Command
        Me.C1CommandLink11 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandDelete = New C1.Win.C1Command.C1Command
        Me.C1CommandLink17 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink18 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandInvertSelection = New C1.Win.C1Command.C1Command
        Me.C1CommandLink67 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToFront = New C1.Win.C1Command.C1Command
        Me.C1CommandLink68 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandToBack = New C1.Win.C1Command.C1Command
        Me.C1CommandLink19 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandShowGrid = New C1.Win.C1Command.C1Command
        Me.C1CommandLink20 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandSnapToGrid = New C1.Win.C1Command.C1Command
        Me.C1CommandExportXML = New C1.Win.C1Command.C1Command
        Me.C1CommandExportImage = New C1.Win.C1Command.C1Command
        Me.C1CommandExportPDF = New C1.Win.C1Command.C1Command
        Me.C1CommandAddPathPoint = New C1.Win.C1Command.C1Command
        Me.C1CommandDeletePathPoint = New C1.Win.C1Command.C1Command
        Me.C1ContextMenuPath = New C1.Win.C1Command.C1ContextMenu
        Me.C1CommandLink44 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink66 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandReversePath = New C1.Win.C1Command.C1Command
        Me.C1CommandLink30 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink31 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink32 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink33 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink37 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink38 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink39 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink40 = New C1.Win.C1Command.C1CommandLink
        Me.C1ContextMenuPathPoint = New C1.Win.C1Command.C1ContextMenu
        Me.C1CommandLink65 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink51 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink52 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink53 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink54 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink58 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink59 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink60 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink61 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandRTPath = New C1.Win.C1Command.C1Command
        Me.C1CommandRTInput = New C1.Win.C1Command.C1Command
        Me.C1CommandRTOutput = New C1.Win.C1Command.C1Command
        Me.C1CommandAbortEvaluation = New C1.Win.C1Command.C1Command
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ImageListRTElementTypes = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListRTVariables = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListRTElementFormulaImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListRTInputInfoImages = New System.Windows.Forms.ImageList(Me.components)
        Me.SideBar.SuspendLayout()
        CType(Me._C1CommandHolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideBar
        '
        Me.SideBar.Controls.Add(Me.Properties)
        Me.SideBar.Controls.Add(Me.Splitter2)
        Me.SideBar.Controls.Add(Me.preview)
        Me.SideBar.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideBar.Location = New System.Drawing.Point(432, 0)
        Me.SideBar.Name = "SideBar"
        Me.SideBar.Size = New System.Drawing.Size(184, 552)
        Me.SideBar.TabIndex = 1
        '
        'Properties
        '
        Me.Properties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Properties.Document = Me.doc
        Me.Properties.Location = New System.Drawing.Point(0, 171)
        Me.Properties.Name = "Properties"
        Me.Properties.Size = New System.Drawing.Size(184, 381)
        Me.Properties.TabIndex = 2
        '
        'doc
        '
        Me.doc.BackColor = System.Drawing.Color.White
        Me.doc.ContextMenu2 = Nothing
        Me.doc.DefaultCursor = System.Windows.Forms.Cursors.Default
        Me.doc.Description = ""
        Me.doc.Editor = Me.editor
        Me.doc.FileName = ""
        Me.doc.GridSize = New System.Drawing.Size(0, 0)
        Me.doc.HRulerControl = Me.RulerControlHorizontal
        Me.doc.Location = New System.Drawing.Point(0, 0)
        Me.doc.Name = "doc"
        Me.doc.PageLinesVisible = True
        Me.doc.Preview = Me.preview
        Me.doc.PropertyControl = Me.Properties
        Me.doc.SelectedElement = Nothing
        Me.doc.SelectionRectangle = Nothing
        Me.doc.Size = New System.Drawing.Size(50, 50)
        Me.doc.SnapToGrid = False
        Me.doc.SuppessDestroyID = False
        Me.doc.SuppressNewID = False
        Me.doc.TabIndex = 7
        Me.doc.VRulerControl = Me.RulerControlVertical
        '
        'editor
        '
        Me.editor.AutoScroll = True
        Me.editor.Description = ""
        Me.editor.Dirty = False
        Me.editor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.editor.Document = Nothing
        Me.editor.FileName = ""
        Me.editor.HRuler = Me.RulerControlHorizontal
        Me.editor.HScrollVisible = False
        Me.editor.Location = New System.Drawing.Point(20, 20)
        Me.editor.Name = "editor"
        Me.editor.RulerVisible = True
        Me.editor.Size = New System.Drawing.Size(409, 532)
        Me.editor.TabIndex = 6
        Me.editor.VRuler = Me.RulerControlVertical
        Me.editor.VScrollVisible = False
        '
        'RulerControlHorizontal
        '
        Me.RulerControlHorizontal.BackColor = System.Drawing.Color.White
        Me.RulerControlHorizontal.CursorPosition = -100
        Me.RulerControlHorizontal.Dock = System.Windows.Forms.DockStyle.Top
        Me.RulerControlHorizontal.Document = Me.doc
        Me.RulerControlHorizontal.Editor = Me.editor
        Me.RulerControlHorizontal.ForeColor = System.Drawing.Color.Black
        Me.RulerControlHorizontal.Location = New System.Drawing.Point(0, 0)
        Me.RulerControlHorizontal.Name = "RulerControlHorizontal"
        Me.RulerControlHorizontal.Offset = 20
        Me.RulerControlHorizontal.Orientation = GraphicEditorLibIII.RulerOrientation.Horizontal
        Me.RulerControlHorizontal.ShowCursor = True
        Me.RulerControlHorizontal.Size = New System.Drawing.Size(429, 20)
        Me.RulerControlHorizontal.TabIndex = 4
        Me.RulerControlHorizontal.Unit = GraphicEditorLibIII.RulerUnits.cm
        '
        'RulerControlVertical
        '
        Me.RulerControlVertical.BackColor = System.Drawing.Color.White
        Me.RulerControlVertical.CursorPosition = -100
        Me.RulerControlVertical.Dock = System.Windows.Forms.DockStyle.Left
        Me.RulerControlVertical.Document = Me.doc
        Me.RulerControlVertical.Editor = Me.editor
        Me.RulerControlVertical.ForeColor = System.Drawing.Color.Black
        Me.RulerControlVertical.Location = New System.Drawing.Point(0, 20)
        Me.RulerControlVertical.Name = "RulerControlVertical"
        Me.RulerControlVertical.Offset = 0
        Me.RulerControlVertical.Orientation = GraphicEditorLibIII.RulerOrientation.Vertical
        Me.RulerControlVertical.ShowCursor = True
        Me.RulerControlVertical.Size = New System.Drawing.Size(20, 532)
        Me.RulerControlVertical.TabIndex = 5
        Me.RulerControlVertical.Unit = GraphicEditorLibIII.RulerUnits.cm
        '
        'preview
        '
        Me.preview.Dock = System.Windows.Forms.DockStyle.Top
        Me.preview.Document = Me.doc
        Me.preview.Location = New System.Drawing.Point(0, 0)
        Me.preview.Name = "preview"
        Me.preview.Size = New System.Drawing.Size(184, 168)
        Me.preview.TabIndex = 0
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter2.Location = New System.Drawing.Point(0, 168)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(184, 3)
        Me.Splitter2.TabIndex = 1
        Me.Splitter2.TabStop = False
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter1.Location = New System.Drawing.Point(429, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 552)
        Me.Splitter1.TabIndex = 2
        Me.Splitter1.TabStop = False
        '
        '_C1CommandHolder
        '
        Me._C1CommandHolder.Commands.Add(Me.C1CommandSelectAll)
        Me._C1CommandHolder.Commands.Add(Me.C1ContextMenuDoc)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandExportXML)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandCut)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandCopy)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandPaste)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandDelete)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandExportImage)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandExportPDF)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandInvertSelection)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandShowGrid)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandSnapToGrid)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandAddPathPoint)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandDeletePathPoint)
        Me._C1CommandHolder.Commands.Add(Me.C1ContextMenuPath)
        Me._C1CommandHolder.Commands.Add(Me.C1ContextMenuPathPoint)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandReversePath)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandToFront)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandToBack)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandRTPath)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandRTInput)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandRTOutput)
        Me._C1CommandHolder.Commands.Add(Me.C1CommandAbortEvaluation)
        Me._C1CommandHolder.Owner = Me
        '
        'C1CommandSelectAll
        '
        Me.C1CommandSelectAll.Name = "C1CommandSelectAll"
        Me.C1CommandSelectAll.Text = "Alles auswählen"
        '
        'C1ContextMenuDoc
        '
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink8)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink9)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink10)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink11)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink17)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink18)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink67)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink68)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink19)
        Me.C1ContextMenuDoc.CommandLinks.Add(Me.C1CommandLink20)
        Me.C1ContextMenuDoc.Name = "C1ContextMenuDoc"
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.C1CommandCut
        '
        'C1CommandCut
        '
        Me.C1CommandCut.Image = CType(resources.GetObject("C1CommandCut.Image"), System.Drawing.Image)
        Me.C1CommandCut.Name = "C1CommandCut"
        Me.C1CommandCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
        Me.C1CommandCut.Text = "Ausschneiden"
        '
        'C1CommandLink9
        '
        Me.C1CommandLink9.Command = Me.C1CommandCopy
        '
        'C1CommandCopy
        '
        Me.C1CommandCopy.Image = CType(resources.GetObject("C1CommandCopy.Image"), System.Drawing.Image)
        Me.C1CommandCopy.Name = "C1CommandCopy"
        Me.C1CommandCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.C1CommandCopy.Text = "Kopieren"
        '
        'C1CommandLink10
        '
        Me.C1CommandLink10.Command = Me.C1CommandPaste
        '
        'C1CommandPaste
        '
        Me.C1CommandPaste.Image = CType(resources.GetObject("C1CommandPaste.Image"), System.Drawing.Image)
        Me.C1CommandPaste.Name = "C1CommandPaste"
        Me.C1CommandPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.C1CommandPaste.Text = "Einfügen"
        '
        'C1CommandLink11
        '
        Me.C1CommandLink11.Command = Me.C1CommandDelete
        Me.C1CommandLink11.Delimiter = True
        '
        'C1CommandDelete
        '
        Me.C1CommandDelete.Image = CType(resources.GetObject("C1CommandDelete.Image"), System.Drawing.Image)
        Me.C1CommandDelete.Name = "C1CommandDelete"
        Me.C1CommandDelete.Text = "Löschen"
        '
        'C1CommandLink17
        '
        Me.C1CommandLink17.Command = Me.C1CommandSelectAll
        Me.C1CommandLink17.Delimiter = True
        '
        'C1CommandLink18
        '
        Me.C1CommandLink18.Command = Me.C1CommandInvertSelection
        '
        'C1CommandInvertSelection
        '
        Me.C1CommandInvertSelection.Name = "C1CommandInvertSelection"
        Me.C1CommandInvertSelection.Text = "Auswahl umkehren"
        '
        'C1CommandLink67
        '
        Me.C1CommandLink67.Command = Me.C1CommandToFront
        Me.C1CommandLink67.Delimiter = True
        '
        'C1CommandToFront
        '
        Me.C1CommandToFront.Image = CType(resources.GetObject("C1CommandToFront.Image"), System.Drawing.Image)
        Me.C1CommandToFront.Name = "C1CommandToFront"
        Me.C1CommandToFront.Text = "In den Vordergrund"
        '
        'C1CommandLink68
        '
        Me.C1CommandLink68.Command = Me.C1CommandToBack
        '
        'C1CommandToBack
        '
        Me.C1CommandToBack.Image = CType(resources.GetObject("C1CommandToBack.Image"), System.Drawing.Image)
        Me.C1CommandToBack.Name = "C1CommandToBack"
        Me.C1CommandToBack.Text = "In den Hintergrund"
        '
        'C1CommandLink19
        '
        Me.C1CommandLink19.Command = Me.C1CommandShowGrid
        Me.C1CommandLink19.Delimiter = True
        '
        'C1CommandShowGrid
        '
        Me.C1CommandShowGrid.Name = "C1CommandShowGrid"
        Me.C1CommandShowGrid.Text = "Gitternetz anzeigen"
        '
        'C1CommandLink20
        '
        Me.C1CommandLink20.Command = Me.C1CommandSnapToGrid
        '
        'C1CommandSnapToGrid
        '
        Me.C1CommandSnapToGrid.Name = "C1CommandSnapToGrid"
        Me.C1CommandSnapToGrid.Text = "Am Gitternetz ausrichten"
        '
        'C1CommandExportXML
        '
        Me.C1CommandExportXML.Image = CType(resources.GetObject("C1CommandExportXML.Image"), System.Drawing.Image)
        Me.C1CommandExportXML.Name = "C1CommandExportXML"
        Me.C1CommandExportXML.Text = "XML..."
        '
        'C1CommandExportImage
        '
        Me.C1CommandExportImage.Image = CType(resources.GetObject("C1CommandExportImage.Image"), System.Drawing.Image)
        Me.C1CommandExportImage.Name = "C1CommandExportImage"
        Me.C1CommandExportImage.Text = "Als Bild..."
        '
        'C1CommandExportPDF
        '
        Me.C1CommandExportPDF.Image = CType(resources.GetObject("C1CommandExportPDF.Image"), System.Drawing.Image)
        Me.C1CommandExportPDF.Name = "C1CommandExportPDF"
        Me.C1CommandExportPDF.Text = "PDF..."
        '
        'C1CommandAddPathPoint
        '
        Me.C1CommandAddPathPoint.Name = "C1CommandAddPathPoint"
        Me.C1CommandAddPathPoint.Text = "Stützpunkt hinzufügen"
        '
        'C1CommandDeletePathPoint
        '
        Me.C1CommandDeletePathPoint.Name = "C1CommandDeletePathPoint"
        Me.C1CommandDeletePathPoint.Text = "Stützpunkt löschen"
        '
        'C1ContextMenuPath
        '
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink44)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink66)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink30)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink31)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink32)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink33)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink37)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink38)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink39)
        Me.C1ContextMenuPath.CommandLinks.Add(Me.C1CommandLink40)
        Me.C1ContextMenuPath.Name = "C1ContextMenuPath"
        '
        'C1CommandLink44
        '
        Me.C1CommandLink44.Command = Me.C1CommandAddPathPoint
        '
        'C1CommandLink66
        '
        Me.C1CommandLink66.Command = Me.C1CommandReversePath
        Me.C1CommandLink66.Delimiter = True
        Me.C1CommandLink66.Text = "Reverse Path"
        '
        'C1CommandReversePath
        '
        Me.C1CommandReversePath.Image = CType(resources.GetObject("C1CommandReversePath.Image"), System.Drawing.Image)
        Me.C1CommandReversePath.Name = "C1CommandReversePath"
        Me.C1CommandReversePath.Text = "Richtung umkehren"
        '
        'C1CommandLink30
        '
        Me.C1CommandLink30.Command = Me.C1CommandCut
        Me.C1CommandLink30.Delimiter = True
        '
        'C1CommandLink31
        '
        Me.C1CommandLink31.Command = Me.C1CommandCopy
        '
        'C1CommandLink32
        '
        Me.C1CommandLink32.Command = Me.C1CommandPaste
        '
        'C1CommandLink33
        '
        Me.C1CommandLink33.Command = Me.C1CommandDelete
        Me.C1CommandLink33.Delimiter = True
        '
        'C1CommandLink37
        '
        Me.C1CommandLink37.Command = Me.C1CommandSelectAll
        Me.C1CommandLink37.Delimiter = True
        '
        'C1CommandLink38
        '
        Me.C1CommandLink38.Command = Me.C1CommandInvertSelection
        '
        'C1CommandLink39
        '
        Me.C1CommandLink39.Command = Me.C1CommandShowGrid
        Me.C1CommandLink39.Delimiter = True
        '
        'C1CommandLink40
        '
        Me.C1CommandLink40.Command = Me.C1CommandSnapToGrid
        '
        'C1ContextMenuPathPoint
        '
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink65)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink51)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink52)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink53)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink54)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink58)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink59)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink60)
        Me.C1ContextMenuPathPoint.CommandLinks.Add(Me.C1CommandLink61)
        Me.C1ContextMenuPathPoint.Name = "C1ContextMenuPathPoint"
        '
        'C1CommandLink65
        '
        Me.C1CommandLink65.Command = Me.C1CommandDeletePathPoint
        '
        'C1CommandLink51
        '
        Me.C1CommandLink51.Command = Me.C1CommandCut
        Me.C1CommandLink51.Delimiter = True
        '
        'C1CommandLink52
        '
        Me.C1CommandLink52.Command = Me.C1CommandCopy
        '
        'C1CommandLink53
        '
        Me.C1CommandLink53.Command = Me.C1CommandPaste
        '
        'C1CommandLink54
        '
        Me.C1CommandLink54.Command = Me.C1CommandDelete
        Me.C1CommandLink54.Delimiter = True
        '
        'C1CommandLink58
        '
        Me.C1CommandLink58.Command = Me.C1CommandSelectAll
        Me.C1CommandLink58.Delimiter = True
        '
        'C1CommandLink59
        '
        Me.C1CommandLink59.Command = Me.C1CommandInvertSelection
        '
        'C1CommandLink60
        '
        Me.C1CommandLink60.Command = Me.C1CommandShowGrid
        Me.C1CommandLink60.Delimiter = True
        '
        'C1CommandLink61
        '
        Me.C1CommandLink61.Command = Me.C1CommandSnapToGrid
        '
        'C1CommandRTPath
        '
        Me.C1CommandRTPath.Image = CType(resources.GetObject("C1CommandRTPath.Image"), System.Drawing.Image)
        Me.C1CommandRTPath.Name = "C1CommandRTPath"
        Me.C1CommandRTPath.Text = "Verbindung"
        '
        'C1CommandRTInput
        '
        Me.C1CommandRTInput.Image = CType(resources.GetObject("C1CommandRTInput.Image"), System.Drawing.Image)
        Me.C1CommandRTInput.Name = "C1CommandRTInput"
        Me.C1CommandRTInput.Text = "Eingabesignal"
        '
        'C1CommandRTOutput
        '
        Me.C1CommandRTOutput.Image = CType(resources.GetObject("C1CommandRTOutput.Image"), System.Drawing.Image)
        Me.C1CommandRTOutput.Name = "C1CommandRTOutput"
        Me.C1CommandRTOutput.Text = "Ausgabemonitor"
        '
        'C1CommandAbortEvaluation
        '
        Me.C1CommandAbortEvaluation.Image = CType(resources.GetObject("C1CommandAbortEvaluation.Image"), System.Drawing.Image)
        Me.C1CommandAbortEvaluation.Name = "C1CommandAbortEvaluation"
        Me.C1CommandAbortEvaluation.Text = "Berechnung abbrechen"
        '
        'ImageListRTElementTypes
        '
        Me.ImageListRTElementTypes.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListRTElementTypes.ImageSize = New System.Drawing.Size(120, 60)
        Me.ImageListRTElementTypes.ImageStream = CType(resources.GetObject("ImageListRTElementTypes.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListRTElementTypes.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageListRTVariables
        '
        Me.ImageListRTVariables.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListRTVariables.ImageSize = New System.Drawing.Size(20, 15)
        Me.ImageListRTVariables.ImageStream = CType(resources.GetObject("ImageListRTVariables.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListRTVariables.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageListRTElementFormulaImages
        '
        Me.ImageListRTElementFormulaImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListRTElementFormulaImages.ImageSize = New System.Drawing.Size(200, 60)
        Me.ImageListRTElementFormulaImages.ImageStream = CType(resources.GetObject("ImageListRTElementFormulaImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListRTElementFormulaImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageListRTInputInfoImages
        '
        Me.ImageListRTInputInfoImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListRTInputInfoImages.ImageSize = New System.Drawing.Size(200, 60)
        Me.ImageListRTInputInfoImages.ImageStream = CType(resources.GetObject("ImageListRTInputInfoImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListRTInputInfoImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'RTEditorControl
        '
        Me.Controls.Add(Me.editor)
        Me.Controls.Add(Me.RulerControlVertical)
        Me.Controls.Add(Me.RulerControlHorizontal)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.SideBar)
        Me.Name = "RTEditorControl"
        Me.Size = New System.Drawing.Size(616, 552)
        Me.SideBar.ResumeLayout(False)
        CType(Me._C1CommandHolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
