' A user control hosts a graphical editor for control-loop block diagrams and connects it to a
' Mathematica kernel for simulation. Menu commands create, load, save, export and edit the
' document through the editor. Events raised by the current document feed a shared ID hashtable,
' supply context menus and image lists, collect file metadata during loading, and report dirty
' changes. Those dirty changes discard the cached Equations whenever the loop's structure or a
' relevant property changes. startSimulation validates the diagram, recomputes Equations on a
' background thread behind a modal progress dialog if none are valid, opens the simulator window,
' and finally shuts the kernel down.
Imports GraphicEditorLibIII
Imports Wolfram.NETLink
Imports System.Drawing.Printing


''' <summary>
''' Holds the editor state that outlives a single document: cached equations, window geometry, the
''' kernel connection and the element ID table.
''' </summary>
Public Class RTEditorControl
    Inherits UserControl

    Private _debug As Boolean = False

    ''' <summary>
    ''' Preferences store read by most commands (directories, default description, kernel settings,
    ''' preview bounds). The constructor never assigns it, so it must be set through PrefProperties
    ''' before any of those commands or createMathKernel runs.
    ''' </summary>
    Friend props As PropertiesManager

    ''' <summary>
    ''' Prepares a fresh empty document and points the preview and the properties panel at the same
    ''' document instance the editor now holds. It relies on doc already referring to the new
    ''' document after NewDocument, which editor_DocumentChanged arranges by copying editor.Document
    ''' into doc.
    ''' </summary>
    Public Sub createAll()

        'Now the editor:
        editor.NewDocument()
        doc.Description = "Neuer Regelkreis"

        preview.Document = editor.Document
        Properties.Document = editor.Document

        ' neue Methode zum Übergeben der Seitenparameter an doc:

        doc.applyPageSetup() ' PrinterSettings, PageSettings

        ' Cleared last, so the description and page setup written just above do not leave a
        ' brand-new document flagged as modified.
        doc.Dirty = False

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'create main editor-window:
        createAll()

    End Sub

    ''' <summary>
    ''' Shuts down the kernel process before the control is disposed. When no kernel exists, the
    ''' access to MathKernel.Link throws, and the empty Catch swallows that, so Dispose always
    ''' reaches MyBase.Dispose.
    ''' </summary>
    Public Overloads Sub Dispose()

        Try
            MathKernel.Link.TerminateKernel()
        Catch ex As Exception

        End Try
        MathKernel = Nothing

        MyBase.Dispose()

    End Sub

    Public Property PrefProperties() As PropertiesManager
        Get
            Return props
        End Get
        Set(ByVal Value As PropertiesManager)
            props = Value
        End Set
    End Property

    Public ReadOnly Property RTEditor() As GraphicEditor
        Get
            Return editor
        End Get
    End Property

    Public ReadOnly Property RTDocument() As GraphicDocument
        Get
            Return editor.Document
        End Get
    End Property

    Friend WithEvents _mathKernel As Wolfram.NETLink.MathKernel
    ''' <summary>
    ''' The kernel is created lazily by createMathKernel and set back to Nothing after each
    ''' simulation or abort, so callers must expect Nothing here.
    ''' </summary>
    Public Property MathKernel() As Wolfram.NETLink.MathKernel
        Get
            Return _mathKernel
        End Get
        Set(ByVal Value As Wolfram.NETLink.MathKernel)
            _mathKernel = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing while no kernel exists; a value assigned at that time is silently dropped
    ''' instead of being stored for later.
    ''' </summary>
    Public Property MathKernelLink() As Wolfram.NETLink.IKernelLink
        Get
            If _mathKernel Is Nothing Then Return Nothing

            Return _mathKernel.Link

        End Get
        Set(ByVal Value As Wolfram.NETLink.IKernelLink)
            If _mathKernel Is Nothing Then Exit Property
            _mathKernel.Link = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a kernel only if the preferences mark Mathematica as set up; otherwise MathKernel
    ''' keeps its current value, which after startSimulation's cleanup is Nothing. The link is built
    ''' from the stored connection string, and AutoCloseLink lets the kernel object close that link
    ''' itself.
    ''' </summary>
    Public Sub createMathKernel()

        If Not props.getPropertyBoolean("PREF_MATHEMATICA_ISINITIALIZED") Then
            Exit Sub
        End If

        Dim ml As Wolfram.NETLink.IKernelLink
        Dim str As String
        str = props.getPropertyString("PREF_MATHEMATICA_CONNECTIONSTRING")
        ml = MathLinkFactory.CreateKernelLink(str)
        MathKernel = New MathKernel(ml)

        MathKernel.AutoCloseLink = True

    End Sub

    ''' <summary>
    ''' Cached result of the equation transformation. Nothing, or a value whose isValid is False,
    ''' means startSimulation has to compute it again; doc_DirtyChanged sets it to Nothing when an
    ''' edit affects the loop.
    ''' </summary>
    Friend _equations As TransformedEquations
    Public Property Equations() As TransformedEquations
        Get
            Return _equations
        End Get
        Set(ByVal Value As TransformedEquations)
            _equations = Value
        End Set
    End Property

    Friend _editorGeometry As New EditorGeomData
    Public Property EditorGeometry() As EditorGeomData
        Get
            Return _editorGeometry
        End Get
        Set(ByVal Value As EditorGeomData)
            _editorGeometry = Value
        End Set
    End Property

    Friend _simulatorGeometry As New SimulatorGeomData
    Public Property SimulatorGeometry() As SimulatorGeomData
        Get
            Return _simulatorGeometry
        End Get
        Set(ByVal Value As SimulatorGeomData)
            _simulatorGeometry = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to a closed loop; the setter raises notifications only when the value really
    ''' changes.
    ''' </summary>
    Friend _loopType As RTLoopType = RTLoopType.CLOSED
    Public Event LoopTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Property LoopType() As RTLoopType
        Get
            Return _loopType
        End Get
        Set(ByVal Value As RTLoopType)
            Dim oldValue As RTLoopType = _loopType
            _loopType = Value
            If oldValue <> Value Then
                ' The overridable hook runs before subscribers get the public event, so a subclass
                ' sees the change first.
                OnLoopTypeChanged(Me, New EventArgs)
                RaiseEvent LoopTypeChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Overridable Sub OnLoopTypeChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Maps each element ID string to its element for the current document; filled and emptied only
    ''' through the doc_ ID event handlers below.
    ''' </summary>
    Protected idHash As New Hashtable
    ''' <summary>
    ''' Assigns the lowest free numbered ID for a prefix and registers it. For example, with
    ''' "block0" and "block1" taken, the loop tries block0, block1, then stops at "block2". Because
    ''' the search always starts at 0, a freed number is reused: after block0 is destroyed, the next
    ''' block gets block0 again.
    ''' </summary>
    Public Sub createNewID(ByVal prefix As String, ByVal forGe As GraphicElement)

        Dim counter As Integer = 0
        Dim newID As String = prefix & CInt(counter)
        Do While idHash.ContainsKey(newID)
            counter = counter + 1
            newID = prefix & CInt(counter)
        Loop
        forGe.ID = newID
        ' Cannot collide, because the loop above only exits on a key that is absent from the
        ' table.
        idHash.Add(forGe.ID, forGe)

    End Sub

    Private Sub doc_ClearIDs(ByVal sender As Object, ByVal e As System.EventArgs) Handles doc.ClearIDs
        idHash.Clear()
    End Sub

    ''' <summary>
    ''' Chooses the ID prefix by element kind. The first matching TypeOf wins, so an element that
    ''' fits several tests gets the earlier prefix; anything unmatched falls back to "ge".
    ''' </summary>
    Private Sub doc_CreateNewID(ByVal sender As Object, ByVal forGe As GraphicEditorLibIII.GraphicElement) Handles doc.CreateNewID
        If TypeOf forGe Is RTElement Then
            createNewID("block", forGe)
        ElseIf TypeOf forGe Is RTConnectionPoint Then
            createNewID("cp", forGe)
        ElseIf TypeOf forGe Is PathElement Then
            createNewID("path", forGe)
        ElseIf TypeOf forGe Is RoundPathPoint Then
            createNewID("pp", forGe)
        ElseIf TypeOf forGe Is ConnectionPoint Then
            createNewID("cp", forGe)
        ElseIf TypeOf forGe Is SelectionPoint Then
            createNewID("sp", forGe)
        ElseIf TypeOf forGe Is RTInput Then
            createNewID("input", forGe)
        ElseIf TypeOf forGe Is RTOutput Then
            createNewID("output", forGe)
        ElseIf TypeOf forGe Is RTSumPoint Then
            createNewID("sum", forGe)
        ElseIf TypeOf forGe Is RTBranchPoint Then
            createNewID("branch", forGe)
        Else
            createNewID("ge", forGe)
        End If
    End Sub

    Private Sub doc_DestroyID(ByVal sender As Object, ByVal forGe As GraphicEditorLibIII.GraphicElement) Handles doc.DestroyID
        ' Hashtable.Remove does nothing if the ID is not present, so destroying an unregistered
        ' element is harmless.
        idHash.Remove(forGe.ID)
    End Sub

    Private Sub doc_RegisterID(ByVal sender As Object, ByVal forGe As GraphicEditorLibIII.GraphicElement) Handles doc.RegisterID
        ' Used for elements that already carry an ID, such as loaded ones. Hashtable.Add throws on
        ' a key already present, so such IDs must be unique within the table.
        idHash.Add(forGe.ID, forGe)
    End Sub

    Private Sub doc_ElementByID(ByVal sender As Object, ByVal e As GraphicEditorLibIII.IDEventArgs) Handles doc.ElementByID
        ' The Hashtable indexer returns Nothing for an unknown key, so the document gets Nothing
        ' back rather than an exception.
        e.element = idHash(e.id)
    End Sub

    ''' <summary>
    ''' Lets the document create paths of the RT type, with a single arrow and the path context
    ''' menu, instead of plain library paths; C1CommandRTPath_Click builds paths the same way.
    ''' </summary>
    Private Sub doc_CreateNewPath(ByVal sender As Object, ByVal e As GraphicEditorLibIII.PathEventArgs) Handles doc.CreateNewPath
        e.path = New RTPathElement(doc, 1, ArrowType.SINGLE_ARROW)
        e.path.ContextMenu = C1ContextMenuPath
    End Sub

    Private Sub doc_CreateNewPathPoint(ByVal sender As Object, ByVal e As GraphicEditorLibIII.PathEventArgs) Handles doc.CreateNewPathPoint
        e.pp = New RTRoundPathPoint(doc)
        e.pp.ContextMenu = C1ContextMenuPathPoint
    End Sub

    ''' <summary>
    ''' doc is a WithEvents field, so reassigning it moves every Handles doc.* handler in this
    ''' control onto the new document. With no document the context menu is left alone.
    ''' </summary>
    Private Sub editor_DocumentChanged(ByVal sender As GraphicEditorLibIII.GraphicEditor, ByVal e As System.EventArgs) Handles editor.DocumentChanged
        doc = editor.Document
        If doc Is Nothing Then Exit Sub
        doc.ContextMenu2 = C1ContextMenuDoc

    End Sub

    Private Sub C1ContextMenuDoc_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1ContextMenuDoc.Popup
        ' A grid size of 0×0 is how this control represents a hidden grid (see
        ' C1CommandShowGrid_Click), so the check mark shows any non-zero size as visible.
        C1CommandShowGrid.Checked = Not editor.GridSize.Equals(New Size(0, 0))
        C1CommandSnapToGrid.Checked = editor.SnapToGrid
    End Sub

    ''' <summary>
    ''' Unlike createAll, this takes the description from the preferences and also drops the
    ''' equations and simulator geometry left over from the previous document.
    ''' </summary>
    Friend Sub C1CommandNew_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()

        editor.NewDocument()
        doc.Description = props.getPropertyString("PREF_RT_DEFAULTBEZEICHNUNG")
        Equations = Nothing
        SimulatorGeometry = New SimulatorGeomData

        preview.Document = editor.Document
        Properties.Document = editor.Document

        doc.Dirty = False

    End Sub

    ''' <summary>
    ''' The loaded document's metadata arrives through doc_LoadMetaDataXML while LoadDocument runs.
    ''' canApplyMetaData = True lets that handler apply the editor and simulator geometry straight
    ''' away. Equations are collected in _loadedEquations and copied over only after loading.
    ''' </summary>
    Friend Sub C1CommandOpen_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()

        Dim myResult As DialogResult

        With OpenFileDialog1
            .DefaultExt = "csd"
            .Filter = "Regelungstechnik (*.csd)|*.csd"
            .InitialDirectory = PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
        End With

        myResult = OpenFileDialog1.ShowDialog(Me)

        If myResult = DialogResult.OK Then

            Application.DoEvents()

            canApplyMetaData = True
            SimulatorGeometry = New SimulatorGeomData
            ' Cleared before loading so that a file without an "equations" section leaves
            ' Equations as Nothing instead of carrying over an earlier result.
            _loadedEquations = Nothing
            editor.LoadDocument(OpenFileDialog1.FileName)
            Equations = _loadedEquations
            ' The temporary holder is emptied, so only Equations keeps the loaded object.
            _loadedEquations = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Shared by Save (for a document with no file name yet) and Save As.
    ''' </summary>
    Public Sub saveAsImpl()
        Application.DoEvents()
        Dim myResult As DialogResult
        Dim fileName As String

        With SaveFileDialog1
            .DefaultExt = "csd"
            .Filter = "Regelungstechnik (*.csd)|*.csd"
            .InitialDirectory = PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
        End With

        myResult = SaveFileDialog1.ShowDialog(Me)

        If myResult = DialogResult.OK Then

            Application.DoEvents()
            fileName = SaveFileDialog1.FileName
            ' Forces the extension; for example, a chosen name "loop" is saved as "loop.csd".
            If Not fileName.EndsWith(".csd") Then fileName = fileName & ".csd"
            editor.SaveDocumentAs(fileName)

        End If
    End Sub

    Friend _progressDlg As SimulatorProgressForm
    Public Property SimulatorProgress() As SimulatorProgressForm
        Get
            Return _progressDlg
        End Get
        Set(ByVal Value As SimulatorProgressForm)
            _progressDlg = Value
        End Set
    End Property

    ''' <summary>
    ''' Blocks until the progress form is closed, because ShowDialog is modal.
    ''' </summary>
    Public Sub showSimulatorProgress()
        SimulatorProgress.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Closes the form and forgets it, so the pushSimulatorProgress overloads become no-ops until a
    ''' new form is assigned.
    ''' </summary>
    Public Sub closeSimulatorProgress()

        If SimulatorProgress Is Nothing Then Exit Sub

        SimulatorProgress.Close()
        SimulatorProgress = Nothing
    End Sub

    Public Sub pushSimulatorProgress(ByVal text As String, ByVal reachedStep As Integer)

        If SimulatorProgress Is Nothing Then Exit Sub

        SimulatorProgress.display(text, reachedStep)

    End Sub

    ''' <summary>
    ''' Advances one step past the form's current step; for example, ReachedStep 3 displays step 4
    ''' with the given text.
    ''' </summary>
    Public Sub pushSimulatorProgress(ByVal text As String)
        If SimulatorProgress Is Nothing Then Exit Sub

        Dim newValue As Integer = SimulatorProgress.ReachedStep + 1

        SimulatorProgress.display(text, newValue)

    End Sub

    ''' <summary>
    ''' Runs on the background thread started by startSimulation. A still-valid Equations object is
    ''' reused; otherwise a new one is tied to this control and the current progress form.
    ''' </summary>
    Public Sub startCalculations()

        If Equations Is Nothing OrElse Not Equations.isValid Then
            Equations = New TransformedEquations(Me, SimulatorProgress)
        End If

        Dim str As String = props.getPropertyString("APP_DIRECTORY")
        ' Backslashes become forward slashes, for example "C:\App\" becomes "C:/App/", before the
        ' directory is handed to the calculation along with the script name.
        str = str.Replace("\", "/")

        Equations.startCalculations("Regelungstechnik.m", str)

    End Sub

    ''' <summary>
    ''' Order matters here. The diagram is validated first, any stale progress form is closed, and
    ''' the kernel is recreated if needed. Equations are then computed behind the progress dialog,
    ''' the simulator window opens only once valid equations exist, and the kernel is terminated at
    ''' the end on every path past validation.
    ''' </summary>
    Public Sub startSimulation()

        If Not testItegrity() Then Exit Sub

        closeSimulatorProgress()

        If Equations Is Nothing OrElse Not Equations.isValid Then

            ' b becomes True when there is no kernel or it is not connected, including when
            ' IsConnected itself throws; the kernel is then rebuilt.
            Dim b As Boolean = False
            Try

                If MathKernel Is Nothing Then
                    b = True
                Else
                    Try
                        b = Not MathKernel.IsConnected()
                    Catch ex As Exception
                        b = True
                    End Try
                End If

                If b Then
                    Try
                        ' With MathKernel Nothing this line throws; the exception is swallowed and
                        ' Finally still clears the field before createMathKernel runs.
                        MathKernel.Link.TerminateKernel()
                    Catch ex As Exception
                    Finally
                        MathKernel = Nothing
                    End Try
                    createMathKernel()
                End If

            Catch ex As Exception

            End Try

            SimulatorProgress = New SimulatorProgressForm(Me, 1)

            ' Every result view in the simulator is marked stale, so the new equations are
            ' evaluated again instead of showing old results.
            With SimulatorGeometry
                .responseIsUpToDate = False
                .nyquistIsUpToDate = False
                .bodeIsUpToDate = False
                .rootLocusIsUpToDate = False
                .formulaIsUpToDate = False
            End With

            Try
                ' draw progress dialog, create equations and start simulator:

                ' first start thread which will begin with starting the kernel
                ' this way the kernel will start while the procesd dähler is drawn
                Dim calcThread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf startCalculations))
                ' The thread starts once the modal dialog is shown, so it cannot close the dialog
                ' before it is open. ShowDialog blocks until the dialog is closed, so the
                ' Equations test below only sees the result after that.
                AddHandler SimulatorProgress.Shown, Sub(s, ev) calcThread.Start()

                ' then draw the dialog imediately
                showSimulatorProgress()

                ' Reached only after the modal progress dialog has closed, so the background
                ' calculation has had its chance to set Equations.
                If Not Equations Is Nothing AndAlso _
                    Equations.isValid Then

                    ' Marks the editor modified, so the new equations, which doc_SaveMetaDataXML
                    ' writes when valid, count as unsaved work.
                    editor.Dirty = True

                    startSimulationDialog()

                Else
                    ' Equations are missing or invalid, so no simulator window is opened.
                    closeSimulatorProgress()

                End If
            Catch ex As Wolfram.NETLink.MathLinkException
                closeSimulatorProgress()
            Catch ex As Exception
                Console.Out.WriteLine("Error starting simulator!")
                Console.Out.WriteLine(ex.ToString())
                Console.Out.WriteLine(ex.StackTrace)
                closeSimulatorProgress()
            End Try

        Else
            ' Valid cached equations skip the kernel setup and the progress dialog entirely.
            startSimulationDialog()
        End If

        ' The kernel is shut down after every run. MathKernel is then Nothing, which makes the
        ' next run create a fresh kernel.
        Try
            If Not MathKernel Is Nothing Then
                MathKernel.Link.TerminateKernel()
            End If
        Catch ex As Exception

        End Try
        MathKernel = Nothing

    End Sub

    ''' <summary>
    ''' Checks the diagram's wiring and stops at the first violation, showing one German error
    ''' message and returning False. Rules: each input has exactly one connection and is never its
    ''' target; exactly one input is of type REFERENCE; there is exactly one output, with exactly
    ''' one connection that does not start at it; each sum point has exactly one outgoing and at
    ''' least one incoming connection; each branch point has exactly one incoming and at least one
    ''' outgoing connection; every path has both a start and an end element.
    ''' </summary>
    Public Function testItegrity() As Boolean

        Dim pjal As PaintJobArrayList

        pjal = RTEditor.Document.PaintJobs

        Dim ge As GraphicElement
        Dim geal As ArrayList
        geal = New ArrayList

        Dim msg As String = ""
        Dim test As String = ""

        For Each ge In pjal
            If TypeOf ge Is RTInput Then
                geal.Add(ge)
            End If
        Next

        Dim i As Integer = 0
        Dim j As Integer = 0

        ' check inputs:
        For Each input As RTInput In geal
            ' j counts reference inputs across all inputs; it is checked only after the loop, so a
            ' connection error is reported first.
            If input.InputType = RTInputType.REFERENCE Then j = j + 1

            i = 0
            Dim pae As RTPathElement
            For Each pae In input.Connections(Nothing)

                i = i + 1

                If Not pae.EndConnectionPoint Is Nothing Then

                    If pae.EndConnectionPoint.parent Is input Then

                        msg = "Ein Eingabesignal kann nicht als Ziel einer Verbindung verwendet werden!"
                        MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                        Return False

                    End If

                End If

            Next

            ' The count covers every connection of the input, whatever its direction, so zero
            ' connections or two connections both fail.
            If i < 1 Then
                msg = "Das Eingabesignal muss mit einer Verbindung verknüpft sein!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If
            If i > 1 Then
                msg = "Das Eigabesignal darf höchstens mit einer Verbindung verknüpft sein!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If

        Next

        If j < 1 Then
            msg = "Es wurde keine Führungsgröße festgelegt!"
            MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
            Return False
        ElseIf j > 1 Then
            msg = "Es darf maximal eine Führungsgröße festgelegt werden!"
            MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
            Return False
        End If

        geal = New ArrayList
        For Each ge In pjal
            If TypeOf ge Is RTOutput Then geal.Add(ge)
        Next

        If geal.Count < 1 Then
            msg = "Es wurde kein Ausgabemonitor festgelegt!"
            MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
            Return False
        ElseIf geal.Count > 1 Then
            msg = "Es darf maximal ein Ausgabemonitor festgelegt werden!"
            MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
            Return False
        End If

        ' Safe to index 0, because the checks above leave exactly one output in the list.
        Dim o As RTOutput = geal(0)
        Dim outPae As RTPathElement
        j = 0
        For Each outPae In o.Connections(Nothing)

            j = j + 1

            If Not outPae.StartConnectionPoint Is Nothing Then

                If outPae.StartConnectionPoint.parent Is o Then

                    msg = "Ein Ausgabemonitor kann nicht als Ursprung einer Verbindung verwendet werden!"
                    MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                    Return False

                End If

            End If

        Next

        If j < 1 Then
            msg = "Der Ausgabemonitor hat keine Verbindung!"
            MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
            Return False
        ElseIf j > 1 Then
            msg = "Der Ausgabemonitor darf höchstens mit einer Verbindung verknüpft sein!"
            MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
            Return False
        End If

        '' check branches and summing points (we have a valid number of these kind of elements)
        geal = New ArrayList
        For Each ge In pjal
            If TypeOf ge Is RTSumPoint Then geal.Add(ge)
        Next

        Dim branchCounter As Integer = 0
        Dim sp As RTSumPoint
        For Each sp In geal

            ' number of inputs and outputs
            Dim inputCount As Integer = 0
            Dim outputCount As Integer = 0
            Dim pae2 As RTPathElement
            For Each pae2 In sp.Connections(Nothing)

                ' A connection counts as outgoing if it starts at the sum point, otherwise as
                ' incoming if it ends there. A path that both starts and ends at the same point is
                ' counted only once, as outgoing.
                If Not pae2.StartConnectionPoint Is Nothing AndAlso _
                 pae2.StartConnectionPoint.parent Is sp Then
                    ' output
                    outputCount = outputCount + 1

                ElseIf Not pae2.EndConnectionPoint Is Nothing AndAlso _
                    pae2.EndConnectionPoint.parent Is sp Then
                    ' input
                    inputCount = inputCount + 1
                End If

            Next

            If outputCount < 1 Then
                ' check for at least one output
                msg = "Die Summierungsstelle hat keine ausgehende Verbindung!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If


            If outputCount > 1 Then
                msg = "Die Summierungsstelle darf höchstens eine ausgehende Verbindung besitzen!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If

            If inputCount < 1 Then
                msg = "Die Summierungsstelle muss mindestens eine eingehende Verbindung besitzen!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If


        Next

        If branchCounter > 1 Then
            msg = "Es darf höchstens eine Summierungsstelle eine Feedback-Verbindung besitzen!"
            MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
            Return False
        End If

        '' check branch points:
        geal = New ArrayList
        For Each ge In pjal
            If TypeOf ge Is RTBranchPoint Then geal.Add(ge)
        Next

        Dim bp As RTBranchPoint
        For Each bp In geal

            ' number of inputs and outputs
            Dim inputCount As Integer = 0
            Dim outputCount As Integer = 0
            Dim pae2 As RTPathElement
            For Each pae2 In bp.Connections(Nothing)

                If Not pae2.StartConnectionPoint Is Nothing AndAlso _
                 pae2.StartConnectionPoint.parent Is bp Then
                    ' output
                    outputCount = outputCount + 1

                ElseIf Not pae2.EndConnectionPoint Is Nothing AndAlso _
                    pae2.EndConnectionPoint.parent Is bp Then
                    ' input
                    inputCount = inputCount + 1
                End If

            Next

            If inputCount < 1 Then
                msg = "Die Verzweigungsstelle muss eine eingehende Verbindung besitzen!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If

            If inputCount > 1 Then
                msg = "Die Verzweigungsstelle darf höchstens eine eingehende Verbindung besitzen!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If

            If outputCount < 1 Then
                msg = "Die Verzweigungsstelle muss mindestens eine ausgehende Verbindung besitzen!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If

        Next

        '' check paths:
        geal = New ArrayList
        For Each ge In pjal
            If TypeOf ge Is RTPathElement Then geal.Add(ge)
        Next

        Dim pjpe As RTPathElement
        For Each pjpe In geal

            If pjpe.StartConnectionPoint Is Nothing Then
                msg = "Die Verbindung besitzt kein Ursprungs-Element!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If
            If pjpe.EndConnectionPoint Is Nothing Then
                msg = "Die Verbindung besitzt kein Ziel-Element!"
                MsgBox(msg, MsgBoxStyle.OkOnly, "Fehler")
                Return False
            End If

        Next

        ' Assigning to the function name sets the return value; execution reaches here only if no
        ' check failed.
        testItegrity = True

    End Function

    ''' <summary>
    ''' Builds and shows the simulator window for the current equations, passing on preferences,
    ''' simulator geometry and print settings. The title combines description and file name. For
    ''' example, with working directory "C:\Work", file "C:\Work\loop.csd" and description
    ''' "Regelkreis", the +1 drops the separator, paramName becomes "loop.csd", and the title is
    ''' "Regelkreis - [loop.csd]". An empty description gives "[loop.csd]", an unsaved document
    ''' gives just the description, and a file outside the working directory keeps its full path.
    ''' </summary>
    Public Sub startSimulationDialog()
        Me.editor.deselectAll()
        Dim win As SimulatorForm
        Dim eq As TransformedEquations
        eq = Me.Equations
        win = New SimulatorForm(Me, eq)
        win.PrefProperties = PrefProperties
        win.SimulatorGeomerty = SimulatorGeometry
        ' The stored geometry is pushed into the new window before it is shown, so it opens with
        ' the saved layout.
        win.SimulatorGeomerty.applyData(win)
        win.PrinterSettings = RTEditor.Document.PrinterSettings
        win.PageSettings = RTEditor.Document.PageSettings

        Dim str As String
        Dim paramName As String
        paramName = RTEditor.Document.FileName
        str = props.getPropertyString("APP_WORKING_DIRECTORY")
        If paramName.StartsWith(str) Then
            paramName = paramName.Substring(str.Length + 1)
        End If
        str = RTEditor.Document.Description
        If str.Length > 0 AndAlso paramName.Length > 0 Then
            str = str & " - "
        End If
        If paramName.Length > 0 Then
            str = str & "[" & paramName & "]"
        End If
        win.Text = str

        Try
            win.updateDisplayValuesChanged(True, False)
            win.ShowDialog(Me)
            ' Runs after the modal window closes; the window is disposed here because ShowDialog
            ' does not dispose it.
            win.Dispose()
            win = Nothing
        Catch ex As Wolfram.NETLink.MathLinkException
            ' A link failure during simulation ends the kernel and detaches the link from each
            ' plot control and from the window's kernel before the window is closed and disposed.
            If Not MathKernel Is Nothing Then MathKernel.Link.TerminateKernel()
            MathKernel = Nothing
            win.FunctionControlResponse.MathPictureBox1.Link = Nothing
            win.FunctionControlNyquist.MathPictureBox1.Link = Nothing
            win.FunctionControlBode.MathPictureBox1.Link = Nothing
            win.FunctionControlRootLocus.MathPictureBox1.Link = Nothing
            win.MathKernel.Link = Nothing
            win.Close()
            win.Dispose()
            win = Nothing
            Console.Out.WriteLine("evaluation aborted")
        Catch ex As Exception
            Console.Out.WriteLine("Error starting simulator!")
            Console.Out.WriteLine(ex.ToString())
            Console.Out.WriteLine(ex.StackTrace)
            closeSimulatorProgress()
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user stop a running evaluation by killing the kernel; errors while terminating are
    ''' ignored, and MathKernel is cleared so the next simulation creates a new kernel.
    ''' </summary>
    Public Sub abortEvaluation()
        If MathKernel Is Nothing Then Exit Sub

        Try
            MathKernel.Link.TerminateKernel()
        Catch ex As Exception

        End Try
        MathKernel = Nothing

    End Sub

    Private Sub C1CommandAbortEvaluation_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAbortEvaluation.Click
        abortEvaluation()
    End Sub

    Friend Sub C1CommandSave_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        ' A document without a file name yet needs a target, so the Save As dialog is shown
        ' instead.
        If editor.FileName.Length = 0 Then
            saveAsImpl()
        Else
            editor.SaveDocument()
        End If

    End Sub

    Friend Sub C1CommandSaveAs_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        saveAsImpl()
    End Sub

    ''' <summary>
    ''' Temporary holder filled by doc_LoadMetaDataXML while a file loads; C1CommandOpen_Click moves
    ''' it into Equations afterwards.
    ''' </summary>
    Friend _loadedEquations As TransformedEquations
    ''' <summary>
    ''' Called for each metadata element while the document loads, dispatching on the element name.
    ''' Equations are always read into the holder. Editor geometry is applied to this control, and
    ''' simulator geometry replaces the current one, only while canApplyMetaData is True, so an
    ''' import does not change the current layout.
    ''' </summary>
    Private Sub doc_LoadMetaDataXML(ByVal reader As System.Xml.XmlTextReader, ByVal e As GraphicEditorLibIII.MetaDataLoadedEventArgs) Handles doc.LoadMetaDataXML
        If reader.Name.Equals("equations") Then
            _loadedEquations = New TransformedEquations(Me, Nothing)
            _loadedEquations.loadXML(reader)
        ElseIf reader.Name.Equals("editor") Then

            _loadedEditorGeometry = New EditorGeomData
            _loadedEditorGeometry.loadXML(reader)
            If canApplyMetaData Then
                _loadedEditorGeometry.applyData(Me)
                EditorGeometry = _loadedEditorGeometry
            End If

        ElseIf reader.Name.Equals("simulator") Then
            _loadedSimulatorGeometry = New SimulatorGeomData
            _loadedSimulatorGeometry.loadXML(reader)
            If canApplyMetaData Then
                SimulatorGeometry = _loadedSimulatorGeometry
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set True by Open and False by Import; it keeps the last value set until one of them runs
    ''' again.
    ''' </summary>
    Friend canApplyMetaData As Boolean = True
    Friend _loadedEditorGeometry As EditorGeomData
    Friend _loadedSimulatorGeometry As SimulatorGeomData
    ''' <summary>
    ''' Writes the metadata sections in the order equations, editor, simulator. Equations are
    ''' written only when valid, so stale results are never saved. Editor geometry is captured fresh
    ''' from the control with evaluateData rather than taken from the EditorGeometry field.
    ''' </summary>
    Private Sub doc_SaveMetaDataXML(ByVal writer As System.Xml.XmlTextWriter) Handles doc.SaveMetaDataXML

        If Not Equations Is Nothing AndAlso Equations.isValid Then
            Equations.saveXML(writer)
        End If

        With New EditorGeomData
            .evaluateData(Me)
            .saveXML(writer)
        End With

        If Not SimulatorGeometry Is Nothing Then
            SimulatorGeometry.saveXML(writer)
        End If
    End Sub

    ''' <summary>
    ''' Merges another file into the current document; with canApplyMetaData False, the imported
    ''' file's geometry is read but not applied.
    ''' </summary>
    Friend Sub C1CommandImport_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        Dim myResult As DialogResult

        With OpenFileDialog1
            .DefaultExt = "csd"
            .Filter = "Regelungstechnik (*.csd)|*.csd"
            .InitialDirectory = PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
        End With

        myResult = OpenFileDialog1.ShowDialog(Me)

        If myResult = DialogResult.OK Then

            Application.DoEvents()

            canApplyMetaData = False
            editor.Import(OpenFileDialog1.FileName)

        End If
    End Sub

    Friend Sub C1CommandExportXML_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandExportXML.Click
        Application.DoEvents()
        Dim myResult As DialogResult
        With SaveFileDialog1
            .DefaultExt = "csd"
            .Filter = "Regelungstechnik (*.csd)|*.csd"
            .InitialDirectory = PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
        End With

        myResult = SaveFileDialog1.ShowDialog(Me)

        If myResult = DialogResult.OK Then

            Application.DoEvents()
            editor.exportXML(SaveFileDialog1.FileName)

        End If
    End Sub

    Friend Sub C1CommandExportImage_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandExportImage.Click
        Application.DoEvents()
        Dim res As DialogResult
        With SaveFileDialog1
            .DefaultExt = "png"
            .Filter = "Portable Network Graphics (*.png)|*.png"
            .InitialDirectory = PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
        End With

        res = SaveFileDialog1.ShowDialog(Me)

        If res = DialogResult.OK Then

            Application.DoEvents()
            ' The image is exported with a white background.
            editor.exportImage(SaveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Png, Color.White)

        End If
    End Sub

    Friend Sub C1CommandExportPDF_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandExportPDF.Click
        Application.DoEvents()
        Dim res As DialogResult
        With SaveFileDialog1
            .DefaultExt = "pdf"
            .Filter = "Portable Document Format (*.pdf)|*.pdf"
            .InitialDirectory = PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
        End With

        res = SaveFileDialog1.ShowDialog(Me)

        If res = DialogResult.OK Then

            Application.DoEvents()
            editor.exportPDF(SaveFileDialog1.FileName)

        End If
    End Sub

    Friend Sub C1CommandCut_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandCut.Click
        ' DoEvents lets pending window messages, such as the menu closing, be handled before the
        ' editor starts work; every command handler here begins the same way.
        Application.DoEvents()
        editor.Cut()
    End Sub

    Friend Sub C1CommandCopy_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandCopy.Click
        Application.DoEvents()
        editor.Copy()
    End Sub

    Friend Sub C1CommandPaste_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandPaste.Click
        Application.DoEvents()
        editor.Paste()
    End Sub

    Friend Sub C1CommandDelete_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDelete.Click
        Application.DoEvents()
        editor.Delete()
    End Sub

    Friend Sub C1CommandPageSetup_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.PageSetup()

    End Sub

    Public Function RtPrintPreview() As RtPrintPreviewForm
        Dim win As New RtPrintPreviewForm

        With win
            .Client = RTEditor.Document
            .Document = .Client.documentRenderer()
        End With
        Return win
    End Function

    Friend Sub C1CommandPrintPreview_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        Dim win As RtPrintPreviewForm

        win = RtPrintPreview()

        Dim r As Rectangle = props.getPropertyRectangle("PREF_PRINTPREVIEW_BOUNDS")
        win.Location = r.Location
        win.Size = r.Size
        win.ShowDialog(Me)
        r.Location = win.Location
        r.Size = win.Size
        props.setPropertyRectangle("PREF_PRINTPREVIEW_BOUNDS", r)

    End Sub

    Friend Sub C1CommandPrint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.Print()

    End Sub

    Friend Sub C1CommandSelectAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandSelectAll.Click
        Application.DoEvents()
        editor.selectAll()
    End Sub

    Friend Sub C1CommandInvertSelection_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandInvertSelection.Click
        Application.DoEvents()
        editor.inverseSelection()
    End Sub

    Friend Sub C1CommandShowGrid_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandShowGrid.Click
        Application.DoEvents()
        ' A grid size of 0×0 means hidden: showing the grid uses a 10×10 grid, and hiding it also
        ' switches snapping off, so hidden grid lines cannot still constrain positions.
        If editor.GridSize.Equals(New Size(0, 0)) Then
            editor.GridSize = New Size(10, 10)
        Else
            editor.GridSize = New Size(0, 0)
            editor.SnapToGrid = False
        End If
    End Sub

    Friend Sub C1CommandSnapToGrid_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandSnapToGrid.Click
        Application.DoEvents()
        editor.SnapToGrid = Not editor.SnapToGrid
    End Sub

    Friend Sub C1CommandAddPathPoint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAddPathPoint.Click
        Application.DoEvents()
        editor.addPathPoint()
    End Sub

    Friend Sub C1CommandDeletePathPoint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDeletePathPoint.Click
        Application.DoEvents()
        editor.removePathPoint()
    End Sub

    Friend Sub C1CommandReversePath_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandReversePath.Click
        Application.DoEvents()
        editor.reversePath(Nothing)
    End Sub

    Friend Sub C1CommandToFront_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToFront.Click
        Application.DoEvents()
        Dim geal As ArrayList
        ' Only the currently selected elements change their drawing order.
        geal = editor.getSelectedElements
        editor.ToFront(geal)
    End Sub

    Friend Sub C1CommandToBack_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToBack.Click
        Application.DoEvents()
        Dim geal As ArrayList
        geal = editor.getSelectedElements
        editor.ToBack(geal)
    End Sub

    ''' <summary>
    ''' Each insertion command follows one pattern: clear the selection, create the element for the
    ''' current document at (-200, -200), outside the visible area, initialize it, then hand it to
    ''' addElementHover.
    ''' </summary>
    Friend Sub C1CommandRTPictureBox_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.deselectAll()
        Dim element As New RTPictureBox(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With

        editor.addElementHover(element)

    End Sub

    Friend Sub C1CommandRTTextBox_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.deselectAll()
        Dim element As New RTTextBox(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With

        editor.addElementHover(element)

    End Sub

    Friend Sub C1CommandRTElement_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.deselectAll()
        Dim element As New RTElement(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With

        editor.addElementHover(element)
    End Sub

    Friend Sub C1CommandRTMultiplier_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.deselectAll()
        Dim element As New RTMultiplier(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With

        editor.addElementHover(element)

    End Sub

    Friend Sub C1CommandRTDivider_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.deselectAll()

        Dim element As New RTDivider(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With

        editor.addElementHover(element)

    End Sub

    Friend Sub C1CommandSumPoint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.deselectAll()
        Dim element As New RTSumPoint(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With
        editor.addElementHover(element)

    End Sub

    Friend Sub C1CommandBranchPoint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        editor.deselectAll()
        Dim element As New RTBranchPoint(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With

        editor.addElementHover(element)

    End Sub

    ''' <summary>
    ''' Builds a default path from two path points 50 units apart horizontally, (0,0) and (50,0).
    ''' Both the path and its points get the same context menus that doc_CreateNewPath and
    ''' doc_CreateNewPathPoint assign.
    ''' </summary>
    Friend Sub C1CommandRTPath_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRTPath.Click
        Application.DoEvents()

        editor.deselectAll()

        Dim path As New RTPathElement(editor.Document, 1, ArrowType.SINGLE_ARROW)
        path.ContextMenu = C1ContextMenuPath

        Dim pp0 As New RTRoundPathPoint(editor.Document)
        path.GraphicElements.Add(pp0)
        With pp0
            .MidPoint = New Point(0, 0)
            .ContextMenu = C1ContextMenuPathPoint
        End With

        Dim pp1 As New RTRoundPathPoint(editor.Document)
        path.GraphicElements.Add(pp1)
        With pp1
            .MidPoint = New Point(50, 0)
            .ContextMenu = C1ContextMenuPathPoint
        End With

        With path
            .Location = New Point(-200, -200)
        End With

        ' Refresh to re-compute player
        path.Refresh()

        editor.addElementHover(path)

    End Sub

    Friend Sub C1CommandRTInput_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRTInput.Click
        Application.DoEvents()
        editor.deselectAll()

        Dim element As New RTInput(editor.Document)
        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With
        editor.addElementHover(element)

    End Sub

    Friend Sub C1CommandRTOutput_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRTOutput.Click
        Application.DoEvents()
        editor.deselectAll()

        Dim element As New RTOutput(editor.Document)

        With element
            .Location = New Point(-200, -200)
            .initializeComponents()
        End With

        editor.addElementHover(element)

    End Sub


    Friend Sub C1CommandStartSimulation_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Application.DoEvents()
        startSimulation()
    End Sub

    ''' <summary>
    ''' Attaches the path and path-point context menus to elements created while loading; the other
    ''' listed element types are matched but left unchanged.
    ''' </summary>
    Private Sub doc_PostLoading(ByVal sender As Object, ByVal ge As GraphicEditorLibIII.GraphicElement) Handles doc.PostLoading
        If TypeOf ge Is PathElement Then
            ge.ContextMenu = C1ContextMenuPath
        ElseIf TypeOf ge Is PathPoint Then
            ge.ContextMenu = C1ContextMenuPathPoint
        ElseIf TypeOf ge Is RTElement Then
        ElseIf TypeOf ge Is RTBranchPoint Then
        ElseIf TypeOf ge Is RTSumPoint Then
        End If
    End Sub

    ''' <summary>
    ''' Supplies the control's image lists to document elements by key name. A Nothing or unknown
    ''' key leaves e.value untouched.
    ''' </summary>
    Private Sub doc_GettingObject(ByVal sender As Object, ByVal e As GraphicEditorLibIII.GettingObjectEventArgs) Handles doc.GettingObject
        If e.key Is Nothing Then
            Return
        ElseIf e.key.Equals("ElementTypeImages") Then
            e.value = Me.ImageListRTElementTypes
        ElseIf e.key.Equals("VariableImages") Then
            e.value = Me.ImageListRTVariables
        ElseIf e.key.Equals("ElementFormulaImages") Then
            e.value = Me.ImageListRTElementFormulaImages
        ElseIf e.key.Equals("InputInfoImages") Then
            e.value = Me.ImageListRTInputInfoImages
        End If
    End Sub

#Region "DirtyChanged"

    ''' <summary>
    ''' Last dirty state forwarded to listeners; DirtyChanged is raised only when a new state
    ''' differs from it.
    ''' </summary>
    Friend _dirty As Boolean = False
    ' Wird ausgelöst, wenn ein Dokument dirty-Status ändert
    Public Event DirtyChanged(ByVal sender As Object, ByVal e As DirtyChangeEventArgs)

    ' Ueberladbare Methode, die automatisch beim Dirty-Statuswechsel ausgeloest wird
    Public Overridable Sub OnDirtyChanged(ByVal sender As Object, ByVal e As DirtyChangeEventArgs)
    End Sub

    ''' <summary>
    ''' Clean (not dirty) notifications only update the forwarded state. Dirty notifications first
    ''' decide whether the change invalidates the cached Equations: any STRUCTURECHANGE does, and so
    ''' do property changes that affect the loop's equations. The new state is then forwarded.
    ''' </summary>
    Private Sub doc_DirtyChanged(ByVal sender As GraphicDocument, ByVal e As DirtyChangeEventArgs) Handles doc.DirtyChanged

        ' Vorzeitiger Ausstieg falls DirtyArgumente leer
        If Not e.dirty Then

            If e.dirty <> _dirty Then
                _dirty = e.dirty
                fireDirtyChangedEvent(e)
            End If

            Return
        End If

        ' Loesche die Gleichungen bei Dirty-Events, die so etwa Auswirkung auf die Gleichung haben

        If e.action = DirtyChangeAction.PROPERTYCHANGE Then
            ' With no equations cached there is nothing to invalidate, so only the dirty state is
            ' forwarded.
            If Equations Is Nothing Then
                If e.dirty <> _dirty Then
                    _dirty = e.dirty
                    fireDirtyChangedEvent(e)
                End If

                Return
            End If

            ' A property change without userData returns at once, leaving _dirty and the event
            ' unchanged.
            If e.userData Is Nothing Then
                Return

            ElseIf (e.userData).Equals("ID") Then
                ' An ID change invalidates the equations whatever kind of element raised it.
                Equations = Nothing
            ElseIf TypeOf e.userData Is String Then

                If TypeOf e.source Is RTElement Then

                    ' Renaming a variable matters only when the element does not keep its
                    ' variable; toggling KeepVariable itself always invalidates.
                    If CStr(e.userData).StartsWith("Variable") Then
                        If Not CType(e.source, RTElement).KeepVariable Then
                            Equations = Nothing
                        End If
                    ElseIf CStr(e.userData).Equals("ElementType") Then
                        Equations = Nothing
                    ElseIf CStr(e.userData).Equals("KeepVariable") Then
                        Equations = Nothing
                    End If

                ElseIf TypeOf e.source Is RTInput Then

                    If CStr(e.userData).StartsWith("Variable") Then
                        If Not CType(e.source, RTInput).KeepVariable Then
                            Equations = Nothing
                        End If
                    ElseIf CStr(e.userData).Equals("InputType") Then
                        Equations = Nothing
                    ElseIf CStr(e.userData).Equals("InputSignal") Then
                        Equations = Nothing
                    ElseIf CStr(e.userData).Equals("KeepVariable") Then
                        Equations = Nothing
                    End If

                ElseIf TypeOf e.source Is RTPathElement Then

                    ' Changing how a path is summed, or whether it is a feedback path, changes the
                    ' loop equations.
                    If CStr(e.userData).Equals("PathSumming") Then
                        Equations = Nothing
                    End If

                    If CStr(e.userData).Equals("FeedbackPath") Then
                        Equations = Nothing
                    End If

                ElseIf TypeOf e.source Is RTSumPoint Then

                ElseIf TypeOf e.source Is RTPictureBox Then

                End If

            End If

        ElseIf e.action = DirtyChangeAction.STRUCTURECHANGE Then
            ' Adding, removing or reconnecting elements always invalidates the equations.
            Equations = Nothing
        End If

        If e.dirty <> _dirty Then
            _dirty = e.dirty
            fireDirtyChangedEvent(e)
        End If

    End Sub

    ''' <summary>
    ''' The overridable hook runs before subscribers get the public event, matching the order used
    ''' for LoopTypeChanged.
    ''' </summary>
    Public Sub fireDirtyChangedEvent(ByVal e As DirtyChangeEventArgs)
        OnDirtyChanged(Me, e)
        RaiseEvent DirtyChanged(Me, e)
    End Sub

#End Region

End Class
