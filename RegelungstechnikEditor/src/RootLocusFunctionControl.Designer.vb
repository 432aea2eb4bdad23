Partial Class RootLocusFunctionControl
    Inherits System.Windows.Forms.UserControl

#Region " Code agregado por el Diseñador de Windows Forms "

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelX As System.Windows.Forms.Panel
    Friend WithEvents TrackBarX As RegelungstechnikEditor.PositionWheel
    Friend WithEvents TextBoxMaxX As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinX As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PanelY As System.Windows.Forms.Panel
    Friend WithEvents TrackBarY As RegelungstechnikEditor.PositionWheel
    Friend WithEvents TextBoxMaxY As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinY As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PanelYLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelXLeft As System.Windows.Forms.Panel
    Friend WithEvents ButtonYZero As System.Windows.Forms.Button
    Friend WithEvents ButtonXZero As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelScale As System.Windows.Forms.Panel
    Friend WithEvents TrackBarScale As RegelungstechnikEditor.PositionWheel
    Friend WithEvents ButtonZeroScale As System.Windows.Forms.Button
    Friend WithEvents MathPictureBox1 As RegelungstechnikEditor.RTMathPictureBox
    Friend WithEvents C1ToolBar1 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandRefresh As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandAbort As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandYAxisAutomatic As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandAddToHistory As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandClearHistory As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink6 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandDisplayMode As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink7 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TrackBarZ As RegelungstechnikEditor.PositionWheel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ButtonZZero As System.Windows.Forms.Button
    Friend WithEvents TextBoxMaxZ As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinZ As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents C1CommandDisplayResolution0 As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandDisplayResolution1 As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandDisplayResolution2 As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandDisplayResolution3 As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandSaveAsImage As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandReport As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandHelp As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink8 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink9 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink10 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink11 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink12 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink13 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink14 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RootLocusFunctionControl))
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TrackBarZ = New RegelungstechnikEditor.PositionWheel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ButtonZZero = New System.Windows.Forms.Button
        Me.TextBoxMaxZ = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBoxMinZ = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.PanelY = New System.Windows.Forms.Panel
        Me.TrackBarY = New RegelungstechnikEditor.PositionWheel
        Me.PanelYLeft = New System.Windows.Forms.Panel
        Me.ButtonYZero = New System.Windows.Forms.Button
        Me.TextBoxMaxY = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBoxMinY = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.PanelX = New System.Windows.Forms.Panel
        Me.TrackBarX = New RegelungstechnikEditor.PositionWheel
        Me.PanelXLeft = New System.Windows.Forms.Panel
        Me.ButtonXZero = New System.Windows.Forms.Button
        Me.TextBoxMaxX = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBoxMinX = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.C1ToolBar1 = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder
        Me.C1CommandRefresh = New C1.Win.C1Command.C1Command
        Me.C1CommandAbort = New C1.Win.C1Command.C1Command
        Me.C1CommandYAxisAutomatic = New C1.Win.C1Command.C1Command
        Me.C1CommandAddToHistory = New C1.Win.C1Command.C1Command
        Me.C1CommandClearHistory = New C1.Win.C1Command.C1Command
        Me.C1CommandDisplayMode = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink7 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandDisplayResolution0 = New C1.Win.C1Command.C1Command
        Me.C1CommandDisplayResolution1 = New C1.Win.C1Command.C1Command
        Me.C1CommandDisplayResolution2 = New C1.Win.C1Command.C1Command
        Me.C1CommandDisplayResolution3 = New C1.Win.C1Command.C1Command
        Me.C1CommandSaveAsImage = New C1.Win.C1Command.C1Command
        Me.C1CommandReport = New C1.Win.C1Command.C1Command
        Me.C1CommandHelp = New C1.Win.C1Command.C1Command
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink6 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink8 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink9 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink10 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink11 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink12 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink13 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink14 = New C1.Win.C1Command.C1CommandLink
        Me.PanelScale = New System.Windows.Forms.Panel
        Me.TrackBarScale = New RegelungstechnikEditor.PositionWheel
        Me.ButtonZeroScale = New System.Windows.Forms.Button
        Me.MathPictureBox1 = New RegelungstechnikEditor.RTMathPictureBox
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.PanelBottom.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PanelY.SuspendLayout()
        Me.PanelYLeft.SuspendLayout()
        Me.PanelX.SuspendLayout()
        Me.PanelXLeft.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelScale.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelBottom.Controls.Add(Me.Panel1)
        Me.PanelBottom.Controls.Add(Me.PanelY)
        Me.PanelBottom.Controls.Add(Me.PanelX)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanelBottom.Location = New System.Drawing.Point(0, 360)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(488, 64)
        Me.PanelBottom.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TrackBarZ)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(486, 20)
        Me.Panel1.TabIndex = 4
        '
        'TrackBarZ
        '
        Me.TrackBarZ.BackColor = System.Drawing.Color.LightGray
        Me.TrackBarZ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrackBarZ.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TrackBarZ.LargeChange = 10
        Me.TrackBarZ.Location = New System.Drawing.Point(300, 0)
        Me.TrackBarZ.Maximum = 100
        Me.TrackBarZ.Minimum = -100
        Me.TrackBarZ.Name = "TrackBarZ"
        Me.TrackBarZ.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TrackBarZ.Size = New System.Drawing.Size(186, 20)
        Me.TrackBarZ.SmallChange = 1
        Me.TrackBarZ.TabIndex = 0
        Me.TrackBarZ.TickFrequency = 10
        Me.TrackBarZ.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.TrackBarZ.TotalMaximum = 2147483647
        Me.TrackBarZ.TotalMinimum = -2147483648
        Me.TrackBarZ.Value = 0
        Me.TrackBarZ.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ButtonZZero)
        Me.Panel2.Controls.Add(Me.TextBoxMaxZ)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.TextBoxMinZ)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(300, 20)
        Me.Panel2.TabIndex = 3
        '
        'ButtonZZero
        '
        Me.ButtonZZero.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonZZero.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonZZero.Location = New System.Drawing.Point(280, 0)
        Me.ButtonZZero.Name = "ButtonZZero"
        Me.ButtonZZero.Size = New System.Drawing.Size(20, 20)
        Me.ButtonZZero.TabIndex = 4
        Me.ButtonZZero.Text = "0"
        Me.ButtonZZero.Visible = False
        '
        'TextBoxMaxZ
        '
        Me.TextBoxMaxZ.AutoSize = False
        Me.TextBoxMaxZ.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMaxZ.Location = New System.Drawing.Point(184, 0)
        Me.TextBoxMaxZ.Name = "TextBoxMaxZ"
        Me.TextBoxMaxZ.Size = New System.Drawing.Size(88, 18)
        Me.TextBoxMaxZ.TabIndex = 3
        Me.TextBoxMaxZ.Text = "100"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(160, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 24)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "<"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TextBoxMinZ
        '
        Me.TextBoxMinZ.AutoSize = False
        Me.TextBoxMinZ.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMinZ.Location = New System.Drawing.Point(68, 1)
        Me.TextBoxMinZ.Name = "TextBoxMinZ"
        Me.TextBoxMinZ.Size = New System.Drawing.Size(92, 18)
        Me.TextBoxMinZ.TabIndex = 2
        Me.TextBoxMinZ.Text = "0"
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 20)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Z-Achse"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelY
        '
        Me.PanelY.Controls.Add(Me.TrackBarY)
        Me.PanelY.Controls.Add(Me.PanelYLeft)
        Me.PanelY.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelY.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanelY.Location = New System.Drawing.Point(0, 22)
        Me.PanelY.Name = "PanelY"
        Me.PanelY.Size = New System.Drawing.Size(486, 20)
        Me.PanelY.TabIndex = 3
        '
        'TrackBarY
        '
        Me.TrackBarY.BackColor = System.Drawing.Color.LightGray
        Me.TrackBarY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrackBarY.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TrackBarY.LargeChange = 10
        Me.TrackBarY.Location = New System.Drawing.Point(300, 0)
        Me.TrackBarY.Maximum = 100
        Me.TrackBarY.Minimum = -100
        Me.TrackBarY.Name = "TrackBarY"
        Me.TrackBarY.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TrackBarY.Size = New System.Drawing.Size(186, 20)
        Me.TrackBarY.SmallChange = 1
        Me.TrackBarY.TabIndex = 1
        Me.TrackBarY.TickFrequency = 10
        Me.TrackBarY.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.TrackBarY.TotalMaximum = 2147483647
        Me.TrackBarY.TotalMinimum = -2147483648
        Me.TrackBarY.Value = 0
        Me.TrackBarY.Visible = False
        '
        'PanelYLeft
        '
        Me.PanelYLeft.Controls.Add(Me.ButtonYZero)
        Me.PanelYLeft.Controls.Add(Me.TextBoxMaxY)
        Me.PanelYLeft.Controls.Add(Me.Label1)
        Me.PanelYLeft.Controls.Add(Me.TextBoxMinY)
        Me.PanelYLeft.Controls.Add(Me.Label2)
        Me.PanelYLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelYLeft.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanelYLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelYLeft.Name = "PanelYLeft"
        Me.PanelYLeft.Size = New System.Drawing.Size(300, 20)
        Me.PanelYLeft.TabIndex = 3
        '
        'ButtonYZero
        '
        Me.ButtonYZero.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonYZero.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonYZero.Location = New System.Drawing.Point(280, 0)
        Me.ButtonYZero.Name = "ButtonYZero"
        Me.ButtonYZero.Size = New System.Drawing.Size(20, 20)
        Me.ButtonYZero.TabIndex = 2
        Me.ButtonYZero.Text = "0"
        Me.ButtonYZero.Visible = False
        '
        'TextBoxMaxY
        '
        Me.TextBoxMaxY.AutoSize = False
        Me.TextBoxMaxY.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMaxY.Location = New System.Drawing.Point(184, 1)
        Me.TextBoxMaxY.Name = "TextBoxMaxY"
        Me.TextBoxMaxY.Size = New System.Drawing.Size(88, 18)
        Me.TextBoxMaxY.TabIndex = 1
        Me.TextBoxMaxY.Text = "2"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(160, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 24)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "<"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TextBoxMinY
        '
        Me.TextBoxMinY.AutoSize = False
        Me.TextBoxMinY.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMinY.Location = New System.Drawing.Point(68, 1)
        Me.TextBoxMinY.Name = "TextBoxMinY"
        Me.TextBoxMinY.Size = New System.Drawing.Size(92, 18)
        Me.TextBoxMinY.TabIndex = 0
        Me.TextBoxMinY.Text = "-2"
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 20)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Y-Achse"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelX
        '
        Me.PanelX.Controls.Add(Me.TrackBarX)
        Me.PanelX.Controls.Add(Me.PanelXLeft)
        Me.PanelX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelX.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanelX.Location = New System.Drawing.Point(0, 42)
        Me.PanelX.Name = "PanelX"
        Me.PanelX.Size = New System.Drawing.Size(486, 20)
        Me.PanelX.TabIndex = 2
        '
        'TrackBarX
        '
        Me.TrackBarX.BackColor = System.Drawing.Color.LightGray
        Me.TrackBarX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrackBarX.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TrackBarX.LargeChange = 10
        Me.TrackBarX.Location = New System.Drawing.Point(300, 0)
        Me.TrackBarX.Maximum = 100
        Me.TrackBarX.Minimum = -100
        Me.TrackBarX.Name = "TrackBarX"
        Me.TrackBarX.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TrackBarX.Size = New System.Drawing.Size(186, 20)
        Me.TrackBarX.SmallChange = 1
        Me.TrackBarX.TabIndex = 0
        Me.TrackBarX.TickFrequency = 10
        Me.TrackBarX.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.TrackBarX.TotalMaximum = 2147483647
        Me.TrackBarX.TotalMinimum = -2147483648
        Me.TrackBarX.Value = 0
        Me.TrackBarX.Visible = False
        '
        'PanelXLeft
        '
        Me.PanelXLeft.Controls.Add(Me.ButtonXZero)
        Me.PanelXLeft.Controls.Add(Me.TextBoxMaxX)
        Me.PanelXLeft.Controls.Add(Me.Label5)
        Me.PanelXLeft.Controls.Add(Me.TextBoxMinX)
        Me.PanelXLeft.Controls.Add(Me.Label6)
        Me.PanelXLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelXLeft.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanelXLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelXLeft.Name = "PanelXLeft"
        Me.PanelXLeft.Size = New System.Drawing.Size(300, 20)
        Me.PanelXLeft.TabIndex = 3
        '
        'ButtonXZero
        '
        Me.ButtonXZero.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonXZero.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonXZero.Location = New System.Drawing.Point(280, 0)
        Me.ButtonXZero.Name = "ButtonXZero"
        Me.ButtonXZero.Size = New System.Drawing.Size(20, 20)
        Me.ButtonXZero.TabIndex = 4
        Me.ButtonXZero.Text = "0"
        Me.ButtonXZero.Visible = False
        '
        'TextBoxMaxX
        '
        Me.TextBoxMaxX.AutoSize = False
        Me.TextBoxMaxX.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMaxX.Location = New System.Drawing.Point(184, 0)
        Me.TextBoxMaxX.Name = "TextBoxMaxX"
        Me.TextBoxMaxX.Size = New System.Drawing.Size(88, 18)
        Me.TextBoxMaxX.TabIndex = 3
        Me.TextBoxMaxX.Text = "100"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(160, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 24)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "<"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TextBoxMinX
        '
        Me.TextBoxMinX.AutoSize = False
        Me.TextBoxMinX.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMinX.Location = New System.Drawing.Point(68, 1)
        Me.TextBoxMinX.Name = "TextBoxMinX"
        Me.TextBoxMinX.Size = New System.Drawing.Size(92, 18)
        Me.TextBoxMinX.TabIndex = 2
        Me.TextBoxMinX.Text = "0"
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 20)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "X-Achse"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.C1ToolBar1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(488, 24)
        Me.PanelTop.TabIndex = 5
        '
        'C1ToolBar1
        '
        Me.C1ToolBar1.AutoSize = False
        Me.C1ToolBar1.CommandHolder = Me.C1CommandHolder1
        Me.C1ToolBar1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink2, Me.C1CommandLink1, Me.C1CommandLink3, Me.C1CommandLink4, Me.C1CommandLink5, Me.C1CommandLink6, Me.C1CommandLink8, Me.C1CommandLink9, Me.C1CommandLink10, Me.C1CommandLink11, Me.C1CommandLink12, Me.C1CommandLink13, Me.C1CommandLink14})
        Me.C1ToolBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.C1ToolBar1.Movable = False
        Me.C1ToolBar1.Name = "C1ToolBar1"
        Me.C1ToolBar1.Size = New System.Drawing.Size(488, 24)
        Me.C1ToolBar1.Text = "FunctionControlToolBar"
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandRefresh)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandAbort)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandYAxisAutomatic)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandAddToHistory)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandClearHistory)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandDisplayMode)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandDisplayResolution0)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandDisplayResolution1)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandDisplayResolution2)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandDisplayResolution3)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandSaveAsImage)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandReport)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandHelp)
        Me.C1CommandHolder1.Owner = Me
        '
        'C1CommandRefresh
        '
        Me.C1CommandRefresh.Image = CType(resources.GetObject("C1CommandRefresh.Image"), System.Drawing.Image)
        Me.C1CommandRefresh.Name = "C1CommandRefresh"
        Me.C1CommandRefresh.Text = "Aktualisieren"
        '
        'C1CommandAbort
        '
        Me.C1CommandAbort.Image = CType(resources.GetObject("C1CommandAbort.Image"), System.Drawing.Image)
        Me.C1CommandAbort.Name = "C1CommandAbort"
        Me.C1CommandAbort.Text = "Abbrechen"
        '
        'C1CommandYAxisAutomatic
        '
        Me.C1CommandYAxisAutomatic.Image = CType(resources.GetObject("C1CommandYAxisAutomatic.Image"), System.Drawing.Image)
        Me.C1CommandYAxisAutomatic.Name = "C1CommandYAxisAutomatic"
        Me.C1CommandYAxisAutomatic.Pressed = True
        Me.C1CommandYAxisAutomatic.Text = "Automatische Y-Achse"
        '
        'C1CommandAddToHistory
        '
        Me.C1CommandAddToHistory.Image = CType(resources.GetObject("C1CommandAddToHistory.Image"), System.Drawing.Image)
        Me.C1CommandAddToHistory.Name = "C1CommandAddToHistory"
        Me.C1CommandAddToHistory.Text = "Funktion merken"
        Me.C1CommandAddToHistory.Visible = False
        '
        'C1CommandClearHistory
        '
        Me.C1CommandClearHistory.Image = CType(resources.GetObject("C1CommandClearHistory.Image"), System.Drawing.Image)
        Me.C1CommandClearHistory.Name = "C1CommandClearHistory"
        Me.C1CommandClearHistory.Text = "Funktionenspeicher löschen"
        Me.C1CommandClearHistory.Visible = False
        '
        'C1CommandDisplayMode
        '
        Me.C1CommandDisplayMode.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink7})
        Me.C1CommandDisplayMode.Image = CType(resources.GetObject("C1CommandDisplayMode.Image"), System.Drawing.Image)
        Me.C1CommandDisplayMode.Name = "C1CommandDisplayMode"
        Me.C1CommandDisplayMode.Text = "Anzeige"
        '
        'C1CommandLink7
        '
        Me.C1CommandLink7.Text = "New Command"
        '
        'C1CommandDisplayResolution0
        '
        Me.C1CommandDisplayResolution0.Image = CType(resources.GetObject("C1CommandDisplayResolution0.Image"), System.Drawing.Image)
        Me.C1CommandDisplayResolution0.Name = "C1CommandDisplayResolution0"
        Me.C1CommandDisplayResolution0.Text = "Sehr niedrige Auflösung"
        '
        'C1CommandDisplayResolution1
        '
        Me.C1CommandDisplayResolution1.Image = CType(resources.GetObject("C1CommandDisplayResolution1.Image"), System.Drawing.Image)
        Me.C1CommandDisplayResolution1.Name = "C1CommandDisplayResolution1"
        Me.C1CommandDisplayResolution1.Text = "Niedrige Auflösung"
        '
        'C1CommandDisplayResolution2
        '
        Me.C1CommandDisplayResolution2.Image = CType(resources.GetObject("C1CommandDisplayResolution2.Image"), System.Drawing.Image)
        Me.C1CommandDisplayResolution2.Name = "C1CommandDisplayResolution2"
        Me.C1CommandDisplayResolution2.Text = "Normale Auflösung"
        '
        'C1CommandDisplayResolution3
        '
        Me.C1CommandDisplayResolution3.Checked = True
        Me.C1CommandDisplayResolution3.Image = CType(resources.GetObject("C1CommandDisplayResolution3.Image"), System.Drawing.Image)
        Me.C1CommandDisplayResolution3.Name = "C1CommandDisplayResolution3"
        Me.C1CommandDisplayResolution3.Text = "Hohe Auflösung"
        '
        'C1CommandSaveAsImage
        '
        Me.C1CommandSaveAsImage.Image = CType(resources.GetObject("C1CommandSaveAsImage.Image"), System.Drawing.Image)
        Me.C1CommandSaveAsImage.Name = "C1CommandSaveAsImage"
        Me.C1CommandSaveAsImage.Text = "Bild speichern unter..."
        '
        'C1CommandReport
        '
        Me.C1CommandReport.Image = CType(resources.GetObject("C1CommandReport.Image"), System.Drawing.Image)
        Me.C1CommandReport.Name = "C1CommandReport"
        Me.C1CommandReport.Text = "Report"
        '
        'C1CommandHelp
        '
        Me.C1CommandHelp.Image = CType(resources.GetObject("C1CommandHelp.Image"), System.Drawing.Image)
        Me.C1CommandHelp.Name = "C1CommandHelp"
        Me.C1CommandHelp.Text = "Hilfe"
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.C1CommandRefresh
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.C1CommandAbort
        Me.C1CommandLink1.Delimiter = True
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.C1CommandYAxisAutomatic
        Me.C1CommandLink3.Delimiter = True
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.C1CommandAddToHistory
        Me.C1CommandLink4.Delimiter = True
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.C1CommandClearHistory
        '
        'C1CommandLink6
        '
        Me.C1CommandLink6.Command = Me.C1CommandDisplayMode
        Me.C1CommandLink6.Delimiter = True
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.C1CommandDisplayResolution0
        Me.C1CommandLink8.Delimiter = True
        '
        'C1CommandLink9
        '
        Me.C1CommandLink9.Command = Me.C1CommandDisplayResolution1
        '
        'C1CommandLink10
        '
        Me.C1CommandLink10.Command = Me.C1CommandDisplayResolution2
        '
        'C1CommandLink11
        '
        Me.C1CommandLink11.Command = Me.C1CommandDisplayResolution3
        '
        'C1CommandLink12
        '
        Me.C1CommandLink12.Command = Me.C1CommandSaveAsImage
        Me.C1CommandLink12.Delimiter = True
        '
        'C1CommandLink13
        '
        Me.C1CommandLink13.Command = Me.C1CommandReport
        Me.C1CommandLink13.Delimiter = True
        '
        'C1CommandLink14
        '
        Me.C1CommandLink14.Command = Me.C1CommandHelp
        Me.C1CommandLink14.Delimiter = True
        '
        'PanelScale
        '
        Me.PanelScale.Controls.Add(Me.TrackBarScale)
        Me.PanelScale.Controls.Add(Me.ButtonZeroScale)
        Me.PanelScale.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelScale.Location = New System.Drawing.Point(468, 24)
        Me.PanelScale.Name = "PanelScale"
        Me.PanelScale.Size = New System.Drawing.Size(20, 336)
        Me.PanelScale.TabIndex = 6
        Me.PanelScale.Visible = False
        '
        'TrackBarScale
        '
        Me.TrackBarScale.BackColor = System.Drawing.Color.LightGray
        Me.TrackBarScale.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrackBarScale.LargeChange = 10
        Me.TrackBarScale.Location = New System.Drawing.Point(0, 20)
        Me.TrackBarScale.Maximum = 100
        Me.TrackBarScale.Minimum = -100
        Me.TrackBarScale.Name = "TrackBarScale"
        Me.TrackBarScale.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.TrackBarScale.Size = New System.Drawing.Size(20, 316)
        Me.TrackBarScale.SmallChange = 1
        Me.TrackBarScale.TabIndex = 1
        Me.TrackBarScale.TickFrequency = 10
        Me.TrackBarScale.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.TrackBarScale.TotalMaximum = 2147483647
        Me.TrackBarScale.TotalMinimum = -2147483648
        Me.TrackBarScale.Value = 0
        '
        'ButtonZeroScale
        '
        Me.ButtonZeroScale.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonZeroScale.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonZeroScale.Location = New System.Drawing.Point(0, 0)
        Me.ButtonZeroScale.Name = "ButtonZeroScale"
        Me.ButtonZeroScale.Size = New System.Drawing.Size(20, 20)
        Me.ButtonZeroScale.TabIndex = 0
        Me.ButtonZeroScale.Text = "0"
        '
        'MathPictureBox1
        '
        Me.MathPictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MathPictureBox1.Link = Nothing
        Me.MathPictureBox1.Location = New System.Drawing.Point(0, 24)
        Me.MathPictureBox1.MathCommand = Nothing
        Me.MathPictureBox1.Name = "MathPictureBox1"
        Me.MathPictureBox1.PictureType = "Automatic"
        Me.MathPictureBox1.Size = New System.Drawing.Size(468, 336)
        Me.MathPictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.MathPictureBox1.TabIndex = 7
        Me.MathPictureBox1.TabStop = False
        Me.MathPictureBox1.UseFrontEnd = True
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'RootLocusFunctionControl
        '
        Me.Controls.Add(Me.MathPictureBox1)
        Me.Controls.Add(Me.PanelScale)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "RootLocusFunctionControl"
        Me.Size = New System.Drawing.Size(488, 424)
        Me.PanelBottom.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.PanelY.ResumeLayout(False)
        Me.PanelYLeft.ResumeLayout(False)
        Me.PanelX.ResumeLayout(False)
        Me.PanelXLeft.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelScale.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
