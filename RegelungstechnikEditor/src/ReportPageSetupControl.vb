Imports System.Drawing.Printing

''' <summary>
''' Page setup of the simulator report, like the library's PageSetupControl for a GraphicDocument:
''' a printer, the paper format and the page counts (1 to 10), applied to the SimulatorForm by
''' applyPageSetup.
''' </summary>
Public Class ReportPageSetupControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cbDrucker As New ComboBox
    Friend WithEvents ButtonFormat As New Button
    Friend FormatLabel As New Label
    Friend TextBoxHorizontal As New TextBox
    Friend TextBoxVertikal As New TextBox

    Public Sub New()
        MyBase.New()
        cbDrucker.DropDownStyle = ComboBoxStyle.DropDownList
        cbDrucker.SetBounds(0, 0, 220, 21)
        ButtonFormat.Text = "Format ändern..."
        ButtonFormat.SetBounds(230, 0, 110, 21)
        FormatLabel.SetBounds(345, 4, 110, 16)
        Dim l1 As New Label With {.Text = "Seiten horizontal:", .Bounds = New Rectangle(0, 34, 100, 16)}
        TextBoxHorizontal.SetBounds(105, 30, 30, 20)
        Dim l2 As New Label With {.Text = "vertikal:", .Bounds = New Rectangle(150, 34, 50, 16)}
        TextBoxVertikal.SetBounds(205, 30, 30, 20)
        Controls.AddRange(New Control() {cbDrucker, ButtonFormat, FormatLabel, l1, TextBoxHorizontal, l2, TextBoxVertikal})
        Size = New Size(456, 64)
    End Sub

    ''' <summary>
    ''' Set False when the chosen printer is switched or cannot be matched. Only a confirmed paper
    ''' format sets it True again.
    ''' </summary>
    Protected _isValid As Boolean = True
    Public Property isValid() As Boolean
        Get
            Return _isValid
        End Get
        Set(ByVal Value As Boolean)
            _isValid = Value
        End Set
    End Property

    ''' <summary>
    ''' These are working copies that the controls edit. Only applyPageSetup hands them to the
    ''' SimulatorForm.
    ''' </summary>
    Public Property PrinterSettings As PrinterSettings
    Public Property PageSettings As PageSettings

    Protected _simulator As SimulatorForm
    ''' <summary>Takes copies of the simulator's printer and page settings and its page counts.</summary>
    Public Property Document() As SimulatorForm
        Get
            Return _simulator
        End Get
        Set(ByVal Value As SimulatorForm)
            ' _simulator is stored before the printer list fills. The selection made below
            ' therefore already passes the guard in cbDrucker_SelectedIndexChanged.
            _simulator = Value
            If Value Is Nothing Then
                PrinterSettings = Nothing
                PageSettings = Nothing
                HorizontalPageCount = 1
                VerticalPageCount = 1
                _isValid = True
                Exit Property
            End If
            ' The clones let the dialog be cancelled without touching the simulator's settings.
            PrinterSettings = Value.PrinterSettings.Clone
            PageSettings = Value.PageSettings.Clone
            ' Links the cloned page settings to the cloned printer settings, so a printer switch
            ' changes the printer they refer to.
            PageSettings.PrinterSettings = PrinterSettings
            cbDrucker.Items.Clear()
            For Each drucker As String In PrinterSettings.InstalledPrinters
                cbDrucker.Items.Add(drucker)
            Next
            ' A printer that is not installed selects the first entry instead. That selection
            ' renames PrinterSettings through the change handler and blanks the label. With no
            ' printers installed, nothing is selected and the validity flag stays as it was.
            Dim ind As Integer = cbDrucker.Items.IndexOf(PrinterSettings.PrinterName)
            If ind >= 0 Then
                cbDrucker.SelectedIndex = ind
                FormatLabel.Text = PageSettings.PaperSize.PaperName
                _isValid = True
            ElseIf cbDrucker.Items.Count > 0 Then
                cbDrucker.SelectedIndex = 0
                _isValid = False
            End If
            HorizontalPageCount = Value._horizontalPageCount
            VerticalPageCount = Value._verticalPageCount
        End Set
    End Property

    ''' <summary>
    ''' Reading the count also rewrites the box. "25" becomes 10, "abc" and "0" become 1.
    ''' </summary>
    Private Shared Function readCount(ByVal box As TextBox) As Integer
        Dim retVal As Integer = 1
        If Not Integer.TryParse(box.Text, retVal) Then retVal = 1
        retVal = Math.Max(1, Math.Min(10, retVal))
        box.Text = "" & retVal
        Return retVal
    End Function

    Public Property HorizontalPageCount() As Integer
        Get
            Return readCount(TextBoxHorizontal)
        End Get
        Set(ByVal Value As Integer)
            ' The setter does not clamp; clamping happens on the next read.
            TextBoxHorizontal.Text = "" & Value
        End Set
    End Property

    Public Property VerticalPageCount() As Integer
        Get
            Return readCount(TextBoxVertikal)
        End Get
        Set(ByVal Value As Integer)
            TextBoxVertikal.Text = "" & Value
        End Set
    End Property

    ''' <summary>Writes the page counts and the page settings into the SimulatorForm.</summary>
    Public Sub applyPageSetup()
        With _simulator
            ' The counts are written before PageSettings. A changed PageSettings runs the
            ' simulator's applyPageSetup, which then computes _maxWidth and _maxHeight with the
            ' new counts.
            ._horizontalPageCount = HorizontalPageCount
            ._verticalPageCount = VerticalPageCount
            .PageSettings = PageSettings
            .PageSettings.PrinterSettings = PrinterSettings
        End With
    End Sub

    Private Sub ButtonFormat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFormat.Click
        If _simulator Is Nothing Then Exit Sub
        Dim dlg As New PageSetupDialog
        ' The dialog edits a clone, so Cancel leaves PageSettings untouched.
        dlg.PageSettings = PageSettings.Clone
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            PageSettings = dlg.PageSettings
            FormatLabel.Text = PageSettings.PaperSize.PaperName
            _isValid = True
        End If
    End Sub

    Private Sub cbDrucker_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbDrucker.SelectedIndexChanged
        ' Reselecting the current printer leaves the settings and the validity flag as they are.
        If _simulator Is Nothing OrElse PrinterSettings.PrinterName.Equals(cbDrucker.SelectedItem) Then Exit Sub
        PrinterSettings.PrinterName = CStr(cbDrucker.SelectedItem)
        ' After a printer switch, the format label stays empty until ButtonFormat confirms a paper
        ' format.
        FormatLabel.Text = ""
        _isValid = False
    End Sub
End Class
