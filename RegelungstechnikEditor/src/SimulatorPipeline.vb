''' <summary>
''' Holds pending simulator requests in a thread-synchronized list. Producers append entries with
''' addToPipeline. A consumer calls popFromPipeline, which returns only the most recently added
''' entry and discards every older one, so only the latest request is processed. When the list is
''' empty, it returns Nothing.
''' </summary>
Public Class SimulatorPipeline
    Friend _pipeline As ArrayList
    Public Property Pipeline() As ArrayList
        Get
            Return _pipeline
        End Get
        Set(ByVal Value As ArrayList)
            _pipeline = Value
        End Set
    End Property

    Public Sub New()
        createAll()
    End Sub

    Public Sub createAll()
        Pipeline = New ArrayList()
        ' The synchronized wrapper makes single calls thread-safe, but the SyncLock on SyncRoot is
        ' still needed so that reading the last entry and clearing happen as one step.
        Pipeline = ArrayList.Synchronized(Pipeline)
    End Sub

    Public Sub addToPipeline(ByVal obj As SimulatorPipelineEntry)
        If (obj Is Nothing) Then
            Return
        End If
        SyncLock Pipeline.SyncRoot
            Pipeline.Add(obj)
        End SyncLock
    End Sub

    Public Function popFromPipeline() As SimulatorPipelineEntry
        If IsEmptyPipeline() Then
            Return Nothing
        End If
        Dim obj As SimulatorPipelineEntry
        SyncLock Pipeline.SyncRoot
            ' If three entries were added since the last pop, the third is returned and the first
            ' two are lost with the Clear.
            obj = Pipeline(Pipeline.Count - 1)

            Pipeline.Clear()
        End SyncLock
        Return obj
    End Function

    Public Function IsEmptyPipeline() As Boolean
        Dim ret As Boolean
        SyncLock Pipeline.SyncRoot
            ret = Pipeline.Count <= 0
        End SyncLock
        Return ret
    End Function
End Class

''' <summary>
''' One request: a command text, a replacement list, the control that receives the result, and flags
''' that decide which controls are invalidated.
''' </summary>
Public Class SimulatorPipelineEntry
    Public subStr As String = ""
    Public cmdStr As String = ""
    Public style As FunctionStyle
    Public destination As Object = Nothing
    Public display As String = ""
    Public isRefresh As Boolean = False
    Public isRangeChange As Boolean = False
End Class
