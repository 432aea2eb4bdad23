Option Strict On

Imports GraphicEditorLibIII
Imports System.Windows.Forms
Imports System.ComponentModel
Public Class PreferenceCategoryAllgemein
    Inherits System.Windows.Forms.UserControl

    ' Das Editorformular und das Properties Objekt.
    ' Das Eigenschaftsformular braucht sie für den Austausch der Einstellungen mit dem Mutterdialog.
    Friend edForm As EditorForm
    Friend props As PropertiesManager
    Public Sub New()
        ' Zu allererst erzeugt man immer die Komponente durch einen Aufruf der 
        ' Initialisierungsroutine.
        MyBase.New()
        ' Wichtiger Designer-Support-Aufruf
        InitializeComponent()

        ' Initialisieren von irgendetwas neben "InitializeComponent()"

        createAll()

    End Sub


    Public Sub createAll()
        ' Keine Eigentliche Initialisierungsroutine
        ' Einbetten nicht standartmäßig Initialisierter Objekte

    End Sub

    Public Property EditorForm() As EditorForm
        Get
            Return edForm

        End Get
        Set(ByVal Value As EditorForm)
            edForm = Value
        End Set
    End Property

    Public Property Properties() As PropertiesManager
        Get
            Return props
        End Get
        Set(ByVal Value As PropertiesManager)
            props = Value
        End Set
    End Property

    ' Dieses UserControl stellt dem Eigenschaftsformular einen Abschnitt zur
    ' Verfügung, der unter einem Reiter am Parentdialog zum Einschub gelangt.
    ' Es enthält die Allgemeinen Einstellungen für Regelkreise.

    ' diese routine wird über den Verweiß des Formulars aus Aufgerufen und soll
    ' die Dialogeinstellungen auf das Vorgesehene Einstellungsamaß trimmen.
    Friend Sub setPropertiesToDialog()

        ' Without an editor form, the dialog keeps its designer defaults.
        If Not Me.EditorForm Is Nothing Then

            Me.TextBoxDescription.Text = Me.EditorForm.RtEditorControl1.doc.Description

            Me.PageSetupControl1.Document = Me.EditorForm.RtEditorControl1.doc

        End If
    End Sub

    ' diese Routine wird über den Bezug zum Formular aufgerufen und soll die
    ' Einstellungen, die der Benutzer im Dialog getätigt hat, in das Dokument übertragen.
    ' Wurde etwas geändert, wird der .Dirty Status gesetzt.

    Friend Sub getPropertiesFromDialog()
        ' Collects changes from both the description and the page layout, so Dirty is set only
        ' once.
        Dim modi As Boolean = False
        Dim myS, newS As System.Drawing.Printing.PageSettings
        ' EditorForm and doc.Description must not be Nothing here, because this routine does not
        ' check them the way setPropertiesToDialog does.
        If Me.EditorForm.RtEditorControl1.doc.Description.Equals(Me.TextBoxDescription.Text) = False Then
            Me.EditorForm.RtEditorControl1.doc.Description = Me.TextBoxDescription.Text
            modi = True
        End If

        myS = Me.EditorForm.RtEditorControl1.doc.PageSettings
        newS = Me.PageSetupControl1.PageSettings
        ' Any difference in paper name or size, orientation, margins, page counts or printer name
        ' counts as a change. If nothing differs, the page setup is not applied at all.
        If Not myS.PaperSize.PaperName.Equals(newS.PaperSize.PaperName) OrElse _
           myS.PaperSize.Height <> newS.PaperSize.Height OrElse _
           myS.PaperSize.Width <> newS.PaperSize.Width OrElse _
           myS.Landscape <> newS.Landscape OrElse _
           Not myS.Margins.Equals(newS.Margins) OrElse _
           Me.PageSetupControl1.VerticalPageCount <> Me.EditorForm.RtEditorControl1.doc._verticalPageCount OrElse _
            Me.PageSetupControl1.HorizontalPageCount <> Me.EditorForm.RtEditorControl1.doc._horizontalPageCount OrElse _
           Not myS.PrinterSettings.PrinterName.Equals(newS.PrinterSettings.PrinterName) Then
            Me.PageSetupControl1.applyPageSetup()
            modi = True
        End If
        If modi Then
            ' Dirty is set only when a real change was found, so closing the dialog with unchanged
            ' values leaves the document's modified state as it was.
            Me.EditorForm.RtEditorControl1.RTEditor.Dirty = True
        End If
    End Sub


End Class
