''' <summary>
''' The main window as the program creates it: its menus and toolbars reach the editor, and the
''' settings written at quit are read at the next start.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub MenuCommandPlacesABlockInTheEditor()
        Dim form As EditorForm = newEditorForm()
        Assert.Equal("Neuer Regelkreis", form.Text)
        Dim before As Integer = form.RtEditorControl1.RTEditor.Document.PaintJobs.Count
        menuItem(form, "Werkzeuge", "Block").PerformClick()
        Assert.Equal(before + 1, form.RtEditorControl1.RTEditor.Document.PaintJobs.Count)
        Assert.IsType(Of RTElement)(form.RtEditorControl1.RTEditor.Document.PaintJobs.PaintJobs(before))
    End Sub

    <Fact>
    Public Sub WindowPlaceWrittenAtQuitIsReadAtNextStart()
        Dim form As EditorForm = newEditorForm()
        form.Location = New Point(40, 30)
        form.Size = New Size(800, 600)
        Assert.True(form.doQuit())
        Dim again As New EditorForm()
        again.Show()
        Assert.Equal(New Point(40, 30), again.Location)
        Assert.Equal(New Size(800, 600), again.Size)
    End Sub

End Class
