''' <summary>
''' Print preview, print, page setup and preferences of the main window, and the help, about and
''' start-up jobs.
''' </summary>
Public Class PrintJobTests

    <Fact>
    Public Sub PreviewShowsThePagesAndItsPageSetupWidensTheCanvas()
        Dim form As EditorForm = newEditorForm()
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        drawPT1Loop(form)
        doc.Dirty = False
        Dim width As Integer = doc.Width
        Dim pages As New List(Of Integer)
        ' The outer handler runs while the preview is shown. Its page setup is opened and answered
        ' from inside that handler, so both dialogs are nested.
        Call New Ui().run(Of RtPrintPreviewForm)(Sub() form.C1CommandFilePrintPreview.PerformClick(),
            Sub(preview)
                pages.Add(preview.Document.PageCount)
                Call New Ui().run(Of PageSetupForm)(Sub() preview.ButtonPageSetup.PerformClick(),
                    Sub(setup)
                        ' Two pages across turn the one-page document into two pages in the
                        ' preview.
                        setup.PageSetupControl1.HorizontalPageCount = 2
                        setup.btnOK.PerformClick()
                    End Sub)
                pages.Add(preview.Document.PageCount)
                ' Refresh lays out the new pages before Next moves on. StartPage is zero-based,
                ' hence the +1 that records page 2.
                preview.PrintPreviewControl1.Refresh()
                preview.ButtonNext.PerformClick()
                pages.Add(preview.PrintPreviewControl1.StartPage + 1)
            End Sub)
        Assert.Equal(New Integer() {1, 2, 2}, pages.ToArray())
        ' The canvas is widened to exactly two page widths, and the change marks the diagram
        ' dirty.
        Assert.Equal(2 * width, doc.Width)
        Assert.True(doc.Dirty)
    End Sub

    <Fact>
    Public Sub PrintWritesAJobThroughTheDefaultPrinter()
        Dim form As EditorForm = newEditorForm()
        drawPT1Loop(form)
        ' Printing on this system leaves a file in HOME/PDF. The files there are counted first,
        ' and the test waits until there is at least one more.
        Dim outDir As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim before As Integer = If(IO.Directory.Exists(outDir), IO.Directory.GetFiles(outDir).Length, 0)
        form.C1CommandFilePrint.PerformClick()
        waitFor(Function() IO.Directory.Exists(outDir) AndAlso IO.Directory.GetFiles(outDir).Length > before)
    End Sub

    <Fact>
    Public Sub PreferencesChangeDescriptionAndPageCounts()
        Dim form As EditorForm = newEditorForm()
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        Dim height As Integer = doc.Height
        Call New Ui().run(Of PreferencesForm)(Sub() form.C1CommandFilePreferences.PerformClick(),
            Sub(prefs)
                prefs._catAllgemein.TextBoxDescription.Text = "Drehzahlregelung"
                ' Three pages down make the canvas three times as tall as one page.
                prefs._catAllgemein.PageSetupControl1.VerticalPageCount = 3
                prefs.ButtonOk.PerformClick()
            End Sub)
        Assert.Equal("Drehzahlregelung", doc.Description)
        Assert.Equal(3 * height, doc.Height)
        ' The title shows the new description with a star for unsaved changes.
        Assert.Equal("Drehzahlregelung*", form.Text)
    End Sub

    <Fact>
    Public Sub AboutClosesOnAClick()
        Dim form As EditorForm = newEditorForm()
        Dim closed As Boolean = False
        Call New Ui().run(Of AboutForm)(Sub() form.C1CommandHelpAbout.PerformClick(),
            Sub(about)
                Assert.NotNull(about.BackgroundImage)
                ' OnClick is protected, so it is raised by reflection, as a click on the form
                ' would raise it.
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(about, New Object() {EventArgs.Empty})
                closed = Not about.Visible
            End Sub)
        Assert.True(closed)
    End Sub

    <Fact>
    Public Sub StartShowsTheShieldUntilItsTimerCloses()
        Dim form As EditorForm = newEditorForm()
        ' The shield is visible while its timer runs, and the test waits until it is hidden.
        Dim shield As StartupShieldForm = form.startupShield
        Assert.True(shield.Visible)
        Assert.True(form.StartupShieldTimer.Enabled)
        waitFor(Function() Not shield.Visible)
        ' The help namespace ends with this relative path, backslash included.
        Assert.EndsWith("doc\red.chm", form.HelpProvider1.HelpNamespace)
    End Sub

End Class
