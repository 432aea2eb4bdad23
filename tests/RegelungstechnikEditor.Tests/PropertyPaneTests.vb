''' <summary>
''' The property pane of the editor (the library's PropertyControl) shows the selected element,
''' and an edit in a row reaches the element or is refused.
''' </summary>
Public Class PropertyPaneTests

    <Fact>
    Public Sub PlacedBlockShowsItsCategoriesInThePane()
        Dim form As EditorForm = newEditorForm()
        Dim block As GraphicElement = place(form, form.C1CommandToolsElement, 200, 150)
        ' The pane's top panel holds the categories of the selected element, and placing a block
        ' selects it.
        Dim shown As Control.ControlCollection = form.RtEditorControl1.Properties.SwitchPanel.TopPanel.Controls
        Assert.Contains(block.PropertyCategoryAllgemein, shown.Cast(Of Control)())
        Assert.Contains(block.PropertyCategoryFarben, shown.Cast(Of Control)())
        Assert.Same(block, form.RtEditorControl1.RTEditor.Document.SelectedElement)
    End Sub

    <Fact>
    Public Sub IdRowRenamesAndRefusesATakenOrInvalidId()
        Dim form As EditorForm = newEditorForm()
        Dim first As GraphicElement = place(form, form.C1CommandToolsElement, 200, 150)
        Dim second As GraphicElement = place(form, form.C1CommandToolsElement, 400, 150)
        ' The ID row of the second element, used for every attempt below.
        Dim row As PropertyTextEntry = second.PropertyTextEntryID

        row.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = "regler"})
        Assert.Equal("regler", second.ID)
        Assert.EndsWith("*", form.Text)

        ' Refused values are the first element's ID, an ID that starts with a digit, and one with
        ' a space. Each sets success to False and leaves both the ID and the row at "regler".
        For Each refused As String In New String() {first.ID, "1regler", "reg ler"}
            Dim e As New PropertyChangedEvent With {.newValue = refused}
            row.firePropertyChangedEvent(e)
            Assert.False(e.success)
            Assert.Equal("regler", second.ID)
            Assert.Equal("regler", row.Value)
        Next
    End Sub

    <Fact>
    Public Sub ColourAndFontRowsReachTheElement()
        Dim form As EditorForm = newEditorForm()
        Dim block As GraphicElement = place(form, form.C1CommandToolsElement, 200, 150)
        block.PropertyColorEntryBackColor.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = Color.Red})
        Assert.Equal(Color.Red, block.BackColor)
        Dim f As New Font(FontFamily.GenericSerif, 14)
        ' The Font and color rows take objects, not text, as new values.
        block.PropertyFontEntryFont.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = f})
        Assert.Equal(f, block.Font)
        Assert.EndsWith("*", form.Text)
    End Sub

End Class
