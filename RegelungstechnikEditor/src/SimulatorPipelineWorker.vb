' Polls the pipeline every 10 ms on the UI thread with a Windows Forms timer. Each tick takes the
' newest entry, checks the Mathematica kernel link and recreates it if it is missing or
' disconnected, then evaluates a replacement-rule command. The output-form result goes to the
' entry's destination control. Up-to-date flags on the plot and formula controls are cleared
' before computing and set again after a successful result. A second timer drives the busy
' indicator while an entry is being computed. Any exception kills the kernel, leaving the next
' entry's connection check to decide on a restart.
Imports Wolfram.NETLink
Imports C1.Win.C1Command

Public Class SimulatorPipelineWorker
    Friend WithEvents _pipelineTimer As New System.Windows.Forms.Timer()
    Friend WithEvents _busyTimer As New System.Windows.Forms.Timer()
    Friend _pipeline As SimulatorPipeline
    Friend _simulator As SimulatorForm

    Public Sub New(ByVal pipeline As SimulatorPipeline, ByVal simulator As SimulatorForm)
        _pipeline = pipeline
        _simulator = simulator
        createAll()
    End Sub

    Public Sub createAll()
        _pipelineTimer.Interval = 10 'Steitgkeit der Nachrechnung
        _pipelineTimer.Start()
        ' Only the interval is set here; doWork starts and stops this timer around each
        ' computation.
        _busyTimer.Interval = 100
    End Sub

    Public Sub Dispose()
        ' Only the pipeline timer is stopped; the busy timer is already stopped at the end of
        ' every doWork.
        _pipelineTimer.Stop()
        _pipelineTimer = Nothing
        _pipeline = Nothing
    End Sub

    Public Sub createKernel()
        ' create MathKernel
        _simulator.RTEditor.createMathKernel()
        _simulator.RTEditor.MathKernel.AutoCloseLink = True
        ' All four plot controls draw through the one shared kernel link, so killing it affects
        ' every one of them.
        _simulator.FunctionControlResponse.MathPictureBox1.Link = _simulator.RTEditor.MathKernel.Link
        _simulator.FunctionControlNyquist.MathPictureBox1.Link = _simulator.RTEditor.MathKernel.Link
        _simulator.FunctionControlBode.MathPictureBox1.Link = _simulator.RTEditor.MathKernel.Link
        _simulator.FunctionControlRootLocus.MathPictureBox1.Link = _simulator.RTEditor.MathKernel.Link
    End Sub

    Public Sub killKernel()
        ' kill MathKernel
        Try
            ' Termination errors are swallowed so the references below are cleared no matter what
            ' state the link was in.
            With _simulator.MathKernel.Link
                .TerminateKernel()
            End With
        Catch e As System.Exception
            ' ignore
        End Try
        _simulator.RTEditor.MathKernel = Nothing
        _simulator.FunctionControlResponse.MathPictureBox1.Link = Nothing
        _simulator.FunctionControlNyquist.MathPictureBox1.Link = Nothing
        _simulator.FunctionControlBode.MathPictureBox1.Link = Nothing
        _simulator.FunctionControlRootLocus.MathPictureBox1.Link = Nothing
    End Sub

    Public Sub restartKernel()
        ' killing kernel
        Try
            ' Each step has its own Try, so a failure while killing still allows a new kernel.
            ' Failures are silent, and a missing kernel then surfaces as an exception in doWork's
            ' Compute.
            killKernel()
        Catch ex As System.Exception

        End Try

        ' terminate if we're closing the form
        If (_simulator.isClosing) Then
            Return
        End If

        ' new kernel
        Try
            createKernel()
        Catch ex As System.Exception
        End Try
    End Sub

    Public Sub doWork()
        Dim pEntry As SimulatorPipelineEntry = _pipeline.popFromPipeline()
        ' nothing in the pipeline, go away
        If (pEntry Is Nothing) Then
            Return
        End If

        ' tick busy
        _simulator.busyControl = pEntry.destination
        _simulator.busyTickStart()
        _busyTimer.Start()

        ' check if kernel is hanging (Make sure it still works)
        Dim err As Boolean = False
        ' check to see if we know of the object
        If (_simulator.MathKernel Is Nothing) Then
            err = True
        Else
            Try
                err = Not _simulator.MathKernel.IsConnected
            Catch e As System.Exception
                err = True
            End Try
        End If
        If (err) Then
            restartKernel()
        End If

        Try
            err = False
            ' Paired with applyImages in the error path below, which runs only when the
            ' computation failed.
            _simulator.SimulatorGeomerty.evaluateImages(_simulator)
            ' cmdStr "f[x]" with subStr "a -> 2" gives "f[x] /. {a -> 2}", applying the rules to
            ' the expression.
            Dim theCmd As String = pEntry.cmdStr + " /. {" + pEntry.subStr + "}"
            ' A refresh invalidates nothing and leaves the titles alone. A geometry change
            ' invalidates all five controls. A range change invalidates only the destination.
            If Not pEntry.isRefresh Then
                ' invalidate all in case of a change in the geometry
                If Not pEntry.isRangeChange Then
                    _simulator.FunctionControlResponse.IsUpToDate = False
                    _simulator.FunctionControlNyquist.IsUpToDate = False
                    _simulator.FunctionControlBode.IsUpToDate = False
                    _simulator.FunctionControlRootLocus.IsUpToDate = False
                    _simulator.FormulaControl1.IsUpToDate = False
                Else
                    If (TypeOf (pEntry.destination) Is FunctionControl) Then
                        Dim fc As FunctionControl = CType(pEntry.destination, FunctionControl)
                        fc.IsUpToDate = False
                    ElseIf (TypeOf (pEntry.destination) Is ParametricFunctionControl) Then
                        Dim fc As ParametricFunctionControl = CType(pEntry.destination, ParametricFunctionControl)
                        fc.IsUpToDate = False
                    ElseIf (TypeOf (pEntry.destination) Is RootLocusFunctionControl) Then
                        Dim fc As RootLocusFunctionControl = CType(pEntry.destination, RootLocusFunctionControl)
                        fc.IsUpToDate = False
                    ElseIf (TypeOf (pEntry.destination) Is FormulaControl) Then
                        Dim fc As FormulaControl = CType(pEntry.destination, FormulaControl)
                        fc.IsUpToDate = False
                    End If
                End If
                _simulator.setTabPageTitel()
            End If
            ' OutputForm makes Result a plain string, which is compared and passed on as text.
            _simulator.MathKernel.ResultFormat = MathKernel.ResultFormatType.OutputForm
            _simulator.MathKernel.Compute(theCmd)
            Dim reval As String = _simulator.MathKernel.Result

            ' An aborted evaluation returns "$Aborted"; the controls then keep IsUpToDate False
            ' and no error path runs.
            If Not reval.Equals("$Aborted") Then
                If (TypeOf (pEntry.destination) Is FunctionControl) Then
                    Dim fc As FunctionControl = CType(pEntry.destination, FunctionControl)
                    fc.setMathCommand(reval, pEntry.style, pEntry.display)
                    fc.Refresh()
                    fc.IsUpToDate = True
                ElseIf (TypeOf (pEntry.destination) Is ParametricFunctionControl) Then
                    Dim fc As ParametricFunctionControl = CType(pEntry.destination, ParametricFunctionControl)
                    fc.setMathCommand(reval, pEntry.style, pEntry.display)
                    fc.Refresh()
                    fc.IsUpToDate = True
                ElseIf (TypeOf (pEntry.destination) Is RootLocusFunctionControl) Then
                    Dim fc As RootLocusFunctionControl = CType(pEntry.destination, RootLocusFunctionControl)
                    ' For an invalid root locus the image is cleared but the control is still
                    ' marked up to date, so it is not recomputed until invalidated again.
                    If (_simulator.Equations.isValidRootLocus) Then
                        fc.setMathCommand(reval, pEntry.style, pEntry.display)
                        fc.Refresh()
                        fc.IsUpToDate = True
                    Else
                        fc.MathPictureBox1.Image = Nothing
                        fc.Refresh()
                        fc.IsUpToDate = True
                    End If
                ElseIf (TypeOf (pEntry.destination) Is FormulaControl) Then
                    Dim fc As FormulaControl = CType(pEntry.destination, FormulaControl)
                    ' The formula control ignores the kernel result and rebuilds its properties
                    ' instead.
                    fc.FormulaPropertyControl1.createAndShowProperties(True)
                    fc.IsUpToDate = True
                End If
            End If
        Catch e As MathLinkException
            err = True
        Catch e As System.Exception
            err = True
        End Try
        If err Then
            _simulator.SimulatorGeomerty.applyImages(_simulator)
            killKernel()
        End If
        ' tock busy
        _simulator.setTabPageTitel()
        _busyTimer.Stop()
        _simulator.busyTickEnd()
    End Sub

    Private Sub _pipelineTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _pipelineTimer.Tick
        ' Stopping first keeps another tick from entering doWork while a long Compute runs.
        ' Restarting afterwards makes the 10 ms count from the end of the work.
        _pipelineTimer.Stop()
        doWork()
        _pipelineTimer.Start()
    End Sub

    Private Sub _busyTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _busyTimer.Tick
        _simulator.busyTick()
    End Sub

End Class
