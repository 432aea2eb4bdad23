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

    <Fact>
    Public Sub BlockParametersReachTheValueSubstitution()
        Dim form As EditorForm = newEditorForm()
        Dim ctl As RTEditorControl = form.RtEditorControl1
        Dim block As RTElement = drawPT1Loop(form)
        block.PropertyVariableNumericValueKP.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = "2"})
        block.PropertyVariableNumericValueT1.firePropertyChangedEvent(New PropertyChangedEvent With {.newValue = "0.5"})
        ' Text the block cannot read is refused, and the row shows the value the block keeps.
        Dim t1 As PropertyVariableNumericValueEntry = block.PropertyVariableNumericValueT1
        t1.Value = "abc"
        raise(t1.TextProperty, "OnLostFocus")
        Assert.Equal("0.5", t1.Value)
        Dim eq As New TransformedEquations(ctl, Nothing)
        eq.setTransformationIDNumbers()
        ' The input w has no signal yet, so only the PT1 block (number 1) has values: Kp and T1.
        Assert.Equal("\!\(v\_1\_1\) -> 2.0, \!\(v\_2\_1\) -> 0.5", eq.createSubstitutionsToFormulaValuesInT())
    End Sub

End Class
