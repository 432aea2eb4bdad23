''' <summary>
''' The simulator's request pipeline computes only the newest request.
''' </summary>
Public Class PipelineTests

    <Fact>
    Public Sub OnlyTheNewestRequestIsTaken()
        Dim pipeline As New SimulatorPipeline
        Dim first As New SimulatorPipelineEntry With {.cmdStr = "f1"}
        Dim last As New SimulatorPipelineEntry With {.cmdStr = "f2"}
        pipeline.addToPipeline(first)
        ' A Nothing entry is accepted without error.
        pipeline.addToPipeline(Nothing)
        pipeline.addToPipeline(last)
        ' Only the newest entry, f2, is returned. The older ones are dropped, so the pipeline is
        ' empty and a further pop gives Nothing.
        Assert.Same(last, pipeline.popFromPipeline())
        Assert.True(pipeline.IsEmptyPipeline())
        Assert.Null(pipeline.popFromPipeline())
    End Sub

End Class
