''' <summary>
''' The simulator's computations through the program's own code and the kernel stand-in.
''' </summary>
Public Class SimulationTests

    <Fact>
    Public Sub StartCalculationsBuildsTheEquationsOfTheLoop()
        Dim form As EditorForm = newEditorForm()
        Dim ctl As RTEditorControl = form.RtEditorControl1
        drawPT1Loop(form)
        connectKernel(form)
        ctl.createMathKernel()
        Dim eq As New TransformedEquations(ctl, New SimulatorProgressForm(ctl, 1))
        eq.startCalculations("Regelungstechnik.m", "/app")

        Assert.True(eq.isValid)
        ' Numbers in paint order: input 0, block 1, the paths 2 to 6; p6 is the feedback path.
        Assert.Equal("\!\(p\_2\) == w, \!\(p\_3\) == \!\(p\_2\) - \!\(p\_6\), \!\(p\_4\) == \!\(F\_1\) (\!\(p\_3\)), \!\(p\_5\) == \!\(p\_4\), \!\(p\_6\) == \!\(p\_4\), \!\(y\_0\) == (\!\(p\_5\))", eq.equationsClosedLoop)
        ' The open loop is cut at the feedback path.
        Assert.Equal("\!\(p\_2\) == w, \!\(p\_3\) == \!\(p\_2\), \!\(p\_4\) == \!\(F\_1\) (\!\(p\_3\)), \!\(p\_5\) == \!\(p\_4\), \!\(p\_6\) == \!\(p\_4\), \!\(y\_0\) == (\!\(p\_5\))", eq.equationsOpenLoop)
        Assert.Equal("\!\(p\_2\), \!\(p\_3\), \!\(p\_4\), \!\(p\_5\), \!\(p\_6\)", eq.eliminations)
        Assert.Contains("ILT[", eq.outputFunctionInT)
        Assert.True(eq.isValidRootLocus)
    End Sub

End Class
