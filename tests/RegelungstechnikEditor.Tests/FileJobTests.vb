''' <summary>
''' The Datei jobs of the main window, run through their commands with the file dialogs answered.
''' </summary>
Public Class FileJobTests

    ''' <summary>
    ''' Counts the paint jobs of the editor's current document, which Datei Neu and Open replace.
    ''' </summary>
    Private Function count(ByVal form As EditorForm) As Integer
        Return form.RtEditorControl1.RTEditor.Document.PaintJobs.Count
    End Function

    ''' <summary>
    ''' Test files live in a data folder below the working directory.
    ''' </summary>
    Private Function dataFile(ByVal name As String) As String
        Return IO.Path.Combine(Environment.CurrentDirectory, "data", name)
    End Function

    <Fact>
    Public Sub NewDropsTheDiagram()
        Dim form As EditorForm = newEditorForm()
        place(form, form.C1CommandToolsElement, 200, 150)
        form.C1CommandFileNew.PerformClick()
        Assert.Equal(0, count(form))
        ' An empty diagram carries this title.
        Assert.Equal("Neuer Regelkreis", form.Text)
    End Sub

    <Fact>
    Public Sub SaveAndOpenThroughTheirCommands()
        Dim form As EditorForm = newEditorForm()
        drawPT1Loop(form)
        ' The dialog is answered with a name that has no extension. The save adds .csd, as the
        ' file check shows.
        Dim ui As New Ui With {.FileName = dataFile("kreis")}
        ui.run(Sub() form.C1CommandFileSave.PerformClick())
        Assert.True(IO.File.Exists(dataFile("kreis.csd")))
        ' After a save, the title ends with the file name in square brackets.
        Assert.EndsWith("kreis.csd]", form.Text)

        form.C1CommandFileNew.PerformClick()
        ui.FileName = dataFile("kreis.csd")
        ui.run(Sub() form.C1CommandFileOpen.PerformClick())
        ' The drawn loop comes back as ten paint jobs, and no message box was shown while opening.
        Assert.Equal(10, count(form))
        Assert.Empty(ui.Messages)

        ' A save that fails is passed on, and the diagram stays marked changed.
        place(form, form.C1CommandToolsElement, 200, 350)
        ' The folder does not exist, so writing fails with an IOException. The Save command lets
        ' the exception through and leaves the editor marked dirty.
        form.RtEditorControl1.RTEditor.Document.FileName = dataFile(IO.Path.Combine("fehlt", "kreis.csd"))
        Assert.ThrowsAny(Of IO.IOException)(Sub() form.C1CommandFileSave.PerformClick())
        Assert.True(form.RtEditorControl1.RTEditor.Dirty)
    End Sub

    <Fact>
    Public Sub ImportAddsTheFileToTheDiagramAndExportCsdWritesTheSelection()
        Dim form As EditorForm = newEditorForm()
        place(form, form.C1CommandToolsElement, 200, 150)
        place(form, form.C1CommandToolsSumPoint, 400, 150)
        Dim ui As New Ui With {.FileName = dataFile("summe.csd")}
        ' Only the last placed element, the sum point, is selected, so the export holds just that
        ' element. The later import therefore adds exactly one paint job.
        ui.run(Sub() form.C1CommandFileExportAsCSD.PerformClick())

        form.C1CommandFileNew.PerformClick()
        place(form, form.C1CommandToolsOutput, 100, 100)
        ui.run(Sub() form.C1CommandFileImport.PerformClick())
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        ' The imported element is dropped by a release on the canvas.
        doc.fireMouseUpEvent(doc, New MouseEventArgs(MouseButtons.Left, 0, 300, 300, 0))
        Assert.Equal(2, count(form))
        ' The output placed before the import stays at index 0, and the imported sum point follows
        ' it.
        Assert.IsType(Of RTSumPoint)(doc.PaintJobs.PaintJobs(1))
    End Sub

    <Fact>
    Public Sub ExportsWritePdfAndPng()
        Dim form As EditorForm = newEditorForm()
        drawPT1Loop(form)
        Dim ui As New Ui With {.FileName = dataFile("kreis.pdf")}
        ui.run(Sub() form.C1CommandFileExportAsPDF.PerformClick())
        Dim pdf As String = IO.File.ReadAllText(dataFile("kreis.pdf"), Text.Encoding.ASCII)
        Assert.StartsWith("%PDF-", pdf)
        ' Counts page objects. Requiring a character other than "s" after "/Page" skips the
        ' "/Pages" tree node, so one match means a one-page PDF.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(pdf, "/Type\s*/Page[^s]").Count)

        ui.FileName = dataFile("kreis.png")
        ui.run(Sub() form.C1CommandFileExportAsImage.PerformClick())
        Using png As New Bitmap(dataFile("kreis.png"))
            ' The image is written at the document's pixel size.
            Assert.Equal(form.RtEditorControl1.RTEditor.Document.Size, png.Size)
        End Using
    End Sub

    <Fact>
    Public Sub QuitAsksToSaveAChangedDiagram()
        Dim form As EditorForm = newEditorForm()
        place(form, form.C1CommandToolsElement, 200, 150)
        ' Cancel on the save question stops the quit, and exactly one message is shown.
        Dim ui As New Ui With {.Answer = "Cancel"}
        Dim quit As Boolean = True
        ui.run(Sub() quit = form.doQuit())
        Assert.False(quit)
        Assert.Single(ui.Messages)

        ui.Answer = "No"
        ui.run(Sub() quit = form.doQuit())
        Assert.True(quit)
        ' No quits without writing a file.
        Assert.False(IO.File.Exists(dataFile("neu.csd")))

        ' "Yes" with the save dialog cancelled keeps the window open.
        Call New Ui With {.Answer = "Yes", .FileName = ""}.run(Sub() quit = form.doQuit())
        Assert.False(quit)

        ui.Answer = "Yes"
        ui.FileName = dataFile("neu.csd")
        ui.run(Sub() quit = form.doQuit())
        Assert.True(quit)
        Assert.True(IO.File.Exists(dataFile("neu.csd")))
        ' A successful quit also writes init.xml into the working directory.
        Assert.True(IO.File.Exists(IO.Path.Combine(Environment.CurrentDirectory, "init.xml")))

        ' Closing the window asks once, and "No" quits without saving.
        form.Show()
        place(form, form.C1CommandToolsSumPoint, 300, 150)
        ' The saved bytes taken before the next change. If they are unchanged after the close,
        ' "No" wrote nothing.
        Dim saved As Byte() = IO.File.ReadAllBytes(dataFile("neu.csd"))
        ui.Answer = "No"
        ui.Messages.Clear()
        ui.run(Sub() form.Close())
        ' Takes the quit message that closing the main window posts, so no later dialog sees it.
        Application.DoEvents()
        Assert.Single(ui.Messages)
        Assert.Equal(saved, IO.File.ReadAllBytes(dataFile("neu.csd")))
    End Sub

End Class
