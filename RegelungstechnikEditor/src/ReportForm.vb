''' <summary>
''' Preview of the simulator report: prints it, opens the report's page setup for its Client, the
''' SimulatorForm, and exports the pages as a PDF file.
''' </summary>
Public Class ReportForm
    Inherits GraphicEditorLibIII.PrintPreviewForm

    Friend WithEvents ButtonPDF As ToolStripButton

    Public Sub New()
        MyBase.New()
        ButtonPDF = New ToolStripButton("Als PDF speichern...")
        ToolStrip1.Items.Insert(1, ButtonPDF)
        Me.Text = "Report"
    End Sub

    Protected Overrides Function showPageSetup() As Boolean
        If Not TypeOf Client Is SimulatorForm Then Return False
        Dim p As New ReportPageSetupForm
        p.Document = CType(Client, SimulatorForm)
        If p.ShowDialog(Me) <> DialogResult.OK Then Return False
        p.applyPageSetup()
        Return True
    End Function

    Private Sub ButtonPDF_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPDF.Click
        If Document Is Nothing Then Exit Sub
        Dim sfd As New SaveFileDialog
        sfd.Filter = "PDF (*.pdf)|*.pdf"
        sfd.DefaultExt = ".pdf"
        If sfd.ShowDialog(Me) = DialogResult.OK Then Document.ExportToPDF(sfd.FileName, False)
        sfd.Dispose()
    End Sub
End Class
