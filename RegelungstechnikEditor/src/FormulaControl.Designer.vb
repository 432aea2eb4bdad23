Partial Public Class FormulaControl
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

    'Für Windows Form-Designer erforderlich
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents C1ToolBar1 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandRefresh As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents FormulaPropertyControl1 As RegelungstechnikEditor.FormulaPropertyControl
    Friend WithEvents C1CommandAbort As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandReport As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandHelp As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormulaControl))
        Me.C1ToolBar1 = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder
        Me.C1CommandRefresh = New C1.Win.C1Command.C1Command
        Me.C1CommandAbort = New C1.Win.C1Command.C1Command
        Me.C1CommandReport = New C1.Win.C1Command.C1Command
        Me.C1CommandHelp = New C1.Win.C1Command.C1Command
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink
        Me.FormulaPropertyControl1 = New RegelungstechnikEditor.FormulaPropertyControl
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1ToolBar1
        '
        Me.C1ToolBar1.AutoSize = False
        Me.C1ToolBar1.CommandHolder = Me.C1CommandHolder1
        Me.C1ToolBar1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink1, Me.C1CommandLink2, Me.C1CommandLink4, Me.C1CommandLink5})
        Me.C1ToolBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.C1ToolBar1.Name = "C1ToolBar1"
        Me.C1ToolBar1.Size = New System.Drawing.Size(632, 24)
        Me.C1ToolBar1.Text = "Formeln"
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.AddRange(New C1.Win.C1Command.C1Command() {Me.C1CommandRefresh, Me.C1CommandAbort, Me.C1CommandReport, Me.C1CommandHelp})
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
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.C1CommandRefresh
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.C1CommandAbort
        Me.C1CommandLink2.Delimiter = True
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.C1CommandReport
        Me.C1CommandLink4.Delimiter = True
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.C1CommandHelp
        Me.C1CommandLink5.Delimiter = True
        '
        'FormulaPropertyControl1
        '
        Me.FormulaPropertyControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FormulaPropertyControl1.Location = New System.Drawing.Point(0, 24)
        Me.FormulaPropertyControl1.Name = "FormulaPropertyControl1"
        Me.FormulaPropertyControl1.Simulator = Nothing
        Me.FormulaPropertyControl1.Size = New System.Drawing.Size(632, 352)
        Me.FormulaPropertyControl1.TabIndex = 3
        '
        'FormulaControl
        '
        Me.Controls.Add(Me.FormulaPropertyControl1)
        Me.Controls.Add(Me.C1ToolBar1)
        Me.Name = "FormulaControl"
        Me.Size = New System.Drawing.Size(632, 376)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
