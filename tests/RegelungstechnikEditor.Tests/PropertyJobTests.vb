''' <summary>
''' Edits in the rows of the property pane reach the elements and mark the diagram changed;
''' changes that alter the loop's equations drop the cached ones.
''' </summary>
Public Class PropertyJobTests

    <Fact>
    Public Sub NamePositionAndSizeRowsReachTheElement()
        Dim form As EditorForm = newEditorForm()
        Dim block As GraphicElement = place(form, form.C1CommandToolsElement, 200, 150)
        ' Each row's changed event is raised as the pane raises it after an edit, and the element
        ' takes each value.
        block.PropertyTextEntryName.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = "Regler"})
        block.PropertyPointEntryLocation.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = New Point(300, 240)})
        block.PropertySizeEntrySize.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = New Size(150, 80)})
        Assert.Equal("Regler", block.Name)
        Assert.Equal(New Point(300, 240), block.Location)
        Assert.Equal(New Size(150, 80), block.Size)
        ' The star in the title shows the diagram is now marked changed.
        Assert.EndsWith("*", form.Text)
    End Sub

    <Fact>
    Public Sub InputSignalRowSetsTheSignalAndItsFormula()
        Dim form As EditorForm = newEditorForm()
        Dim input As RTInput = place(form, form.C1CommandToolsInput, 100, 100)
        ' Choosing Sprung sets JUMP. The formula becomes v_1 / s in the kernel's box notation,
        ' which is the Laplace transform of a step of height v_1.
        input.PropertyListEntrySignal.Value = "Sprung"
        Assert.Equal(RTInputSignal.JUMP, input.InputSignal)
        Assert.Equal("(\!\(v\_1\) / s)", input.Formula.Expression)
    End Sub

    <Fact>
    Public Sub LoopChangesDropTheCachedEquations()
        Dim form As EditorForm = newEditorForm()
        Dim ctl As RTEditorControl = form.RtEditorControl1
        Dim block As RTElement = drawPT1Loop(form)
        Dim doc As GraphicDocument = ctl.RTEditor.Document
        ' Built without a progress form and set as the cached equations, so the test can tell
        ' whether a change drops them.
        Dim cached As New TransformedEquations(ctl, Nothing)
        ctl.Equations = cached
        ' The user clicks the block, so the pane shows its rows.
        Dim m As New Point(block.X + block.Width \ 2, block.Y + block.Height \ 2)
        doc.fireMouseDownEvent(doc, New MouseEventArgs(MouseButtons.Left, 1, m.X, m.Y, 0))
        doc.fireMouseUpEvent(doc, New MouseEventArgs(MouseButtons.Left, 1, m.X, m.Y, 0))
        ' A new Kp value keeps the equations' structure, so the cache stays. Changing the block
        ' type to PT2 alters them, so the cache becomes Nothing.
        block.PropertyVariableNumericValueKP.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = "3"})
        Assert.Same(cached, ctl.Equations)
        block.PropertyListEntryType.Value = "PT2"
        Assert.Null(ctl.Equations)

        ctl.Equations = cached
        ' Deleting the selected block drops the cache as well.
        doc.Dirty = False
        form.C1CommandEditDelete.PerformClick()
        Assert.Null(ctl.Equations)
    End Sub

    <Fact>
    Public Sub PictureRowLoadsTheChosenPicture()
        Dim form As EditorForm = newEditorForm()
        form.Show()
        Dim picture As RTPictureBox = place(form, form.C1CommandRTPictureBox, 200, 150)
        Dim file As String = IO.Path.Combine(Environment.CurrentDirectory, "data", "bild.png")
        Using bmp As New Bitmap(64, 32)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        Dim ui As New Ui With {.FileName = file}
        ' The row's button opens the file dialog, which Ui answers with the saved file.
        ui.run(Sub() picture.PropertyTextActionEntryImagePath.ActionButton.PerformClick())
        ' The element ends up one pixel smaller than the image in each direction: 64 by 32 gives
        ' 63 by 31, and later 40 by 20 gives 39 by 19.
        Assert.Equal(New Size(63, 31), picture.Size)
        Assert.Equal(file, picture.PropertyTextActionEntryImagePath.Value)
        Assert.EndsWith("*", form.Text)

        ' A path typed into the row loads that picture, whatever the case of its extension.
        Dim typed As String = IO.Path.Combine(Environment.CurrentDirectory, "data", "bild2.PNG")
        Using bmp As New Bitmap(40, 20)
            bmp.Save(typed, Imaging.ImageFormat.Png)
        End Using
        ' The typed path ends in .PNG in capitals and is still loaded.
        picture.PropertyTextActionEntryImagePath.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = typed})
        Assert.Equal(New Size(39, 19), picture.Size)
    End Sub

    <Fact>
    Public Sub PageSetupCommandTurnsThePagesAndCountsThem()
        Dim form As EditorForm = newEditorForm()
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        ' A new document starts in portrait, taller than it is wide.
        Assert.True(doc.Height > doc.Width)
        Dim portrait As Size = doc.Size
        Call New Ui().run(Of PageSetupForm)(Sub() form.C1CommandFilePageSetup.PerformClick(),
            Sub(setup)
                setup.PageSetupControl1.PageSettings.Landscape = True
                setup.PageSetupControl1.VerticalPageCount = 2
                setup.btnOK.PerformClick()
            End Sub)
        Assert.True(doc.PageSettings.Landscape)
        Assert.Equal(2, doc._verticalPageCount)
        Assert.True(doc.Width > portrait.Width)
        ' In landscape, the printable height of one page is the paper's width minus the left and
        ' right margins. For example, 827 minus two margins of 100 gives 627, so two pages down
        ' make 1254.
        Assert.Equal(2 * (doc.PageSettings.PaperSize.Width - doc.PageSettings.Margins.Left - doc.PageSettings.Margins.Right), doc.Height)
    End Sub

End Class
