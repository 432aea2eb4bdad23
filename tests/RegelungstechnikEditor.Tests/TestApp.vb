''' <summary>
''' Starts the program's parts as EditorForm does, in a fresh working folder, so that no init.xml
''' of another run is read.
''' </summary>
Friend Module TestApp

    Friend Function newWorkingFolder() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "rte-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "data"))
        Environment.CurrentDirectory = dir
        Return dir
    End Function

    Friend Function newEditorForm() As EditorForm
        newWorkingFolder()
        Return New EditorForm()
    End Function

    ''' <summary>The item of the main menu's submenu with the given captions.</summary>
    Friend Function menuItem(ByVal form As EditorForm, ByVal menu As String, ByVal item As String) As ToolStripMenuItem
        For Each top As ToolStripMenuItem In form.C1MainMenu1.Items
            If top.Text = menu Then
                For Each i As ToolStripItem In top.DropDownItems
                    If i.Text = item Then Return CType(i, ToolStripMenuItem)
                Next
            End If
        Next
        Return Nothing
    End Function

End Module
