''' <summary>
''' Forwards document, printer and page settings straight to the embedded page setup control, so
''' callers set and read them through the dialog. The OK button accepts only a selection the control
''' reports as valid.
''' </summary>
Public Class ReportPageSetupForm

    Public Property Document() As SimulatorForm
        Get
            Return PageSetupControl1.Document
        End Get
        Set(ByVal Value As SimulatorForm)
            PageSetupControl1.Document = Value
        End Set
    End Property

    Public Property PrinterSettings() As System.Drawing.Printing.PrinterSettings
        Get
            Return PageSetupControl1.PrinterSettings
        End Get
        Set(ByVal Value As System.Drawing.Printing.PrinterSettings)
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

    ''' <summary>
    ''' A modal dialog closes when DialogResult is set to anything other than None, so this handler
    ''' decides whether the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If PageSetupControl1.isValid Then
            Me.Hide()
            Me.DialogResult = DialogResult.OK
        Else
            MsgBox("Bitte wählen Sie ein Papierformat!", , "Format")
            ' Setting None keeps the dialog open after the paper-format warning, so the user can
            ' correct the choice.
            Me.DialogResult = DialogResult.None
        End If
        
    End Sub

End Class
