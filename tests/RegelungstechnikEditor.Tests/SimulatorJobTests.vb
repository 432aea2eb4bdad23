''' <summary>
''' The simulator jobs from the main window, with the kernel stand-in that answers every command
''' unevaluated: what the program sends to the kernel is what the picture boxes show.
''' </summary>
Public Class SimulatorJobTests

    <Fact>
    Public Sub UnsetKernelOpensTheMathematicaPanelFirst()
        Dim form As EditorForm = newEditorForm()
        drawPT1Loop(form)
        Dim opened As Boolean = False
        Dim ui As New Ui()
        ' The first start is cancelled in the preferences dialog, so the simulator window must not
        ' open.
        ui.onShown(Of PreferencesForm)(Sub(prefs) prefs.ButtonCancel.PerformClick())
        ui.onShown(Of SimulatorForm)(Sub(sim) opened = True)
        ui.run(Sub() form.C1CommandSimulatorStart.PerformClick())
        Assert.False(opened)

        Dim answers As String = Nothing
        ui = New Ui()
        ' Second start: the Mathematica panel is shown first. The link name is set to the
        ' program's own assembly, the connection is tested, and OK stores it.
        ui.onShown(Of PreferencesForm)(
            Sub(prefs)
                Assert.True(prefs._catMathematica.Visible)
                prefs._catMathematica.TextBoxLaunchLinkName.Text = GetType(EditorForm).Assembly.Location
                prefs._catMathematica.ButtonTest.PerformClick()
                answers = prefs._catMathematica.TextBoxConnectionTest.Text
                prefs.ButtonOk.PerformClick()
            End Sub)
        ui.onShown(Of SimulatorForm)(Sub(sim) opened = True)
        ui.run(Sub() form.C1CommandSimulatorStart.PerformClick())
        ' The test's reply text contains $Version, and the simulator then opens.
        Assert.Contains("$Version", answers)
        Assert.True(opened)
        ' OK records the kernel as set up and stores a connection string with launch mode.
        Assert.True(form.RtEditorControl1.PrefProperties.getPropertyBoolean("PREF_MATHEMATICA_ISINITIALIZED"))
        Assert.Contains("-linkmode launch", form.RtEditorControl1.PrefProperties.getPropertyString("PREF_MATHEMATICA_CONNECTIONSTRING"))
    End Sub

    <Fact>
    Public Sub IntegrityCheckRefusesABrokenLoop()
        ' A lone block and two unlinked outputs fail the integrity check. A message is shown, the
        ' simulator stays closed, and no equations are kept.
        Dim form As EditorForm = newEditorForm()
        connectKernel(form)
        place(form, form.C1CommandToolsElement, 200, 150)
        place(form, form.C1CommandToolsOutput, 400, 150)
        place(form, form.C1CommandToolsOutput, 400, 300)
        Dim opened As Boolean = False
        Dim ui As New Ui()
        ui.onShown(Of SimulatorForm)(Sub(sim) opened = True)
        ui.run(Sub() form.C1CommandSimulatorStart.PerformClick())
        Assert.False(opened)
        Assert.NotEmpty(ui.Messages)
        Assert.Null(form.RtEditorControl1.Equations)
    End Sub

    <Fact>
    Public Sub ProgressCancelAbortsTheKernel()
        Dim form As EditorForm = newEditorForm()
        Dim ctl As RTEditorControl = form.RtEditorControl1
        connectKernel(form)
        ctl.createMathKernel()
        ' Cancel on the progress form drops the kernel, leaving MathKernel as Nothing.
        Dim progress As New SimulatorProgressForm(ctl, 1)
        ctl.SimulatorProgress = progress
        progress.Show()
        progress.ButtonCancel.PerformClick()
        Assert.Null(ctl.MathKernel)
    End Sub

    <Fact>
    Public Sub ResponseDisplayMenuOffersEachInputsCurves()
        Dim items As String() = Nothing
        Dim command As String = Nothing
        simulate(Sub(sim)
                     Dim fc As FunctionControl = sim.FunctionControlResponse
                     ' plotted returns the picture box's command once it holds the given text. The
                     ' response first shows a plain Plot[.
                     plotted(fc.MathPictureBox1, "Plot[")
                     sim.C1CommandQuasiInputFunction.PerformClick()
                     ' The quasi input function changes the curve, which is drawn in blue.
                     plotted(fc.MathPictureBox1, "RGBColor[0,0,1]")
                     ' The menu is built when it opens.
                     fc.C1CommandDisplayMode.OnPopup()
                     items = fc.C1CommandDisplayMode.CommandLinks.Select(Function(l) l.Command.Text).ToArray()
                     Dim disturbance As C1.Win.C1Command.C1Command = fc.C1CommandDisplayMode.CommandLinks.Last().Command
                     ' The last item is a curve of input0, drawn in red as a list plot.
                     disturbance.PerformClick()
                     command = plotted(fc.MathPictureBox1, "RGBColor[1,0,0]")
                     Assert.Equal("input0", sim._displayResponseFunction)
                 End Sub)
        ' Four items are offered, one of them naming input0.
        Assert.Equal(4, items.Length)
        Assert.Contains(items, Function(t) t.Contains("input0"))
        Assert.StartsWith("Plot[{", command)
    End Sub

    <Fact>
    Public Sub EachTabSendsItsPlotCommand()
        Dim commands As New Dictionary(Of String, String)
        simulate(Sub(sim)
                     ' Each tab is selected before its commands run, and each picture box must
                     ' then show the kernel function of that view.
                     sim.TabControl1.SelectedTab = sim.TabPageNyquist
                     sim.FunctionControlNyquist.C1CommandRefresh.PerformClick()
                     commands("nyquist") = plotted(sim.FunctionControlNyquist.MathPictureBox1, "Nyquist[")

                     sim.TabControl1.SelectedTab = sim.TabPageBode
                     sim.C1CommandBodeAmplitude.PerformClick()
                     commands("amplitude") = plotted(sim.FunctionControlBode.MathPictureBox1, "BodeAmplitude[")
                     sim.C1CommandBodePhase.PerformClick()
                     commands("phase") = plotted(sim.FunctionControlBode.MathPictureBox1, "BodePhase[")
                     sim.C1CommandBodeBoth.PerformClick()
                     commands("both") = plotted(sim.FunctionControlBode.MathPictureBox1, " = Bode[")

                     sim.TabControl1.SelectedTab = sim.TabPageRootLocus
                     sim.C1CommandRootLocus.PerformClick()
                     commands("rootlocus") = plotted(sim.FunctionControlRootLocus.MathPictureBox1, "RootLocusPlot[")
                     sim.C1CommandRootLocus3DAmplitude.PerformClick()
                     commands("3d") = plotted(sim.FunctionControlRootLocus.MathPictureBox1, "RootLocusPlot3DAmplitude[")
                     sim.C1CommandRootLocusContourPhase.PerformClick()
                     commands("contour") = plotted(sim.FunctionControlRootLocus.MathPictureBox1, "RootLocusPlotContourPhase[")
                 End Sub)
        For Each c As String In commands.Values
            ' Every command first loads Regelungstechnik.m with a Path list.
            Assert.StartsWith("Get[""Regelungstechnik.m"",Path->{", c)
        Next
        ' The Nyquist plot runs over s and Omega, and the root locus over s and the gain k.
        Assert.Contains(",s,Omega,", commands("nyquist"))
        Assert.Contains(",s,k,", commands("rootlocus"))
    End Sub

    <Fact>
    Public Sub FormulaTabShowsTheFormulasOfBlocksInputsAndLoop()
        Dim texts As String() = Nothing
        simulate(Sub(sim)
                     sim.TabControl1.SelectedTab = sim.TabPageFormula
                     sim.FormulaControl1.C1CommandRefresh.PerformClick()
                     ' The entries exist only after the formulas are evaluated, so the test waits
                     ' for at least one.
                     waitFor(Function() sim.FormulaControl1.evaluateSimulatorFormulaEntries().Count > 0)
                     texts = sim.FormulaControl1.evaluateSimulatorFormulaEntries().Cast(Of SimulatorGeomFormulaEntry)().Select(Function(en) en.category & ":" & en.text).ToArray()
                 End Sub)
        ' Categories 7, 6 and 5 must each have an entry; those of 7 and 6 name block0 and input0.
        Assert.Contains(texts, Function(t) t.StartsWith("7:") AndAlso t.Contains("block0"))
        Assert.Contains(texts, Function(t) t.StartsWith("6:") AndAlso t.Contains("input0"))
        Assert.Contains(texts, Function(t) t.StartsWith("5:"))
    End Sub

    <Fact>
    Public Sub PlotControlsRangeResolutionAxisAndAbort()
        Dim commands As New List(Of String)
        Dim form As EditorForm = simulate(
            Sub(sim)
                Dim fc As FunctionControl = sim.FunctionControlResponse
                plotted(fc.MathPictureBox1, "Plot[")
                ' The Nyquist command is kept so the test can show that a range change leaves
                ' other tabs alone.
                Dim nyquist As String = sim.FunctionControlNyquist.MathPictureBox1.MathCommand
                fc.TextBoxMaxX.Text = "20"
                ' Raising LostFocus commits the typed value and re-plots with t from 0 to 20.
                raise(fc.TextBoxMaxX, "OnLostFocus")
                commands.Add(plotted(fc.MathPictureBox1, "{t,0,20}"))
                ' A range change re-plots its own tab only.
                Assert.Equal(nyquist, sim.FunctionControlNyquist.MathPictureBox1.MathCommand)
                fc.C1CommandDisplayResolution0.PerformClick()
                fc.C1CommandRefresh.PerformClick()
                ' Resolution 0 uses the control width divided by 100, plus one, as plot points.
                ' For example, 600 pixels give 7.
                commands.Add(plotted(fc.MathPictureBox1, "PlotPoints->" & CInt(fc.Width / 100 + 1) & ","))
                Assert.True(fc.C1CommandDisplayResolution0.Checked)
                fc.C1CommandYAxisAutomatic.PerformClick()
                ' The automatic Y axis sends a fixed plot range of -2 to 2 next to the x range of
                ' 0 to 20.
                commands.Add(plotted(fc.MathPictureBox1, "PlotRange->{{0,20},{-2,2}}"))
                ' A range below zero zooms about its own middle.
                fc.TextBoxMinY.Text = "-10"
                raise(fc.TextBoxMinY, "OnLostFocus")
                fc.TextBoxMaxY.Text = "-5"
                raise(fc.TextBoxMaxY, "OnLostFocus")
                fc.TrackBarScale.Value = 1
                ' A Y range of -10 to -5 has its middle at -7.5. Scaling must keep -7.5 inside the
                ' new range.
                Assert.InRange(-7.5, fc._plotRangeFromY, fc._plotRangeToY)
                fc.C1CommandAbort.PerformClick()
                ' Abort drops both the kernel and the picture box's link.
                Assert.Null(sim.RTEditor.MathKernel)
                Assert.Null(fc.MathPictureBox1.Link)
                ' The next request starts a new kernel.
                fc.C1CommandRefresh.PerformClick()
                waitFor(Function() sim.RTEditor.MathKernel IsNot Nothing)
            End Sub)
        ' Three commands were collected: range, resolution and axis.
        Assert.Equal(3, commands.Count)
    End Sub

    <Fact>
    Public Sub TuningABlockParameterSendsTheNewValue()
        Dim command As String = Nothing
        Dim shown As Boolean = False
        Dim wheeled As String = Nothing
        simulate(Sub(sim)
                     plotted(sim.FunctionControlResponse.MathPictureBox1, "Plot[")
                     Dim block As RTElement = sim.RTEditor.RTEditor.Document.PaintJobs.PaintJobs.OfType(Of RTElement)().Single()
                     ' Selecting the block in the preview puts its Kp row into the simulator
                     ' window.
                     sim.RtPreviewControl1.SelectedElement = block
                     shown = block.RtPropertyVariableNumericValueKP.FindForm() Is sim
                     block.RtPropertyVariableNumericValueKP.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = "3"})
                     ' The new Kp reaches the kernel as a substitution to 3.0.
                     command = plotted(sim.FunctionControlResponse.MathPictureBox1, "-> 3.0")
                     ' Refused text shows the kept 3 again, and the wheel then turns it to 4.
                     Dim kp As RTPropertyNumericVariableEntry = block.RtPropertyVariableNumericValueKP
                     kp.TextProperty.Text = "abc"
                     raise(kp.TextProperty, "OnLostFocus")
                     ' Refused text falls back to the kept 3, and one slider step turns it to 4.
                     ' While "abc" is still in the field, the step to 2 is ignored. After
                     ' LostFocus restores 4, the step to 3 gives 5.
                     kp.SliderProperty.Value = 1
                     wheeled = kp.TextProperty.Text
                     ' A wheel turned while the field still holds text takes no step.
                     kp.TextProperty.Text = "abc"
                     kp.SliderProperty.Value = 2
                     raise(kp.TextProperty, "OnLostFocus")
                     kp.SliderProperty.Value = 3
                     wheeled &= ";" & kp.TextProperty.Text
                 End Sub)
        Assert.True(shown)
        Assert.Equal("4;5", wheeled)
    End Sub

    <Fact>
    Public Sub ReportShowsThePagesAndExportsThem()
        Dim pages As Integer = 0
        ' A unique name keeps the exported PDF apart from earlier runs.
        Dim pdf As String = IO.Path.Combine(IO.Path.GetTempPath(), "report-" & Guid.NewGuid().ToString("N") & ".pdf")
        simulate(Sub(sim)
                     plotted(sim.FunctionControlResponse.MathPictureBox1, "Plot[")
                     Dim ui As New Ui With {.FileName = pdf}
                     ui.onShown(Of ReportForm)(
                         Sub(report)
                             pages = report.Document.PageCount
                             ' The report's PDF export is answered with the same file.
                             Call New Ui With {.FileName = pdf}.run(Sub() report.ButtonPDF.PerformClick())
                             Call New Ui().run(Of ReportPageSetupForm)(Sub() report.ButtonPageSetup.PerformClick(),
                                 Sub(setup)
                                     setup.PageSetupControl1.HorizontalPageCount = 2
                                     setup.btnOK.PerformClick()
                                 End Sub)
                             ' The report's page setup writes its page count back to the simulator
                             ' form.
                             Assert.Equal(2, sim._horizontalPageCount)
                         End Sub)
                     ui.run(Sub() sim.FunctionControlResponse.C1CommandReport.PerformClick())
                 End Sub)
        ' The diagram's page, then Antwort, Ortskurve, Bode-Diagramm, Wurzelortskurve, Formeln.
        Assert.Equal(6, pages)
        Assert.StartsWith("%PDF-", IO.File.ReadAllText(pdf, Text.Encoding.ASCII))
    End Sub

    <Fact>
    Public Sub PlotSavedAsPngAndStateKeptInTheFile()
        Dim png As String = IO.Path.Combine(IO.Path.GetTempPath(), "plot-" & Guid.NewGuid().ToString("N") & ".png")
        Dim form As EditorForm = simulate(
            Sub(sim)
                Dim fc As FunctionControl = sim.FunctionControlResponse
                plotted(fc.MathPictureBox1, "Plot[")
                fc.TextBoxMaxX.Text = "20"
                raise(fc.TextBoxMaxX, "OnLostFocus")
                plotted(fc.MathPictureBox1, "{t,0,20}")
                ' The plot is saved as PNG through a file dialog answered with the temporary name.
                Call New Ui With {.FileName = png}.run(Sub() fc.C1CommandSaveAsImage.PerformClick())
            End Sub)
        Using img As New Bitmap(png)
            Assert.True(img.Width > 0)
        End Using
        Dim ctl As RTEditorControl = form.RtEditorControl1
        ' The range of 20 is kept in SimulatorGeometry. Datei Neu resets it to 100, and opening
        ' the saved file restores 20 together with the plot image and valid equations.
        Assert.Equal(20.0, ctl.SimulatorGeometry.responseToX)
        Dim file As String = IO.Path.Combine(Environment.CurrentDirectory, "data", "sim.csd")
        Call New Ui With {.FileName = file}.run(Sub() form.C1CommandFileSaveAs.PerformClick())
        form.C1CommandFileNew.PerformClick()
        Assert.Equal(100.0, ctl.SimulatorGeometry.responseToX)
        Call New Ui With {.FileName = file}.run(Sub() form.C1CommandFileOpen.PerformClick())
        Assert.Equal(20.0, ctl.SimulatorGeometry.responseToX)
        Assert.NotNull(ctl.SimulatorGeometry.responseImage)
        Assert.True(ctl.Equations.isValid)
    End Sub

End Class
