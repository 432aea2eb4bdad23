''' <summary>
''' The simulator window, opened from the main window's command on a drawn loop, with the kernel
''' stand-in.
''' </summary>
Public Class SimulatorTests

    <Fact>
    Public Sub SimulationStartShowsTheResponseOfTheLoop()
        Dim form As EditorForm = newEditorForm()
        drawPT1Loop(form)
        connectKernel(form)
        Dim command As String = Nothing
        ' Ui.run clicks the start command while a timer watches the open forms. When the
        ' SimulatorForm is shown, the body runs on it and the form is closed afterwards. A failure
        ' inside the body is only rethrown after run returns, so the plot command is copied out
        ' and checked here.
        Call New Ui().run(Of SimulatorForm)(Sub() form.C1CommandSimulatorStart.PerformClick(),
            Sub(sim)
                ' The response is plotted after the command is sent, so waitFor pumps events for
                ' up to ten seconds and fails if the plot is still not up to date.
                waitFor(Function() sim.FunctionControlResponse.IsUpToDate)
                command = sim.FunctionControlResponse.MathPictureBox1.MathCommand
                Assert.NotNull(sim.FunctionControlResponse.MathPictureBox1.Image)
            End Sub)
        Assert.StartsWith("Plot[{", command)
        Assert.Contains("ILT[", command)
        ' With no kept curves there is exactly one style, red, for the current response.
        Assert.Contains("PlotStyle->{{RGBColor[1,0,0], AbsoluteThickness[1]}}", command)
        Assert.True(form.RtEditorControl1.Equations.isValid)
    End Sub

    <Fact>
    Public Sub KeptCurvesComeFirstInDarkerShades()
        Dim form As EditorForm = newEditorForm()
        drawPT1Loop(form)
        connectKernel(form)
        Dim command As String = Nothing
        Call New Ui().run(Of SimulatorForm)(Sub() form.C1CommandSimulatorStart.PerformClick(),
            Sub(sim)
                Dim fc As FunctionControl = sim.FunctionControlResponse
                waitFor(Function() fc.IsUpToDate)
                ' Two clicks keep two curves, so the plot should then hold three styles: two kept
                ' curves and the current one.
                fc.C1CommandAddToHistory.PerformClick()
                fc.C1CommandAddToHistory.PerformClick()
                waitFor(Function() System.Text.RegularExpressions.Regex.Matches(fc.MathPictureBox1.MathCommand, "RGBColor").Count = 3)
                command = fc.MathPictureBox1.MathCommand
            End Sub)
        ' Kept curves come first, the older in the lighter of the two shades, and the current red
        ' curve is last.
        Assert.Contains("PlotStyle->{{RGBColor[0.8039,0,0], AbsoluteThickness[1]},{RGBColor[0.6078,0,0], AbsoluteThickness[1]},{RGBColor[1,0,0], AbsoluteThickness[1]}}", command)
        ' Offset 6 skips "Plot[{" up to "},{t,", where the curve list ends, so
        ' "Plot[{a,b},{t,0,5}]" yields "a,b".
        Dim curves As String = command.Substring(6, command.IndexOf("},{t,") - 6)
        Assert.Equal(3, System.Text.RegularExpressions.Regex.Matches(curves, "ILT\[").Count)
    End Sub

End Class
