Partial Class PageSetupControl
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog

    Friend WithEvents Label1 As System.Windows.Forms.Label

    Friend WithEvents Label2 As System.Windows.Forms.Label

    Friend WithEvents TextBoxHorizontal As System.Windows.Forms.TextBox

    Friend WithEvents TextBoxVertikal As System.Windows.Forms.TextBox

    Friend WithEvents Label4 As System.Windows.Forms.Label

    Friend WithEvents Label3 As System.Windows.Forms.Label

    Friend WithEvents Label5 As System.Windows.Forms.Label

    Friend WithEvents FormatLabel As System.Windows.Forms.Label

    Friend WithEvents ButtonFormat As System.Windows.Forms.Button

    Friend WithEvents Label6 As System.Windows.Forms.Label

    Friend WithEvents cbDrucker As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxHorizontal = New System.Windows.Forms.TextBox
        Me.TextBoxVertikal = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.FormatLabel = New System.Windows.Forms.Label
        Me.ButtonFormat = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.cbDrucker = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Horizontal"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Vertikal"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxHorizontal
        '
        Me.TextBoxHorizontal.Location = New System.Drawing.Point(72, 8)
        Me.TextBoxHorizontal.Name = "TextBoxHorizontal"
        Me.TextBoxHorizontal.Size = New System.Drawing.Size(32, 20)
        Me.TextBoxHorizontal.TabIndex = 2
        Me.TextBoxHorizontal.Text = ""
        Me.TextBoxHorizontal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxVertikal
        '
        Me.TextBoxVertikal.Location = New System.Drawing.Point(72, 32)
        Me.TextBoxVertikal.Name = "TextBoxVertikal"
        Me.TextBoxVertikal.Size = New System.Drawing.Size(32, 20)
        Me.TextBoxVertikal.TabIndex = 3
        Me.TextBoxVertikal.Text = ""
        Me.TextBoxVertikal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(112, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 24)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Seite(n)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(112, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 24)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Seite(n)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(168, 32)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 24)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Format:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormatLabel
        '
        Me.FormatLabel.Location = New System.Drawing.Point(224, 32)
        Me.FormatLabel.Name = "FormatLabel"
        Me.FormatLabel.Size = New System.Drawing.Size(104, 24)
        Me.FormatLabel.TabIndex = 7
        Me.FormatLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonFormat
        '
        Me.ButtonFormat.Location = New System.Drawing.Point(336, 32)
        Me.ButtonFormat.Name = "ButtonFormat"
        Me.ButtonFormat.Size = New System.Drawing.Size(112, 24)
        Me.ButtonFormat.TabIndex = 8
        Me.ButtonFormat.Text = "Format Ändern..."
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(168, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 24)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Drucker"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbDrucker
        '
        Me.cbDrucker.Location = New System.Drawing.Point(224, 8)
        Me.cbDrucker.Name = "cbDrucker"
        Me.cbDrucker.Size = New System.Drawing.Size(224, 21)
        Me.cbDrucker.TabIndex = 10
        '
        'PageSetupControl
        '
        Me.Controls.Add(Me.cbDrucker)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ButtonFormat)
        Me.Controls.Add(Me.FormatLabel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBoxVertikal)
        Me.Controls.Add(Me.TextBoxHorizontal)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "PageSetupControl"
        Me.Size = New System.Drawing.Size(456, 64)
        Me.ResumeLayout(False)

    End Sub

End Class
