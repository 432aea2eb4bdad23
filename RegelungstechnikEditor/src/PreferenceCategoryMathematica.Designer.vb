Partial Class PreferenceCategoryMathematica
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

    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonTest As System.Windows.Forms.Button
    Friend WithEvents ButtonCopy As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents RadioButtonLaunch As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonListen As System.Windows.Forms.RadioButton
    Friend WithEvents LabelOSLine1 As System.Windows.Forms.Label
    Friend WithEvents LabelOSLine2 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageLaunch As System.Windows.Forms.TabPage
    Friend WithEvents TabPageListen As System.Windows.Forms.TabPage
    Friend WithEvents LabelLinkName As System.Windows.Forms.Label
    Friend WithEvents LabelConnectionTimeout As System.Windows.Forms.Label
    Friend WithEvents ButtonLinkName As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialogProgram As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TextBoxLaunchLinkName As System.Windows.Forms.TextBox
    Friend WithEvents SpinnerLaunchConnectionTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBoxListenLinkName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents SpinnerListenConnectionTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxConnectionTest As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Sie kann mit dem Windows Form-Designer modifiziert werden.  Verwenden Sie
    'nicht den Code-Editor zur Bearbeitung.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PreferenceCategoryMathematica))
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RadioButtonListen = New System.Windows.Forms.RadioButton
        Me.RadioButtonLaunch = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.LabelOSLine2 = New System.Windows.Forms.Label
        Me.LabelOSLine1 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageLaunch = New System.Windows.Forms.TabPage
        Me.SpinnerLaunchConnectionTimeout = New System.Windows.Forms.NumericUpDown
        Me.ButtonLinkName = New System.Windows.Forms.Button
        Me.TextBoxLaunchLinkName = New System.Windows.Forms.TextBox
        Me.LabelConnectionTimeout = New System.Windows.Forms.Label
        Me.LabelLinkName = New System.Windows.Forms.Label
        Me.TabPageListen = New System.Windows.Forms.TabPage
        Me.SpinnerListenConnectionTimeout = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.ComboBoxProtocol = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBoxListenLinkName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ButtonTest = New System.Windows.Forms.Button
        Me.ButtonCopy = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.OpenFileDialogProgram = New System.Windows.Forms.OpenFileDialog
        Me.TextBoxConnectionTest = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.PanelTop.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageLaunch.SuspendLayout()
        CType(Me.SpinnerLaunchConnectionTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageListen.SuspendLayout()
        CType(Me.SpinnerListenConnectionTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Indigo
        Me.PanelTop.Controls.Add(Me.Label1)
        Me.PanelTop.Controls.Add(Me.PictureBox1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(500, 45)
        Me.PanelTop.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 20.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(45, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(179, 45)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Mathematica"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(45, 45)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButtonListen)
        Me.GroupBox1.Controls.Add(Me.RadioButtonLaunch)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 56)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(120, 88)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Verbindung"
        '
        'RadioButtonListen
        '
        Me.RadioButtonListen.Enabled = False
        Me.RadioButtonListen.Location = New System.Drawing.Point(24, 56)
        Me.RadioButtonListen.Name = "RadioButtonListen"
        Me.RadioButtonListen.Size = New System.Drawing.Size(88, 24)
        Me.RadioButtonListen.TabIndex = 1
        Me.RadioButtonListen.Text = "Listen"
        '
        'RadioButtonLaunch
        '
        Me.RadioButtonLaunch.Checked = True
        Me.RadioButtonLaunch.Location = New System.Drawing.Point(24, 24)
        Me.RadioButtonLaunch.Name = "RadioButtonLaunch"
        Me.RadioButtonLaunch.Size = New System.Drawing.Size(88, 24)
        Me.RadioButtonLaunch.TabIndex = 0
        Me.RadioButtonLaunch.TabStop = True
        Me.RadioButtonLaunch.Text = "Launch"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.LabelOSLine2)
        Me.GroupBox2.Controls.Add(Me.LabelOSLine1)
        Me.GroupBox2.Location = New System.Drawing.Point(136, 56)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(352, 88)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Betriebssystem"
        '
        'LabelOSLine2
        '
        Me.LabelOSLine2.Location = New System.Drawing.Point(72, 56)
        Me.LabelOSLine2.Name = "LabelOSLine2"
        Me.LabelOSLine2.Size = New System.Drawing.Size(272, 24)
        Me.LabelOSLine2.TabIndex = 1
        Me.LabelOSLine2.Text = "Windows XP v5.1"
        Me.LabelOSLine2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelOSLine1
        '
        Me.LabelOSLine1.Location = New System.Drawing.Point(72, 24)
        Me.LabelOSLine1.Name = "LabelOSLine1"
        Me.LabelOSLine1.Size = New System.Drawing.Size(272, 24)
        Me.LabelOSLine1.TabIndex = 0
        Me.LabelOSLine1.Text = "x86"
        Me.LabelOSLine1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TabControl1)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 152)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(480, 136)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Parameter"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageLaunch)
        Me.TabControl1.Controls.Add(Me.TabPageListen)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 18)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(474, 115)
        Me.TabControl1.TabIndex = 0
        '
        'TabPageLaunch
        '
        Me.TabPageLaunch.Controls.Add(Me.SpinnerLaunchConnectionTimeout)
        Me.TabPageLaunch.Controls.Add(Me.ButtonLinkName)
        Me.TabPageLaunch.Controls.Add(Me.TextBoxLaunchLinkName)
        Me.TabPageLaunch.Controls.Add(Me.LabelConnectionTimeout)
        Me.TabPageLaunch.Controls.Add(Me.LabelLinkName)
        Me.TabPageLaunch.Location = New System.Drawing.Point(4, 25)
        Me.TabPageLaunch.Name = "TabPageLaunch"
        Me.TabPageLaunch.Size = New System.Drawing.Size(466, 86)
        Me.TabPageLaunch.TabIndex = 0
        Me.TabPageLaunch.Text = "Launch"
        '
        'SpinnerLaunchConnectionTimeout
        '
        Me.SpinnerLaunchConnectionTimeout.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.SpinnerLaunchConnectionTimeout.Location = New System.Drawing.Point(96, 32)
        Me.SpinnerLaunchConnectionTimeout.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.SpinnerLaunchConnectionTimeout.Minimum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.SpinnerLaunchConnectionTimeout.Name = "SpinnerLaunchConnectionTimeout"
        Me.SpinnerLaunchConnectionTimeout.Size = New System.Drawing.Size(112, 22)
        Me.SpinnerLaunchConnectionTimeout.TabIndex = 10
        Me.SpinnerLaunchConnectionTimeout.ThousandsSeparator = True
        Me.SpinnerLaunchConnectionTimeout.Value = New Decimal(New Integer() {10000, 0, 0, 0})
        '
        'ButtonLinkName
        '
        Me.ButtonLinkName.Image = CType(resources.GetObject("ButtonLinkName.Image"), System.Drawing.Image)
        Me.ButtonLinkName.Location = New System.Drawing.Point(424, 8)
        Me.ButtonLinkName.Name = "ButtonLinkName"
        Me.ButtonLinkName.Size = New System.Drawing.Size(32, 24)
        Me.ButtonLinkName.TabIndex = 9
        '
        'TextBoxLaunchLinkName
        '
        Me.TextBoxLaunchLinkName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxLaunchLinkName.Location = New System.Drawing.Point(96, 8)
        Me.TextBoxLaunchLinkName.Name = "TextBoxLaunchLinkName"
        Me.TextBoxLaunchLinkName.Size = New System.Drawing.Size(328, 22)
        Me.TextBoxLaunchLinkName.TabIndex = 2
        Me.TextBoxLaunchLinkName.Text = ""
        '
        'LabelConnectionTimeout
        '
        Me.LabelConnectionTimeout.Location = New System.Drawing.Point(8, 32)
        Me.LabelConnectionTimeout.Name = "LabelConnectionTimeout"
        Me.LabelConnectionTimeout.Size = New System.Drawing.Size(88, 24)
        Me.LabelConnectionTimeout.TabIndex = 1
        Me.LabelConnectionTimeout.Text = "Timeout (ms)"
        Me.LabelConnectionTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLinkName
        '
        Me.LabelLinkName.Location = New System.Drawing.Point(8, 8)
        Me.LabelLinkName.Name = "LabelLinkName"
        Me.LabelLinkName.Size = New System.Drawing.Size(88, 24)
        Me.LabelLinkName.TabIndex = 0
        Me.LabelLinkName.Text = "Programm"
        Me.LabelLinkName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageListen
        '
        Me.TabPageListen.Controls.Add(Me.SpinnerListenConnectionTimeout)
        Me.TabPageListen.Controls.Add(Me.Label4)
        Me.TabPageListen.Controls.Add(Me.ComboBoxProtocol)
        Me.TabPageListen.Controls.Add(Me.Label3)
        Me.TabPageListen.Controls.Add(Me.TextBoxListenLinkName)
        Me.TabPageListen.Controls.Add(Me.Label2)
        Me.TabPageListen.Location = New System.Drawing.Point(4, 25)
        Me.TabPageListen.Name = "TabPageListen"
        Me.TabPageListen.Size = New System.Drawing.Size(466, 86)
        Me.TabPageListen.TabIndex = 1
        Me.TabPageListen.Text = "Listen"
        '
        'SpinnerListenConnectionTimeout
        '
        Me.SpinnerListenConnectionTimeout.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.SpinnerListenConnectionTimeout.Location = New System.Drawing.Point(96, 56)
        Me.SpinnerListenConnectionTimeout.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.SpinnerListenConnectionTimeout.Minimum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.SpinnerListenConnectionTimeout.Name = "SpinnerListenConnectionTimeout"
        Me.SpinnerListenConnectionTimeout.Size = New System.Drawing.Size(112, 22)
        Me.SpinnerListenConnectionTimeout.TabIndex = 12
        Me.SpinnerListenConnectionTimeout.ThousandsSeparator = True
        Me.SpinnerListenConnectionTimeout.Value = New Decimal(New Integer() {10000, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 24)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Timeout (ms)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxProtocol
        '
        Me.ComboBoxProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxProtocol.Items.AddRange(New Object() {"Default", "TCP", "Pipes", "FileMap", "Local", "SharedMemory", "PPC"})
        Me.ComboBoxProtocol.Location = New System.Drawing.Point(96, 32)
        Me.ComboBoxProtocol.Name = "ComboBoxProtocol"
        Me.ComboBoxProtocol.Size = New System.Drawing.Size(272, 24)
        Me.ComboBoxProtocol.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 24)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Protokoll"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxListenLinkName
        '
        Me.TextBoxListenLinkName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxListenLinkName.Location = New System.Drawing.Point(96, 8)
        Me.TextBoxListenLinkName.Name = "TextBoxListenLinkName"
        Me.TextBoxListenLinkName.Size = New System.Drawing.Size(272, 22)
        Me.TextBoxListenLinkName.TabIndex = 4
        Me.TextBoxListenLinkName.Text = "foo"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 24)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Linkname"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonTest
        '
        Me.ButtonTest.Location = New System.Drawing.Point(352, 296)
        Me.ButtonTest.Name = "ButtonTest"
        Me.ButtonTest.Size = New System.Drawing.Size(136, 24)
        Me.ButtonTest.TabIndex = 5
        Me.ButtonTest.Text = "Vebindung testen..."
        '
        'ButtonCopy
        '
        Me.ButtonCopy.Image = CType(resources.GetObject("ButtonCopy.Image"), System.Drawing.Image)
        Me.ButtonCopy.Location = New System.Drawing.Point(8, 296)
        Me.ButtonCopy.Name = "ButtonCopy"
        Me.ButtonCopy.Size = New System.Drawing.Size(32, 24)
        Me.ButtonCopy.TabIndex = 7
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Image = CType(resources.GetObject("ButtonDelete.Image"), System.Drawing.Image)
        Me.ButtonDelete.Location = New System.Drawing.Point(48, 296)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(32, 24)
        Me.ButtonDelete.TabIndex = 8
        '
        'OpenFileDialogProgram
        '
        Me.OpenFileDialogProgram.Title = "Programm"
        '
        'TextBoxConnectionTest
        '
        Me.TextBoxConnectionTest.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxConnectionTest.Location = New System.Drawing.Point(8, 328)
        Me.TextBoxConnectionTest.Multiline = True
        Me.TextBoxConnectionTest.Name = "TextBoxConnectionTest"
        Me.TextBoxConnectionTest.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxConnectionTest.Size = New System.Drawing.Size(480, 152)
        Me.TextBoxConnectionTest.TabIndex = 9
        Me.TextBoxConnectionTest.Text = ""
        Me.TextBoxConnectionTest.WordWrap = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 24)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Rechner:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 24)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "System:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PreferenceCategoryMathematica
        '
        Me.Controls.Add(Me.TextBoxConnectionTest)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.ButtonCopy)
        Me.Controls.Add(Me.ButtonTest)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PanelTop)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "PreferenceCategoryMathematica"
        Me.Size = New System.Drawing.Size(500, 500)
        Me.PanelTop.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageLaunch.ResumeLayout(False)
        CType(Me.SpinnerLaunchConnectionTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageListen.ResumeLayout(False)
        CType(Me.SpinnerListenConnectionTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
