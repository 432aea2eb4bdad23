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

    ''' <summary>
    ''' Runs a placing command of the main window and drops the element that follows the mouse at
    ''' (x, y) with a mouse up, as a click on the canvas does.
    ''' </summary>
    Friend Function place(ByVal form As EditorForm, ByVal command As C1.Win.C1Command.C1Command, ByVal x As Integer, ByVal y As Integer) As GraphicElement
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        command.PerformClick()
        Dim ge As GraphicElement = CType(doc.PaintJobs.PaintJobs(doc.PaintJobs.Count - 1), GraphicElement)
        Dim e As New MouseEventArgs(MouseButtons.Left, 0, x, y, 0)
        doc.fireMouseMoveEvent(doc, e)
        doc.fireMouseUpEvent(doc, e)
        Return ge
    End Function

    ''' <summary>
    ''' A connection from a free connection point of one element to a free one of another, as the
    ''' editor builds it when the user draws it: an RTPathElement of two path points.
    ''' </summary>
    Friend Function connect(ByVal form As EditorForm, ByVal source As GraphicElement2, ByVal target As GraphicElement2) As RTPathElement
        Dim ctl As RTEditorControl = form.RtEditorControl1
        Dim doc As GraphicDocument = ctl.RTEditor.Document
        Dim path As New RTPathElement(doc, 1, ArrowType.SINGLE_ARROW)
        path.ContextMenu = ctl.C1ContextMenuPath
        path.GraphicElements.Add(New RTRoundPathPoint(doc) With {.ContextMenu = ctl.C1ContextMenuPathPoint})
        path.GraphicElements.Add(New RTRoundPathPoint(doc) With {.ContextMenu = ctl.C1ContextMenuPathPoint})
        doc.PaintJobs.Add(path)
        path.StartPathPoint.ConnectTo(freePoint(source, target))
        path.EndPathPoint.ConnectTo(freePoint(target, source))
        Return path
    End Function

    ''' <summary>The free connection point of ge nearest to the other element, as a user picks it.</summary>
    Private Function freePoint(ByVal ge As GraphicElement2, ByVal other As GraphicElement) As ConnectionPoint
        Dim aim As New Point(other.X + other.Width \ 2, other.Y + other.Height \ 2)
        Return ge.ConnectionPoints.Cast(Of ConnectionPoint)().Where(Function(cp) cp.Connections.Count = 0).OrderBy(
            Function(cp)
                Dim p As Point = cp.PointToDocument(New Point(0, 0))
                Return (p.X - aim.X) ^ 2 + (p.Y - aim.Y) ^ 2
            End Function).First()
    End Function

    ''' <summary>
    ''' The loop of a PT1 block with negative feedback, drawn in the main window: reference input w,
    ''' sum point, PT1 block, branch point and output, the branch fed back to the sum point.
    ''' </summary>
    Friend Function drawPT1Loop(ByVal form As EditorForm) As RTElement
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        Dim input As RTInput = place(form, form.C1CommandToolsInput, 60, 100)
        Dim sum As RTSumPoint = place(form, form.C1CommandToolsSumPoint, 160, 100)
        Dim block As RTElement = place(form, form.C1CommandToolsElement, 300, 100)
        Dim branch As RTBranchPoint = place(form, form.C1CommandToolsBranchPoint, 450, 100)
        Dim output As RTOutput = place(form, form.C1CommandToolsOutput, 550, 100)
        block.PropertyListEntryType.Value = "PT1"
        connect(form, input, sum)
        connect(form, sum, block)
        connect(form, block, branch)
        connect(form, branch, output)
        Dim feedback As RTPathElement = connect(form, branch, sum)
        feedback.PropertyListEntryPathSumming.Value = "Negativ"
        feedback.PropertyBooleanEntryFeedbackPath.Value = True
        Return block
    End Function

    ''' <summary>Sets the Mathematica preferences as the preferences page does after a test.</summary>
    Friend Sub connectKernel(ByVal form As EditorForm)
        With form.RtEditorControl1.PrefProperties
            .setPropertyBoolean("PREF_MATHEMATICA_ISINITIALIZED", True)
            .setPropertyString("PREF_MATHEMATICA_CONNECTIONSTRING", "-linkmode launch -linkname 'math'")
        End With
    End Sub

    ''' <summary>Lets the form's timers run until done is True, at most for ten seconds.</summary>
    Friend Sub waitFor(ByVal done As Func(Of Boolean))
        Dim until As DateTime = DateTime.Now.AddSeconds(10)
        While Not done() AndAlso DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(done())
    End Sub

    ''' <summary>
    ''' Clicks the X server's pointer (xdotool) clicks times at a point of a shown control, 200 ms
    ''' apart, while the program takes each event as it comes.
    ''' </summary>
    Friend Sub xclick(ByVal ctrl As Control, ByVal pt As Point, ByVal clicks As Integer)
        Dim s As Point = ctrl.PointToScreen(pt)
        Dim x As Diagnostics.Process = Diagnostics.Process.Start("xdotool", String.Format("sleep 1 mousemove --sync {0} {1} click --repeat {2} --delay 200 1 sleep 1", s.X, s.Y, clicks))
        While Not x.HasExited
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>Raises a control's protected event method, as the user's focus or click does.</summary>
    Friend Sub raise(ByVal ctrl As Control, ByVal method As String)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctrl, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Draws the PT1 loop, sets the kernel up, starts the simulation from the main window and runs
    ''' body while the simulator window is open.
    ''' </summary>
    Friend Function simulate(ByVal body As Action(Of SimulatorForm)) As EditorForm
        Dim form As EditorForm = newEditorForm()
        drawPT1Loop(form)
        connectKernel(form)
        Call New Ui().run(Of SimulatorForm)(Sub() form.C1CommandSimulatorStart.PerformClick(), body)
        Return form
    End Function

    ''' <summary>Waits until the picture box of a plot shows a command that holds the text.</summary>
    Friend Function plotted(ByVal box As RTMathPictureBox, ByVal text As String) As String
        Dim until As DateTime = DateTime.Now.AddSeconds(10)
        While Not (box.MathCommand IsNot Nothing AndAlso box.MathCommand.Contains(text)) AndAlso DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(box.MathCommand IsNot Nothing AndAlso box.MathCommand.Contains(text), "plot command without " & text & ": " & box.MathCommand)
        Return box.MathCommand
    End Function

End Module
