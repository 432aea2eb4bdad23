''' <summary>
''' Dialog built around one PageSetupControl. The Document, PrinterSettings and PageSettings
''' properties read and write that control's values directly, and applyPageSetup is handed on to the
''' control unchanged. The OK button accepts only when the control reports a valid selection.
''' </summary>
Public Class PageSetupForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Property Document() As GraphicDocument
        Get
            Return PageSetupControl1.Document
        End Get
        Set(ByVal Value As GraphicDocument)
            PageSetupControl1.Document = Value
        End Set
    End Property

    Public Property PrinterSettings() As Drawing.Printing.PrinterSettings
        Get
            Return PageSetupControl1.PrinterSettings
        End Get
        Set(ByVal Value As Drawing.Printing.PrinterSettings)
            PageSetupControl1.PrinterSettings = Value
        End Set
    End Property

    Public Property PageSettings() As System.Drawing.Printing.PageSettings
        Get
            Return PageSetupControl1.PageSettings
        End Get
        Set(ByVal Value As System.Drawing.Printing.PageSettings)
            PageSetupControl1.PageSettings = Value
        End Set
    End Property

    Public Sub applyPageSetup()
        PageSetupControl1.applyPageSetup()
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' With a modal form, DialogResult None keeps the form open, so an invalid choice leaves
        ' the user in the dialog after the message asking for a paper format.
        If PageSetupControl1.isValid Then
            Me.Hide()
            Me.DialogResult = DialogResult.OK
        Else
            MsgBox("Bitte wählen Sie ein Papierformat!", MsgBoxStyle.OKOnly, "Format")
            Me.DialogResult = DialogResult.None
        End If
    End Sub

End Class
