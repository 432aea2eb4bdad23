''' <summary>
''' A progress dialog shows a percentage bar, a description and the elapsed time of a calculation.
''' display and updateProgress may be called from the calculation thread and marshal themselves onto
''' the dialog's thread via Invoke. A one-second timer formats the time since construction. Cancel
''' fires the editor's abort-evaluation command, detaches the dialog from the editor and closes it.
''' </summary>
Public Class SimulatorProgressForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        createAll()
    End Sub

    Public Property RTEditor() As RTEditorControl
        Get
            Return _rtEditor
        End Get
        Set(ByVal Value As RTEditorControl)
            _rtEditor = Value
        End Set
    End Property
    Friend _rtEditor As RTEditorControl

    Public Property Steps() As Integer
        Get
            Return _steps
        End Get
        Set(ByVal Value As Integer)
            _steps = Value
            updateProgress()
        End Set
    End Property
    Friend _steps As Integer = 1
    Public Property ReachedStep() As Integer
        Get
            Return _reachedStep
        End Get
        Set(ByVal Value As Integer)
            _reachedStep = Value
            updateProgress()
        End Set
    End Property
    Friend _reachedStep As Integer = 0

    Friend Sub updateProgress()
        ' The calculation thread sets the steps; the bar is updated on the thread that shows it.
        If InvokeRequired Then
            Invoke(New MethodInvoker(AddressOf updateProgress))
            Return
        End If
        ' With ReachedStep 3 and Steps 8 the quotient is 37.5, which CInt rounds to 38.
        ' ReachedStep 10 of 8 gives 125, clamped to 100 below.
        Dim ratio As Integer = CInt((ReachedStep * 100) / Steps)
        If (ratio > 100) Then
            ratio = 100
        End If
        If (ratio < 0) Then
            ratio = 0
        End If
        ProgressBar1.Value = ratio
    End Sub

    Public Property StartTime() As Long
        Get
            Return _startTime
        End Get
        Set(ByVal Value As Long)
            _startTime = Value
        End Set
    End Property
    Friend _startTime As Long

    Public Sub New(ByVal redCtrl As RTEditorControl, ByVal stepCount As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        RTEditor = redCtrl
        Steps = stepCount
        createAll()
    End Sub

    Public Sub createAll()
        ' Ticks are 100-ns units; the timer subtracts this value from the current ticks.
        StartTime = System.DateTime.Now.Ticks
        With TimerSeconds
            .Interval = 1000
            .Start()
        End With
    End Sub

    Public Property Description() As String
        Get
            Return LabelDescription.Text
        End Get
        Set(ByVal Value As String)
            LabelDescription.Text = Value
        End Set
    End Property

    Public Sub display(ByVal text As String, ByVal newReachedStep As Integer)
        If InvokeRequired Then
            ' Re-enters display on the UI thread with the same two arguments, so both labels and
            ' the bar are set there.
            Invoke(New Action(Of String, Integer)(AddressOf display), text, newReachedStep)
            Return
        End If
        Description = text
        ReachedStep = newReachedStep
    End Sub

    Private Sub TimerSeconds_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSeconds.Tick
        TimerSeconds.Stop()
        ' The tick difference becomes a DateTime counted from the minimum value, so Hour, Minute
        ' and Second read the elapsed time, wrapping after 24 hours.
        Dim datum As New System.DateTime(System.DateTime.Now.Ticks - StartTime)
        Dim d As System.DateTime = datum
        Dim h As Long = d.Hour
        Dim m As Long = d.Minute
        Dim s As Long = d.Second

        Dim str As String = ""
        Dim zero As Char = Char.Parse("0")
        ' At 0 h 5 m 7 s the result is "5:07"; at 1 h 5 m 7 s, minutes are padded and it becomes
        ' "1:05:07".
        If (h > 0) Then
            str &= "" & h
        End If
        If (str.Length > 0) Then
            str &= ":"
        End If
        If (str.Length > 0) Then
            str &= m.ToString().PadLeft(2, zero)
        Else
            str &= m.ToString()
        End If
        ' Minutes were always appended above, so str is non-empty and the colon is always added.
        If (str.Length > 0 OrElse str.Length > 0) Then
            str &= ":"
        End If
        str &= s.ToString().PadLeft(2, zero)

        LabelTime.Text = str
        TimerSeconds.Start()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        TimerSeconds.Stop()
        ' Without an editor the dialog just closes and nothing is aborted.
        If Not RTEditor Is Nothing Then
            RTEditor.C1CommandAbortEvaluation.PerformClick()
            RTEditor.SimulatorProgress = Nothing
        End If
        Me.Close()
    End Sub

    Private Sub SimulatorProgressForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stops the elapsed-time updates however the dialog is closed, not only through Cancel.
        TimerSeconds.Stop()

    End Sub

End Class
