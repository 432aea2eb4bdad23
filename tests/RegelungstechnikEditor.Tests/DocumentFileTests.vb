''' <summary>
''' A diagram with every kind of element is saved as a .csd (XML in one zlib stream) and opens
''' again with the same elements.
''' </summary>
Public Class DocumentFileTests

    <Fact>
    Public Sub SavedDiagramOpensAgainWithEveryElementKind()
        ' Each placing command is clicked at its coordinates. The test covers every element kind
        ' on the toolbar, gives the picture and the text real content, and links four elements
        ' into a chain. Only then does it save, clear and reload.
        Dim form As EditorForm = newEditorForm()
        Dim ctl As RTEditorControl = form.RtEditorControl1
        Dim doc As GraphicDocument = ctl.RTEditor.Document
        Dim input As RTInput = place(form, form.C1CommandToolsInput, 60, 100)
        Dim sum As RTSumPoint = place(form, form.C1CommandToolsSumPoint, 160, 100)
        Dim block As RTElement = place(form, form.C1CommandToolsElement, 300, 100)
        Dim branch As RTBranchPoint = place(form, form.C1CommandToolsBranchPoint, 450, 100)
        Dim output As RTOutput = place(form, form.C1CommandToolsOutput, 550, 100)
        place(form, form.C1CommandRTMultiplier, 100, 300)
        place(form, form.C1CommandRTDivider, 200, 300)
        Dim picture As RTPictureBox = place(form, form.C1CommandRTPictureBox, 300, 300)
        ' The picture file must exist on disk before loadImage reads it. The one red pixel at (3,
        ' 5) gives the reloaded bitmap a value to compare besides its size.
        Dim file As String = IO.Path.Combine(Environment.CurrentDirectory, "data", "bild.png")
        Using bmp As New Bitmap(64, 32)
            bmp.SetPixel(3, 5, Color.Red)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        picture.loadImage(file)
        Dim text As RTTextBox = place(form, form.C1CommandRTTextBox, 450, 300)
        ' Checks the default text first, so the later value is known to be a real change.
        Assert.Equal("Text", text.PropertyMultiLineTextEntryText.Value)
        ' The new text goes through the row's property-changed event, the same path a value typed
        ' into the pane takes.
        text.PropertyMultiLineTextEntryText.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = "Regelkreis mit PT1"})
        connect(form, input, sum)
        connect(form, sum, block)
        connect(form, block, branch)
        connect(form, branch, output)
        ' Records each paint job as type name and ID, in paint order. Comparing the arrays after
        ' the reload therefore checks kinds, IDs and order in one step.
        Dim kinds As String() = doc.PaintJobs.PaintJobs.Cast(Of Object)().Select(Function(o) o.GetType().Name & ":" & CType(o, GraphicElement).ID).ToArray()

        Dim path As String = IO.Path.Combine(Environment.CurrentDirectory, "data", "kreis.csd")
        ctl.RTEditor.SaveDocumentAs(path)
        Dim bytes As Byte() = IO.File.ReadAllBytes(path)
        ' A zlib stream written with default compression begins with the two header bytes 78 9C.
        ' These bytes show the file is compressed rather than plain XML.
        Assert.Equal(New Byte() {&H78, &H9C}, bytes.Take(2).ToArray())

        form.C1CommandFileNew.PerformClick()
        ' Datei Neu has to leave an empty document, so every element found after the load comes
        ' from the file.
        Assert.Equal(0, ctl.RTEditor.Document.PaintJobs.Count)
        ctl.RTEditor.LoadDocument(path)
        Dim loaded As GraphicDocument = ctl.RTEditor.Document
        Assert.Equal(kinds, loaded.PaintJobs.PaintJobs.Cast(Of Object)().Select(Function(o) o.GetType().Name & ":" & CType(o, GraphicElement).ID).ToArray())
        Dim loadedText As RTTextBox = loaded.PaintJobs.PaintJobs.OfType(Of RTTextBox)().Single()
        Assert.Equal("Regelkreis mit PT1", loadedText.Text)
        Dim loadedPicture As Bitmap = loaded.PaintJobs.PaintJobs.OfType(Of RTPictureBox)().Single()._originalImage
        Assert.Equal(Color.Red.ToArgb(), loadedPicture.GetPixel(3, 5).ToArgb())
        Dim loadedBlock As RTElement = loaded.getElementByID(block.ID)
        Assert.Equal(block.Location, loadedBlock.Location)
        ' The block sits between the sum point and the branch point, so it keeps one incoming and
        ' one outgoing path: two connections.
        Assert.Equal(2, loadedBlock.Connections(Nothing).Count)
    End Sub

End Class
