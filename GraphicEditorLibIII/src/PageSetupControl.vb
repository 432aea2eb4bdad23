' Lets the user choose a printer, a paper format and how many pages wide and high the printout of
' a GraphicDocument spans, then writes those choices back to that document. Setting Document
' clones the document's printer and page settings in docChanged(), fills the printer list and
' loads the page counts. Printer and format edits go only to these clones. applyPageSetup() copies
' them and the page counts back into the document, so Document must be set to a non-null value
' before it is called.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

''' <summary>Ein Panel in dem 
''' 1. ausgewählt wird wieviel Seiten bei einem AllPagesPrintout verwendet
'''    werden und ob das Dokument größer oder kleiner erstellt werden soll.
''' 2. ein Drucker ausgewählt wird.
''' 2. das Papierformat eingestellt wird.
''' 3. weitere Druckereinstellungen vorgenommen werden.</summary>
Public Class PageSetupControl
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' createAll has an empty body, so only the designer-built components exist after
        ' construction.
        createAll()
    End Sub

    Protected _isValid As Boolean = True
    ''' <summary>Wird von docChanged() auf True gesetzt. Zeigt an, ob ein gültiger Drucker 
    ''' ausgewählt worden ist.</summary>
    Public Property isValid() As Boolean
        Get 
            Return _isValid
        End Get
        Set(ByVal vIsValid As Boolean)
            _isValid = vIsValid
        End Set
    End Property

    Protected doc As GraphicDocument
    ''' <summary>Auf dieses GraphicDocument wird die jetzige Einstellung angewendet.</summary>
    Public Property Document() As GraphicDocument
        Get
            Return doc
        End Get
        Set(ByVal vdoc As GraphicDocument)
            doc = vdoc
            If doc Is Nothing Then
                ' With no document the settings are cleared and the counts reset to 1. Both
                ' setters raise their change events here, because a non-null old value never
                ' equals Nothing.
                PrinterSettings = Nothing
                PageSettings = Nothing
                TextBoxHorizontal.Text = "1"
                TextBoxVertikal.Text = "1"
                _isValid = True
            Else
                docChanged() 'füllt PrinterSettings und PageSettings
            End If
        End Set
    End Property


#Region "docChanged()"
    ''' <summary>Wird aufgerufen wenn das Dokument geändert wurde.
    ''' Übernimmt die Druckereinstellungen vom Dokument und schreibt sie hier rein:
    ''' PageSettings.PaperSize, ...Horizontal, ...Vertikal, ...Orientation; cbDrucker,
    ''' PrinterSettings.</summary>
    Protected Sub docChanged()
        ' Clone returns Object and is assigned without a cast. Edits go to these copies, so the
        ' document keeps its own settings until applyPageSetup().
        PrinterSettings = doc.PrinterSettings.Clone
        PageSettings = doc.PageSettings.Clone
        ' The page settings are pointed at the cloned printer settings, so a later change of
        ' PrinterName is seen through PageSettings too.
        PageSettings.PrinterSettings = PrinterSettings

        With Drawing.Printing.PrinterSettings.InstalledPrinters
            cbDrucker.Items.Clear()
            Dim drucker As String
            For Each drucker In Drawing.Printing.PrinterSettings.InstalledPrinters
                cbDrucker.Items.Add(drucker)
            Next


            'Stelle fest welcher Drucker ausgewählt werden soll
            Dim ind As Integer = 0
            Dim druckerName As String
            ' ind counts the printers passed before a match. If no name matches, the loop ends
            ' with ind equal to Count (3 printers, no match, ind = 3), and the Else branch runs.
            For Each druckerName In Drawing.Printing.PrinterSettings.InstalledPrinters
                If PrinterSettings.PrinterName.Equals(druckerName) Then Exit For
                ind += 1
            Next

            'Gib den Drucker aus, soweit gefunden
            If ind >= 0 AndAlso ind < .Count Then
                ' Items were just cleared, so SelectedIndex was -1 and this assignment raises
                ' cbDrucker_SelectedIndexChanged. That handler clears FormatLabel and sets
                ' _isValid to False, which is why the next two lines set them again afterwards.
                cbDrucker.SelectedIndex = ind
                FormatLabel.Text = PageSettings.PaperSize.PaperName
                _isValid = True 'PageSettings noch nicht übernommen!
            Else
                If cbDrucker.Items.Count > 0 Then
                    cbDrucker.SelectedIndex = 0
                    PrinterSettings.PrinterName = cbDrucker.Items(0)
                End If
                _isValid = False
            End If

            ' The page counts only land in the text boxes; their getters clamp them on the next
            ' read.
            HorizontalPageCount = doc._horizontalPageCount
            VerticalPageCount = doc._verticalPageCount
        End With

    End Sub
#End Region


#Region "Properties"
    Protected _printerSettings As New PrinterSettings
    Public Property PrinterSettings() As PrinterSettings
        Get
            Return _printerSettings
        End Get
        Set(ByVal Value As PrinterSettings)
            Dim oldValue As PrinterSettings = _printerSettings
            _printerSettings = value


            ' The field is assigned in every case; only the events are skipped when the old value
            ' Equals the new one.
            If Not oldValue Is Nothing AndAlso oldValue.Equals(value) Then Exit Property

            OnPrinterSettingsChanged(Me, value)
            RaiseEvent PrinterSettingsChanged(Me, value)
        End Set
    End Property

    Protected _pageSettings As New PageSettings
    Public Property PageSettings() As PageSettings
        Get
            Return _pageSettings
        End Get
        Set(ByVal Value As PageSettings)
            Dim oldValue As PageSettings = _pageSettings
            _pageSettings = value


            If Not oldValue Is Nothing AndAlso oldValue.Equals(value) Then Exit Property

            OnPageSettingsChanged(Me, value)
            RaiseEvent PageSettingsChanged(Me, value)
        End Set
    End Property
#End Region


#Region "events"
    Public Event PrinterSettingsChanged(ByVal sender As PageSetupControl, ByVal ps As PrinterSettings)
    ''' <summary>
    ''' This is called before PrinterSettingsChanged is raised, so an override sees the new value
    ''' first.
    ''' </summary>
    Public Overridable Sub OnPrinterSettingsChanged(ByVal sender As PageSetupControl, ByVal ps As PrinterSettings)

    End Sub

    Public Event PageSettingsChanged(ByVal sender As PageSetupControl, ByVal ps As PageSettings)
    Public Overridable Sub OnPageSettingsChanged(ByVal sender As PageSetupControl, ByVal ps As PageSettings)

    End Sub
#End Region

    Public Sub createAll()
    End Sub

#Region "Horizontal und Vertikal Seiten"
    Public Property HorizontalPageCount() As Integer
        Get
            ' The text box is parsed and held to 1..10, and any corrected value is written back
            ' into it. "15" gives 10, "0" gives 1, and "abc" makes Parse throw, leaving retVal at
            ' 1.
            Dim retVal As Integer = 1
            Try
                retVal = Integer.Parse(TextBoxHorizontal.Text)
                If retVal > 10 Then
                    retVal = 10
                    TextBoxHorizontal.Text = "" & retVal
                End If
                If retVal < 1 Then
                    retVal = 1
                    TextBoxHorizontal.Text = "" & retVal
                End If
            Catch ex As Exception
                'lasse Const zurück
                TextBoxHorizontal.Text = "" & retVal
            End Try
            Return retVal
        End Get
        Set(ByVal vHorizontalPageCount As Integer)
            ' No range check is done here; a value outside 1..10 is corrected on the next read.
            TextBoxHorizontal.Text = "" & vHorizontalPageCount
         End Set
    End Property
    Public Property VerticalPageCount() As Integer
        Get
            Dim retVal As Integer = 1
            Try
                retVal = Integer.Parse(TextBoxVertikal.Text)
                If retVal > 10 Then
                    retVal = 10
                    TextBoxVertikal.Text = "" & retVal
                End If
                If retVal < 1 Then
                    retVal = 1
                    TextBoxVertikal.Text = "" & retVal
                End If
            Catch ex As Exception
                'lasse Const zurück
                TextBoxVertikal.Text = "" & retVal
            End Try
            Return retVal
        End Get
        Set(ByVal vVerticalPageCount As Integer)
            TextBoxVertikal.Text = "" & vVerticalPageCount
        End Set
    End Property
#End Region

    ''' <summary>Wendet die Druckeinstellungen auf das Printdokument an.</summary>
    Public Sub applyPageSetup()
        With doc
            ' Reading the count properties also rewrites the text boxes with the clamped values.
            ._horizontalPageCount = HorizontalPageCount
            ._verticalPageCount = VerticalPageCount
            ' The control's PageSettings object itself is handed to the document, and it is then
            ' tied to the control's PrinterSettings.
            .PageSettings = PageSettings
            .PageSettings.PrinterSettings = PrinterSettings
        End With
    End Sub


    Private Sub ButtonFormat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFormat.Click
        If doc Is Nothing Then Exit Sub
        'konvertiere Margin in cm
        Dim ps As PageSettings = PageSettings.Clone
        With ps
            ' Each margin is scaled by 2.54, for example 100 becomes 254.
            .Margins.Top = .Margins.Top * 2.54
            .Margins.Bottom = .Margins.Bottom * 2.54
            .Margins.Left = .Margins.Left * 2.54
            .Margins.Right = .Margins.Right * 2.54
        End With

        PageSetupDialog1.PageSettings = ps
        Dim ok As DialogResult = PageSetupDialog1.ShowDialog(Me)
        If ok = DialogResult.OK Then
            ' Only OK replaces PageSettings with the edited clone. Because that is a different
            ' object, PageSettingsChanged is raised.
            PageSettings = ps
            FormatLabel.Text = PageSettings.PaperSize.PaperName
            isValid = True 'PageSettings noch nicht übernommen!
        End If
    End Sub

    Private Sub cbDrucker_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbDrucker.SelectedIndexChanged
        If doc Is Nothing Then Exit Sub
        ' The name is written into the PrinterSettings shared with PageSettings. The format label
        ' is then cleared and isValid stays False until a format is chosen through ButtonFormat.
        PrinterSettings.PrinterName = cbDrucker.Items(CType(cbDrucker.SelectedIndex, Integer))

        FormatLabel.Text = ""

        _isValid = False 'PageSettings noch nicht übernommen!
    End Sub

End Class
