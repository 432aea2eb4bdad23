Partial Public Class PropertyCategoryControl
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents PanelHandle As System.Windows.Forms.Panel
    Friend WithEvents PanelHeader As System.Windows.Forms.Panel
    Friend WithEvents PanelBody As System.Windows.Forms.Panel
    Friend WithEvents btnExpand As System.Windows.Forms.Button
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelHandle = New System.Windows.Forms.Panel
        Me.btnExpand = New System.Windows.Forms.Button
        Me.PanelHeader = New System.Windows.Forms.Panel
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.PanelBody = New System.Windows.Forms.Panel
        Me.PanelHandle.SuspendLayout()
        Me.PanelHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelHandle
        '
        Me.PanelHandle.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.PanelHandle.Controls.Add(Me.btnExpand)
        Me.PanelHandle.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelHandle.Location = New System.Drawing.Point(0, 0)
        Me.PanelHandle.Name = "PanelHandle"
        Me.PanelHandle.Size = New System.Drawing.Size(16, 120)
        Me.PanelHandle.TabIndex = 2
        '
        'btnExpand
        '
        Me.btnExpand.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExpand.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExpand.Location = New System.Drawing.Point(3, 4)
        Me.btnExpand.Name = "btnExpand"
        Me.btnExpand.Size = New System.Drawing.Size(10, 10)
        Me.btnExpand.TabIndex = 0
        Me.btnExpand.Text = "-"
        '
        'PanelHeader
        '
        Me.PanelHeader.Controls.Add(Me.LabelDescription)
        Me.PanelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHeader.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanelHeader.ForeColor = System.Drawing.Color.Gray
        Me.PanelHeader.Location = New System.Drawing.Point(16, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Size = New System.Drawing.Size(248, 16)
        Me.PanelHeader.TabIndex = 3
        '
        'LabelDescription
        '
        Me.LabelDescription.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.LabelDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelDescription.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDescription.Location = New System.Drawing.Point(0, 0)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(248, 16)
        Me.LabelDescription.TabIndex = 0
        Me.LabelDescription.Text = "Unbekannt"
        Me.LabelDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelBody
        '
        Me.PanelBody.BackColor = System.Drawing.Color.White
        Me.PanelBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBody.Location = New System.Drawing.Point(16, 16)
        Me.PanelBody.Name = "PanelBody"
        Me.PanelBody.Size = New System.Drawing.Size(248, 104)
        Me.PanelBody.TabIndex = 4
        '
        'PropertyCategoryControl
        '
        Me.Controls.Add(Me.PanelBody)
        Me.Controls.Add(Me.PanelHeader)
        Me.Controls.Add(Me.PanelHandle)
        Me.Name = "PropertyCategoryControl"
        Me.Size = New System.Drawing.Size(264, 120)
        Me.PanelHandle.ResumeLayout(False)
        Me.PanelHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
