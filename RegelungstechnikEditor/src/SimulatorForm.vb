' Shows the simulation of a control-loop diagram on five tab pages: time response, Nyquist plot,
' Bode diagram, root locus and a formula sheet. Each view update reads the current tab and its
' display mode, builds one SimulatorPipelineEntry (a Mathematica substitution string, a command
' string, a plot style, the target control and the refresh and range flags) and appends it to
' Pipeline, which createAll hands to a SimulatorPipelineWorker. The formula sheet is built
' differently: createFormulaProperties calls MathKernel.Compute step by step on the editor's
' shared kernel and wraps each result in HoldForm for display. The form also implements
' PrintPreviewFormInterface, where PageSettings drives applyPageSetup and documentRenderer builds
' a C1PrintDocument from the editor page, the plot images and the formula images. RTEditor and
' Equations must be set before createAll runs, and Closing sets isClosing so that later update
' requests are dropped.
Imports System.ComponentModel
Imports Wolfram.NETLink

Imports GraphicEditorLibIII
Imports C1.Win.C1Command
Imports C1.C1PrintDocument

Public Class SimulatorForm
    Implements PrintPreviewFormInterface

    ''' <summary>
    ''' The editor's graphic document, taken by reference from RTEditor in createAll; the same
    ''' object is shown by RtPreviewControl1 and is walked again in Dispose to remove the
    ''' back-references.
    ''' </summary>
    Friend WithEvents doc As GraphicEditorLibIII.GraphicDocument

    ''' <summary>
    ''' Raised by the SelectedElement setter only when the new element differs from the previous
    ''' one, and after the overridable OnSelectedElementChanged hook has run.
    ''' </summary>
    Public Event SelectedElementChanged(ByVal sender As SimulatorForm, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised by the PrinterSettings setter only when the new settings do not compare Equal to the
    ''' ones held before, after OnPrinterSettingsChanged.
    ''' </summary>
    Public Event PrinterSettingsChanged(ByVal sender As SimulatorForm, ByVal ps As System.Drawing.Printing.PrinterSettings)
    ''' <summary>
    ''' Raised by the PageSettings setter after OnPageSettingsChanged, which recalculates the
    ''' printable area through applyPageSetup before any subscriber sees the event.
    ''' </summary>
    Public Event PageSettingsChanged(ByVal sender As SimulatorForm, ByVal ps As System.Drawing.Printing.PageSettings)

    ''' <summary>
    ''' InitializeComponent has to run before createAll, because createAll assigns properties on
    ''' designer-created controls such as RtPreviewControl1, RtPropertyControl1 and FormulaControl1.
    ''' </summary>
    Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Code hinzufügen, um nach InitializeComponent() eine Initialisierung durchzuführen
        createAll()
    End Sub

    ''' <summary>
    ''' When True, the response update and createFormulaProperties echo the generated substitution
    ''' strings, package path and commands to the console; nothing in this class changes it from
    ''' False.
    ''' </summary>
    Private _debug As Boolean = False

    ''' <summary>
    ''' Source of the graphic document, the kernel link and the MathKernel used throughout the form;
    ''' the form only holds a reference to it.
    ''' </summary>
    Friend _rtEditor As RegelungstechnikEditor.RTEditorControl
    Public Property RTEditor() As RegelungstechnikEditor.RTEditorControl
        Get
            Return _rtEditor
        End Get
        Set(ByVal Value As RegelungstechnikEditor.RTEditorControl)
            _rtEditor = Value
        End Set
    End Property

    ''' <summary>
    ''' Supplies every Mathematica expression the form sends out: value substitution strings, open
    ''' and closed loop transfer functions in s, output and input functions in t, the root-locus
    ''' validity flag and the map from IDs to inner transformation IDs.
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

    ''' <summary>
    ''' Forwards to the editor on every read, so the form and the editor share one kernel;
    ''' createFormulaProperties sets its ResultFormat before each Compute because other users of the
    ''' same kernel can change it.
    ''' </summary>
    Public ReadOnly Property MathKernel() As Wolfram.NETLink.MathKernel
        Get
            MathKernel = RTEditor.MathKernel()
        End Get
    End Property

    ''' <summary>
    ''' The order matters: RTEditor and Equations are stored and the four function controls receive
    ''' the editor's kernel link before createAll, which reads RTEditor.doc. FormulaControl1 gets no
    ''' kernel link here.
    ''' </summary>
    Public Sub New(ByVal rtEditorControl As RegelungstechnikEditor.RTEditorControl, ByVal e As TransformedEquations)
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Code hinzufügen, um nach InitializeComponent() eine Initialisierung durchzuführen
        '
        RTEditor = rtEditorControl
        Equations = e
        FunctionControlResponse.KernelLink = rtEditorControl.MathKernelLink
        FunctionControlNyquist.KernelLink = rtEditorControl.MathKernelLink
        FunctionControlBode.KernelLink = rtEditorControl.MathKernelLink
        FunctionControlRootLocus.KernelLink = rtEditorControl.MathKernelLink
        createAll()
    End Sub

    ''' <summary>
    ''' Binds the form to the editor document. The preview shows the same document, the property and
    ''' formula controls get a back-reference to this form, and every RTElement or RTInput in
    ''' PaintJobs gets Simulator = Me; other element types are left alone. The worker is created
    ''' last, over the Pipeline object that exists at that moment.
    ''' </summary>
    Sub createAll()

        doc = RTEditor.doc
        RtPreviewControl1.Document = RTEditor.doc
        RtPropertyControl1.Simulator = Me
        FormulaControl1.Simulator = Me

        Dim ele As GraphicElement
        For Each ele In doc.PaintJobs
            If TypeOf ele Is RTElement Then
                CType(ele, RTElement).Simulator = Me
            ElseIf TypeOf ele Is RTInput Then
                CType(ele, RTInput).Simulator = Me
            End If
        Next

        PipelineWorker = New SimulatorPipelineWorker(Pipeline, Me)
    End Sub

    ''' <summary>
    ''' Undoes what createAll did: it walks the current PaintJobs and clears Simulator on the same
    ''' two element types so the document stops pointing at this form. It then disposes the worker
    ''' and only after that lets the base form release its controls.
    ''' </summary>
    Public Overloads Sub Dispose()

        Dim ele As GraphicElement
        For Each ele In doc.PaintJobs
            If TypeOf ele Is RTElement Then
                CType(ele, RTElement).Simulator = Nothing
            ElseIf TypeOf ele Is RTInput Then
                CType(ele, RTInput).Simulator = Nothing
            End If
        Next

        PipelineWorker.Dispose()

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Queue of pending computations. It is created together with the form, so it already exists
    ''' when createAll passes it to the worker. Each update method appends exactly one entry through
    ''' addToPipeline.
    ''' </summary>
    Friend _pipeline As SimulatorPipeline = New SimulatorPipeline
    Public Property Pipeline() As SimulatorPipeline
        Get
            Return _pipeline
        End Get
        Set(ByVal Value As SimulatorPipeline)
            _pipeline = Value
        End Set
    End Property

    ''' <summary>
    ''' Created in createAll and disposed in Dispose; killKernel on it is called from every Abort
    ''' handler and from Closing.
    ''' </summary>
    Friend _pipelineWorker As SimulatorPipelineWorker
    Public Property PipelineWorker() As SimulatorPipelineWorker
        Get
            Return _pipelineWorker
        End Get
        Set(ByVal Value As SimulatorPipelineWorker)
            _pipelineWorker = Value
        End Set
    End Property

    ''' <summary>
    ''' Never assigned in this class, yet Closing calls evaluateData on it and documentRenderer
    ''' calls evaluateImages and reads formulaImages, so it must be set from outside before either
    ''' of these runs.
    ''' </summary>
    Friend _geomData As SimulatorGeomData
    Public Property SimulatorGeomerty() As SimulatorGeomData
        Get
            Return _geomData
        End Get
        Set(ByVal Value As SimulatorGeomData)
            _geomData = Value
        End Set
    End Property

    ''' <summary>
    ''' Preference store. It is read for APP_DIRECTORY (help file and package path) and
    ''' APP_WORKING_DIRECTORY (window title); setTitle exits early while it is Nothing.
    ''' </summary>
    Friend props As PropertiesManager
    Property PrefProperties() As PropertiesManager
        Get
            PrefProperties = props
        End Get
        Set(ByVal Value As PropertiesManager)
            ' The value is stored first and then read back through the getter, so all four
            ' function controls receive the same instance; FormulaControl1 is not given the
            ' preferences here.
            props = Value
            ' Properties bei den Funktionskontroll-Elementen setzen (Sonderlocke)
            FunctionControlResponse.PrefProperties = PrefProperties
            FunctionControlNyquist.PrefProperties = PrefProperties
            FunctionControlBode.PrefProperties = PrefProperties
            FunctionControlRootLocus.PrefProperties = PrefProperties
            ' Setting help namespace
            Dim help_namespace As String = props.getPropertyString("APP_DIRECTORY") + "\doc\red.chm"
            ' The help file is APP_DIRECTORY plus a fixed relative path. startHelp opens this
            ' namespace, and SetShowHelp turns on help for the form itself.
            HelpProvider1.HelpNamespace = help_namespace
            HelpProvider1.SetShowHelp(Me, True)
        End Set
    End Property

    ''' <summary>
    ''' Scratch values shared by the response, Nyquist, Bode and root locus updates: each call
    ''' overwrites them before it builds its entry, so they only hold the last queued command and
    ''' style. The formula update declares its own local cmdStr.
    ''' </summary>
    Friend cmdStr As String = ""
    Friend style As FunctionStyle

    ''' <summary>
    ''' Queues a recomputation only for the tab that is currently shown; the other views are not
    ''' queued by this call. isRefresh marks user-requested redraws (refresh button, menu choice)
    ''' and isRangeChange marks a changed plot range; both are copied unchanged into the pipeline
    ''' entry.
    ''' </summary>
    Public Sub updateDisplayValuesChanged(Optional ByVal isRefresh As Boolean = False, Optional ByVal isRangeChange As Boolean = False)
        If TabControl1.SelectedTab Is TabPageResponse Then
            updateResponseDisplayValuesChanged(isRefresh, isRangeChange)
        ElseIf TabControl1.SelectedTab Is TabPageNyquist Then
            updateNyquistDisplayValuesChanged(isRefresh, isRangeChange)
        ElseIf TabControl1.SelectedTab Is TabPageBode Then
            updateBodeDisplayValuesChanged(isRefresh, isRangeChange)
        ElseIf TabControl1.SelectedTab Is TabPageRootLocus Then
            updateRootLocusDisplayValuesChanged(isRefresh, isRangeChange)
        ElseIf TabControl1.SelectedTab Is TabPageFormula Then
            updateFormulaDisplayValuesChanged(isRefresh, isRangeChange)
        End If
    End Sub

    ''' <summary>
    ''' Set at the very start of Closing and never reset. Every update method tests it first, so no
    ''' new pipeline entries are queued while the kernel is being killed and the form is closing.
    ''' </summary>
    Friend isClosing As Boolean = False

    ''' <summary>
    ''' Selects what the response tab plots: "y" is the output, "quasiW" the quasi input, "_"
    ''' followed by an ID is an input function, and any other text is an ID whose disturbance
    ''' transfer function is plotted. The response menu click handlers write it.
    ''' </summary>
    Friend _displayResponseFunction As String = "y"

    Friend _responseC1CommandList As New ArrayList

    ''' <summary>
    ''' Chooses the expression and colour from _displayResponseFunction, then queues one entry for
    ''' FunctionControlResponse together with the current value substitutions. Any exception, for
    ''' example an ID that the equations' maps cannot resolve, is swallowed without output, and then
    ''' nothing is queued.
    ''' </summary>
    Public Sub updateResponseDisplayValuesChanged(Optional ByVal isRefresh As Boolean = False, Optional ByVal isRangeChange As Boolean = False)
        If isClosing Then Exit Sub
        Try
            ' Create substitutions to formula values in t (for transformed variables to be appear in formulas and functions)
            Dim valueSubst As String = ""
            ' The same substitution string is attached to every entry, so the parameter values
            ' always travel together with the command they belong to.
            valueSubst = Equations.createSubstitutionsToFormulaValuesInT()
            If _debug Then
                System.Console.Out.WriteLine(valueSubst)
            End If
            ' prepare transformed function in t
            Dim id As String
            Dim tfuncInT As String
            If _displayResponseFunction.Equals("y") Then
                cmdStr = "" + Equations.outputFunctionInT
                style = New FunctionStyle
                With style
                    .color = Color.Red
                End With
            ElseIf _displayResponseFunction.Equals("quasiW") Then
                cmdStr = "" + Equations.quasiInputFunctionInT
                style = New FunctionStyle
                With style
                    .color = Color.Blue
                End With
            ElseIf _displayResponseFunction.StartsWith("_") Then
                id = _displayResponseFunction.Substring(1)
                id = Equations.dictionaryFromIDToInnerTransformationID(id)
                cmdStr = "" + CStr(Equations.inputFunctionsInT(id))
                style = New FunctionStyle
                With style
                    .color = Color.Blue
                End With
            Else
                ' Any value without the leading underscore, other than "y" and "quasiW", is taken
                ' as a plain ID and looked up in disturbanceTransferFunctionsInT; the curve is red
                ' like the output.
                id = _displayResponseFunction
                id = Equations.dictionaryFromIDToInnerTransformationID(id)
                tfuncInT = Equations.disturbanceTransferFunctionsInT(id)
                cmdStr = "" + tfuncInT
                style = New FunctionStyle
                With style
                    .color = Color.Red
                End With
            End If
            ' create pipeline entries for computation
            Dim e As New SimulatorPipelineEntry
            ' subStr carries the value substitutions, cmdStr the expression, style the colour and
            ' destination the control that shows the result. The response entry leaves display
            ' unset, unlike the Bode and root locus entries.
            With e
                .subStr = valueSubst
                .cmdStr = cmdStr
                .style = style
                .destination = FunctionControlResponse
                .isRefresh = isRefresh
                .isRangeChange = isRangeChange
            End With
            ' add pipelines
            Pipeline.addToPipeline(e)
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Queues the open-loop transfer function in s for the Nyquist control, drawn in red. Unlike
    ''' the response update, errors are printed to the console before being swallowed.
    ''' </summary>
    Public Sub updateNyquistDisplayValuesChanged(Optional ByVal isRefresh As Boolean = False, Optional ByVal isRangeChange As Boolean = False)
        If isClosing Then Exit Sub
        Dim tfuncInS As String
        Dim pipeEntryLoopNyquist As SimulatorPipelineEntry
        Try
            ' Estimate substitutions
            Dim valueSubst As String
            valueSubst = Equations.createSubstitutionsToFormulaValuesInT()
            ' prepare Ortskurve of open loop transfer function
            tfuncInS = Equations.openLoopTransferFunctionInS
            style = New FunctionStyle
            With style
                .color = Color.Red
            End With
            ' create pipeline entries for computation
            pipeEntryLoopNyquist = New SimulatorPipelineEntry
            With pipeEntryLoopNyquist
                .subStr = valueSubst
                .cmdStr = tfuncInS
                .style = style
                .destination = FunctionControlNyquist
                .isRefresh = isRefresh
                .isRangeChange = isRangeChange
            End With
            ' add pipeline entry
            Pipeline.addToPipeline(pipeEntryLoopNyquist)
        Catch ex As Exception
            System.Console.Out.WriteLine(ex.ToString)
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Either "amp", "phase" or "both"; the Bode menu commands set it, and it is passed on as the
    ''' entry's display field.
    ''' </summary>
    Friend _displayBodeFunction As String = "amp"
    ''' <summary>
    ''' Uses the same open-loop function and substitutions as the Nyquist update; only the
    ''' destination and the display mode differ, so switching between amplitude and phase queues a
    ''' full recomputation.
    ''' </summary>
    Public Sub updateBodeDisplayValuesChanged(Optional ByVal isRefresh As Boolean = False, Optional ByVal isRangeChange As Boolean = False)
        If isClosing Then Exit Sub
        Dim tfuncInS As String
        Dim pipeEntry As SimulatorPipelineEntry
        Try
            ' Estimate substitutions
            Dim valueSubst As String

            valueSubst = Equations.createSubstitutionsToFormulaValuesInT()
            ' prepare Bode of open loop transfer function
            tfuncInS = Equations.openLoopTransferFunctionInS
            style = New FunctionStyle
            With style
                .color = Color.Red
            End With
            ' create pipeline entries for computation
            pipeEntry = New SimulatorPipelineEntry
            With pipeEntry
                .subStr = valueSubst
                .cmdStr = tfuncInS
                .style = style
                .destination = FunctionControlBode
                .display = _displayBodeFunction
                .isRefresh = isRefresh
                .isRangeChange = isRangeChange
            End With
            ' add pipeline entry
            Pipeline.addToPipeline(pipeEntry)
        Catch ex As Exception
            System.Console.Out.WriteLine(ex.ToString)
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' One of "normal", "amplitude3D", "phase3D", "contourAmplitude" or "contourPhase", set by the
    ''' five root locus menu commands and passed as the entry's display field.
    ''' </summary>
    Friend _displayRootLocusFunction As String = "normal"
    ''' <summary>
    ''' Queues the open-loop function in s for the root locus control with the selected display
    ''' mode. The entry is queued even when Equations.isValidRootLocus is False; only
    ''' setTabPageTitel and documentRenderer check that flag.
    ''' </summary>
    Public Sub updateRootLocusDisplayValuesChanged(Optional ByVal isRefresh As Boolean = False, Optional ByVal isRangeChange As Boolean = False)
        If isClosing Then Exit Sub
        Dim tfuncInS As String
        Dim pipeEntry As SimulatorPipelineEntry
        Try
            ' Estimate substitutions
            Dim valueSubst As String

            valueSubst = Equations.createSubstitutionsToFormulaValuesInT()
            ' prepare root locus of open loop transfer function
            tfuncInS = Equations.openLoopTransferFunctionInS
            style = New FunctionStyle
            With style
                .color = Color.Red
            End With
            ' create pipeline entries for computation
            pipeEntry = New SimulatorPipelineEntry
            With pipeEntry
                .subStr = valueSubst
                .cmdStr = tfuncInS
                .style = style
                .destination = FunctionControlRootLocus
                .display = _displayRootLocusFunction
                .isRefresh = isRefresh
                .isRangeChange = isRangeChange
            End With
            ' add pipeline entry
            Pipeline.addToPipeline(pipeEntry)
        Catch ex As Exception
            System.Console.Out.WriteLine(ex.ToString)
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Queues an entry for FormulaControl1 that has an empty command, no style and an empty
    ''' display; only the value substitutions and the two flags carry information to the formula
    ''' view.
    ''' </summary>
    Public Sub updateFormulaDisplayValuesChanged(Optional ByVal isRefresh As Boolean = False, Optional ByVal isRangeChange As Boolean = False)
        If isClosing Then Exit Sub
        Try
            ' Estimate substitutions
            Dim valueSubst As String = Equations.createSubstitutionsToFormulaValuesInT()
            Dim cmdStr As String = ""
            Dim pipeEntry As New SimulatorPipelineEntry
            With pipeEntry
                .subStr = valueSubst
                .cmdStr = cmdStr
                .style = Nothing
                .destination = FormulaControl1
                .display = ""
                .isRefresh = isRefresh
                .isRangeChange = isRangeChange
            End With
            ' add pipeline entry
            Pipeline.addToPipeline(pipeEntry)
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    Friend _selectedElement As GraphicElement
    Public Property SelectedElement() As GraphicElement
        Get
            Return _selectedElement
        End Get
        Set(ByVal Value As GraphicElement)

            ' The new value is stored before the comparison, so the field is always current. If
            ' the same element is set again, the setter leaves without calling the hook, raising
            ' the event or rebuilding the property grid. Otherwise the overridable hook runs
            ' first, then the subscribers, then RtPropertyControl1 shows the element's properties.
            Dim se As GraphicElement = _selectedElement

            _selectedElement = Value

            If se Is Value Then Exit Property

            OnSelectedElementChanged(Me, New EventArgs())
            RaiseEvent SelectedElementChanged(Me, New EventArgs())

            RtPropertyControl1.createAndShowPropertiesFrom(Value, True)

        End Set

    End Property

    ''' <summary>
    ''' Empty hook for subclasses; it runs before SelectedElementChanged is raised, and only when
    ''' the selection really changed.
    ''' </summary>
    Public Overridable Sub OnSelectedElementChanged(ByVal sender As SimulatorForm, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Keeps the form's selection in step with clicks in the preview; because it goes through the
    ''' property, selecting the same element again raises no event.
    ''' </summary>
    Private Sub RtPreviewControl1_SelectedElementChanged(ByVal sender As RTPreviewControl, ByVal e As System.EventArgs) Handles RtPreviewControl1.SelectedElementChanged
        SelectedElement = RtPreviewControl1.SelectedElement
    End Sub

    ''' <summary>
    ''' Runs in this order: isClosing blocks new pipeline entries, focus moves to the preview, the
    ''' running kernel computation is killed, and then the geometry data is evaluated from this
    ''' form. The close is never cancelled here.
    ''' </summary>
    Private Sub SimulatorForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        isClosing = True

        RtPreviewControl1.Focus()
        PipelineWorker.killKernel()
        SimulatorGeomerty.evaluateData(Me)
    End Sub

    Public Sub startHelp()
        Dim fStyle As HelpNavigator = HelpNavigator.TableOfContents
        ' Opens the table of contents of the help file that the PrefProperties setter placed in
        ' HelpProvider1.HelpNamespace.
        System.Windows.Forms.Help.ShowHelp(Me, HelpProvider1.HelpNamespace, fStyle)
    End Sub

    ''' <summary>
    ''' Refresh on the response or Bode control queues the visible tab again with isRefresh True and
    ''' repaints the form at once. The Nyquist, root locus and formula controls have their own
    ''' handlers with the same body because their sender types differ.
    ''' </summary>
    Private Sub FunctionControl_RefreshClicked(ByVal sender As FunctionControl, ByVal e As EventArgs) Handles FunctionControlResponse.RefreshClicked, FunctionControlBode.RefreshClicked
        updateDisplayValuesChanged(True)
        Me.Refresh()
    End Sub

    Private Sub ParametricFunctionControl_RefreshClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs) Handles FunctionControlNyquist.RefreshClicked
        updateDisplayValuesChanged(True)
        Me.Refresh()
    End Sub

    Private Sub RootLocusFunctionControl_RefreshClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs) Handles FunctionControlRootLocus.RefreshClicked
        updateDisplayValuesChanged(True)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Abort only kills the kernel through the worker; this handler does not touch the entries
    ''' already queued in Pipeline.
    ''' </summary>
    Private Sub FunctionControl_AbortClicked(ByVal sender As FunctionControl, ByVal e As EventArgs) Handles FunctionControlResponse.AbortClicked, FunctionControlBode.AbortClicked
        PipelineWorker.killKernel()
    End Sub

    Private Sub ParametricFunctionControl_AbortClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs) Handles FunctionControlNyquist.AbortClicked
        PipelineWorker.killKernel()
    End Sub

    Private Sub RootLocusFunctionControl_AbortClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs) Handles FunctionControlRootLocus.AbortClicked
        PipelineWorker.killKernel()
    End Sub

    ''' <summary>
    ''' The Report button on every view opens the same report, which covers all views and not just
    ''' the one clicked.
    ''' </summary>
    Private Sub FunctionControl_ReportClicked(ByVal sender As FunctionControl, ByVal e As EventArgs) Handles FunctionControlResponse.ReportClicked, FunctionControlBode.ReportClicked
        startReport()
    End Sub

    Private Sub ParametricFunctionControl_ReportClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs) Handles FunctionControlNyquist.ReportClicked
        startReport()
    End Sub

    Private Sub RootLocusFunctionControl_ReportClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs) Handles FunctionControlRootLocus.ReportClicked
        startReport()
    End Sub

    ''' <summary>
    ''' Every view's Help button opens the same table of contents.
    ''' </summary>
    Private Sub FunctionControl_HelpClicked(ByVal sender As FunctionControl, ByVal e As EventArgs) Handles FunctionControlResponse.HelpClicked, FunctionControlBode.HelpClicked
        startHelp()
    End Sub

    Private Sub ParametricFunctionControl_HelpClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs) Handles FunctionControlNyquist.HelpClicked
        startHelp()
    End Sub

    Private Sub RootLocusFunctionControl_HelpClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs) Handles FunctionControlRootLocus.HelpClicked
        startHelp()
    End Sub

    Private Sub FormulaControl_RefreshClicked(ByVal sender As FormulaControl, ByVal e As EventArgs) Handles FormulaControl1.RefreshClicked
        updateDisplayValuesChanged(True)
        Me.Refresh()
    End Sub

    Private Sub FormulaControl_AbortClicked(ByVal sender As FormulaControl, ByVal e As EventArgs) Handles FormulaControl1.AbortClicked
        PipelineWorker.killKernel()
    End Sub

    Private Sub FormulaControl_ReportClicked(ByVal sender As FormulaControl, ByVal e As EventArgs) Handles FormulaControl1.ReportClicked
        startReport()
    End Sub

    Private Sub FormulaControl_HelpClicked(ByVal sender As FormulaControl, ByVal e As EventArgs) Handles FormulaControl1.HelpClicked
        startHelp()
    End Sub

    ''' <summary>
    ''' A menu choice changes the mode and queues the visible tab with isRefresh True; the check
    ''' mark follows the next time the popup is built, because it reads _displayResponseFunction.
    ''' </summary>
    Private Sub C1CommandResponseFunction_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandResponseFunction.Click
        _displayResponseFunction = "y"
        updateDisplayValuesChanged(True)
    End Sub

    Private Sub C1CommandQuasiInputFunction_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandQuasiInputFunction.Click
        _displayResponseFunction = "quasiW"
        updateDisplayValuesChanged(True)
    End Sub

    ''' <summary>
    ''' Attached with AddHandler in FunctionControlResponse_DisplayModePopup, not through Handles.
    ''' The ID is the command text after the "Größe " prefix, so the text built there and the prefix
    ''' length used here must stay in step.
    ''' </summary>
    Private Sub C1CommandInputFunction_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        If Not TypeOf sender Is C1Command Then Exit Sub
        Dim comm As C1Command = CType(sender, C1Command)
        Dim itemName As String = comm.Text.Substring("Größe ".Length)
        _displayResponseFunction = "_" + itemName
        updateDisplayValuesChanged(True)
    End Sub

    ''' <summary>
    ''' Takes the ID after the "Größenübertragungsfunktion " prefix and stores it without an
    ''' underscore; that missing prefix is how updateResponseDisplayValuesChanged tells a
    ''' disturbance transfer function apart from an input function.
    ''' </summary>
    Private Sub C1CommandDisturbanceTransferFunction_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        If Not TypeOf sender Is C1Command Then Exit Sub
        Dim comm As C1Command = CType(sender, C1Command)
        Dim itemName As String = comm.Text.Substring("Größenübertragungsfunktion ".Length)
        _displayResponseFunction = itemName
        updateDisplayValuesChanged(True)
    End Sub

    ''' <summary>
    ''' Rebuilds the display mode menu every time it opens. The links are cleared, the two fixed
    ''' commands are added back with their current check state, and then one input command and one
    ''' disturbance command are created for each ID key, each with a fresh C1Command and handler.
    ''' </summary>
    Private Sub FunctionControlResponse_DisplayModePopup(ByVal sender As FunctionControl, ByVal e As System.EventArgs) Handles FunctionControlResponse.DisplayModePopup
        Dim comm As C1Command
        Dim firstEntry As Boolean
        Dim comm2 As C1Command

        With FunctionControlResponse.C1CommandDisplayMode.CommandLinks
            ' remove all previous items
            .Clear()
            Dim k As Object
            For Each k In _responseC1CommandList
                ' remove command
                C1CommandHolder1.Commands.Remove(k)
            Next
            ' add new items
            Dim r As New C1CommandLink(C1CommandResponseFunction)
            ' Checked is set on the command behind the link, so it reflects the current mode each
            ' time the menu is built.
            r.Command.Checked = (_displayResponseFunction.Equals("y"))
            .Add(r)
            r = New C1CommandLink(C1CommandQuasiInputFunction)
            ' A delimiter starts a new visual group in the menu; here it separates the quasi input
            ' from the output entry.
            r.Delimiter = True
            r.Command.Checked = (_displayResponseFunction.Equals("quasiW"))
            .Add(r)
            ' The keys are copied once, so both loops below see the same order. With the keys W1
            ' and Z1 the menu reads: output, quasi input, Größe W1, Größe Z1,
            ' Größenübertragungsfunktion W1, Größenübertragungsfunktion Z1.
            Dim lst As New ArrayList(Equations.dictionaryFromIDToInnerTransformationID.Keys)
            firstEntry = True
            Dim id As String
            For Each id In lst
                ' create a command and menu item
                comm = New C1Command()
                With comm
                    .Text = "Größe " + id
                    AddHandler comm.Click, AddressOf C1CommandInputFunction_Click
                End With
                r = New C1CommandLink(comm)
                ' Only the first input command gets a delimiter, so all input functions form one
                ' group.
                If firstEntry Then
                    r.Delimiter = True
                    firstEntry = False
                End If
                .Add(r)
                ' "_" followed by the ID matches what C1CommandInputFunction_Click stores, so the
                ' currently selected input function gets the check mark.
                If _displayResponseFunction.Equals("_" + id) Then r.Command.Checked = True
            Next
            firstEntry = True
            For Each id In lst
                ' create a command and menu item
                comm2 = New C1Command()
                With comm2
                    .Text = "Größenübertragungsfunktion " + id
                    AddHandler comm2.Click, AddressOf C1CommandDisturbanceTransferFunction_Click
                End With
                r = New C1CommandLink(comm2)
                ' The first disturbance command opens a third group after the input functions.
                If firstEntry Then
                    r.Delimiter = True
                    firstEntry = False
                End If
                .Add(r)
                ' The plain ID matches the value C1CommandDisturbanceTransferFunction_Click
                ' stores, checking the selected disturbance transfer function.
                If _displayResponseFunction.Equals(id) Then r.Command.Checked = True
            Next
        End With
    End Sub

    Private Sub C1CommandBodeAmplitude_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandBodeAmplitude.Click
        ' Amplitude only; the visible tab is requeued with isRefresh True.
        _displayBodeFunction = "amp"
        updateDisplayValuesChanged(True)
    End Sub

    Private Sub C1CommandBodePhase_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandBodePhase.Click
        _displayBodeFunction = "phase"
        updateDisplayValuesChanged(True)
    End Sub

    Private Sub C1CommandBodeBoth_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandBodeBoth.Click
        _displayBodeFunction = "both"
        updateDisplayValuesChanged(True)
    End Sub

    ''' <summary>
    ''' Reuses the three designer commands, so only the check state and the grouping are rebuilt;
    ''' "both" sits in its own group after amplitude and phase.
    ''' </summary>
    Private Sub FunctionControlBode_DisplayModePopup(ByVal sender As FunctionControl, ByVal e As System.EventArgs) Handles FunctionControlBode.DisplayModePopup
        With FunctionControlBode.C1CommandDisplayMode.CommandLinks
            ' remove all previous items
            .Clear()
            ' add new items
            Dim r As New C1CommandLink(C1CommandBodeAmplitude)
            r.Command.Checked = (_displayBodeFunction.Equals("amp"))
            .Add(r)
            r = New C1CommandLink(C1CommandBodePhase)
            r.Command.Checked = (_displayBodeFunction.Equals("phase"))
            .Add(r)
            r = New C1CommandLink(C1CommandBodeBoth)
            r.Delimiter = True
            r.Command.Checked = (_displayBodeFunction.Equals("both"))
            .Add(r)
        End With
    End Sub

    Private Sub C1CommandRootLocus_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRootLocus.Click
        ' Plain root locus; every root locus command stores its mode and requeues the visible tab
        ' with isRefresh True.
        _displayRootLocusFunction = "normal"
        updateDisplayValuesChanged(True)
    End Sub

    Private Sub C1CommandRootLocus3DAmplitude_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRootLocus3DAmplitude.Click
        _displayRootLocusFunction = "amplitude3D"
        updateDisplayValuesChanged(True)
    End Sub

    Private Sub C1CommandRootLocus3DPhase_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRootLocus3DPhase.Click
        _displayRootLocusFunction = "phase3D"
        updateDisplayValuesChanged(True)
    End Sub

    Private Sub C1CommandRootLocusContourAmplitude_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRootLocusContourAmplitude.Click
        _displayRootLocusFunction = "contourAmplitude"
        updateDisplayValuesChanged(True)
    End Sub

    Private Sub C1CommandRootLocusContourPhase_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRootLocusContourPhase.Click
        _displayRootLocusFunction = "contourPhase"
        updateDisplayValuesChanged(True)
    End Sub

    ''' <summary>
    ''' Builds three groups: the plain root locus, then the two 3D views, then the two contour
    ''' views, each group opened by a delimiter on its first link.
    ''' </summary>
    Private Sub FunctionControlRootLocus_DisplayModePopup(ByVal sender As RootLocusFunctionControl, ByVal e As System.EventArgs) Handles FunctionControlRootLocus.DisplayModePopup
        With FunctionControlRootLocus.C1CommandDisplayMode.CommandLinks
            ' remove all previous items
            .Clear()
            ' add new items
            Dim r As New C1CommandLink(C1CommandRootLocus)
            r.Command.Checked = (_displayRootLocusFunction.Equals("normal"))
            .Add(r)
            r = New C1CommandLink(C1CommandRootLocus3DAmplitude)
            r.Command.Checked = (_displayRootLocusFunction.Equals("amplitude3D"))
            r.Delimiter = True
            .Add(r)
            r = New C1CommandLink(C1CommandRootLocus3DPhase)
            r.Command.Checked = (_displayRootLocusFunction.Equals("phase3D"))
            .Add(r)
            r = New C1CommandLink(C1CommandRootLocusContourAmplitude)
            r.Command.Checked = (_displayRootLocusFunction.Equals("contourAmplitude"))
            r.Delimiter = True
            .Add(r)
            r = New C1CommandLink(C1CommandRootLocusContourPhase)
            r.Command.Checked = (_displayRootLocusFunction.Equals("contourPhase"))
            .Add(r)
        End With
    End Sub

    ''' <summary>
    ''' busyControl is the control whose computation is in progress; busyTick compares it by
    ''' reference to find the tab whose icon should flash, and busyTickEnd resets it to Nothing.
    ''' busyTickValue counts the ticks since the last reset.
    ''' </summary>
    Friend busyControl As Object = Nothing
    Friend busyTickValue As Long = 0

    Public Sub busyTickStart()
        ' Nothing to do here until now
    End Sub

    ''' <summary>
    ''' Animates a spinner in the status bar and flips the busy tab's icon. idx is busyTickValue Mod
    ''' 10, so the text cycles through \, --, / and |, and the icon shows image 3 for idx 0 to 4 and
    ''' image 2 for idx 5 to 9. Example: at value 9 the text is "--", the icon is 2, and the value
    ''' is set to -1 and then incremented to 0, which restarts the cycle.
    ''' </summary>
    Public Sub busyTick()
        Dim idx As Integer = CInt(busyTickValue Mod 10)
        Dim nextFrame As Boolean = (idx < 5)
        Dim S As String = "\"
        Select Case idx
            Case 0
                S = " \"
            Case 1
                S = "--"
            Case 2
                S = " /"
            Case 3
                S = " |"
            Case 4
                S = " \"
            Case 5
                S = "--"
            Case 6
                S = " /"
            Case 7
                S = " |"
            Case 8
                S = " \"
            Case 9
                S = "--"
                busyTickValue = -1
        End Select

        Dim tab As TabPage
        If busyControl Is FunctionControlResponse Then
            tab = TabPageResponse
        ElseIf busyControl Is FunctionControlNyquist Then
            tab = TabPageNyquist
        ElseIf busyControl Is FunctionControlBode Then
            tab = TabPageBode
        ElseIf busyControl Is FunctionControlRootLocus Then
            tab = TabPageRootLocus
        ElseIf busyControl Is FormulaControl1 Then
            tab = TabPageFormula
        Else
            tab = Nothing
        End If

        ' If busyControl matches none of the five controls, including when it is Nothing, the tab
        ' icons stay as they are while the status text keeps spinning. ImageIndex is only written
        ' when it actually differs.
        If Not tab Is Nothing Then
            If nextFrame Then
                If tab.ImageIndex <> 3 Then tab.ImageIndex = 3
            Else
                If tab.ImageIndex <> 2 Then tab.ImageIndex = 2
            End If
        End If

        StatusBar1.Text = S
        busyTickValue += 1
    End Sub

    ''' <summary>
    ''' Clears the spinner text and restarts the animation at idx 0 for the next computation; the
    ''' tab icons stay as busyTick last set them.
    ''' </summary>
    Public Sub busyTickEnd()
        StatusBar1.Text = ""
        busyTickValue = 0
        busyControl = Nothing
    End Sub

    Private Sub FunctionControl_PlotRangeChanged(ByVal sender As FunctionControl, ByVal e As System.EventArgs) Handles FunctionControlResponse.PlotRangeChanged, FunctionControlBode.PlotRangeChanged
        ' A changed plot range queues the visible tab with isRefresh False and isRangeChange True,
        ' and without an immediate repaint of the form.
        updateDisplayValuesChanged(False, True)
    End Sub

    Private Sub ParametricFunctionControl_PlotRangeChanged(ByVal sender As ParametricFunctionControl, ByVal e As System.EventArgs) Handles FunctionControlNyquist.PlotRangeChanged
        updateDisplayValuesChanged(False, True)
    End Sub

    Private Sub RootLocusFunctionControl_PlotRangeChanged(ByVal sender As RootLocusFunctionControl, ByVal e As System.EventArgs) Handles FunctionControlRootLocus.PlotRangeChanged
        updateDisplayValuesChanged(False, True)
    End Sub

    ' ----------------------------------------------------------------------------
    ' Formelblätter
    ' ----------------------------------------------------------------------------

    Friend _packageName As String = "Regelungstechnik.m"
    ''' <summary>
    ''' The package file and its directory are loaded with Get before each stability and root locus
    ''' command. The path starts as the application's startup directory, and createFormulaProperties
    ''' replaces it with APP_DIRECTORY written with forward slashes.
    ''' </summary>
    Friend _packagePath As String = Application.StartupPath
    Public Property PackageName() As String
        Get
            PackageName = _packageName
        End Get
        Set(ByVal Value As String)
            _packageName = Value
        End Set
    End Property

    Public Property PackagePath() As String
        Get
            PackagePath = _packagePath
        End Get
        Set(ByVal Value As String)
            _packagePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the formula sheet entries. addFormulaProperty inserts at the front, so the category
    ''' added last ends up at index 0.
    ''' </summary>
    Protected _formulaPropertyList As New ArrayList

    Public ReadOnly Property FormulaPropertyList() As ArrayList
        Get
            FormulaPropertyList = _formulaPropertyList
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the formula sheet. It clears the list and creates seven categories, and then, if an
    ''' editor is present, fills them with FormulaPropertyEntry objects whose display commands are
    ''' computed now through synchronous MathKernel.Compute calls. Everything runs inside one Try:
    ''' the first failure, including a missing props, ends the method silently and keeps the
    ''' categories and whatever entries were already added.
    ''' </summary>
    Public Sub createFormulaProperties()

        ' The getter returns the field, so the list is only recreated when the field has been set
        ' to Nothing.
        If FormulaPropertyList Is Nothing Then _formulaPropertyList = New System.Collections.ArrayList

        Try

            ' remove all formula
            FormulaPropertyList.Clear()

            ' Categories
            FormulaPropertyCategoryÜFktElemente = New PropertyCategoryControl(Nothing, "Übertragungsfunktionen der Blöcke")
            FormulaPropertyCategoryÜFktInput = New PropertyCategoryControl(Nothing, "Übertragungsfunktionen der Führungs- und Störgrößen")
            FormulaPropertyCategoryÜFktRegelkreis = New PropertyCategoryControl(Nothing, "Übertragungsfunktionen des Regelkreises")
            FormulaPropertyCategoryAntwort = New PropertyCategoryControl(Nothing, "Antwortfunktion")
            FormulaPropertyCategoryOrtskurve = New PropertyCategoryControl(Nothing, "Ortskurve")
            FormulaPropertyCategoryBode = New PropertyCategoryControl(Nothing, "Bode-Diagramm")
            FormulaPropertyCategoryWurzelortskurve = New PropertyCategoryControl(Nothing, "Wurzelortskurve")

            ' Each call inserts at index 0, so after these seven calls the list reads
            ' Wurzelortskurve, Bode, Ortskurve, Antwort, Regelkreis, Führungs- und Störgrößen,
            ' Blöcke.
            addFormulaProperty(FormulaPropertyCategoryÜFktElemente)
            addFormulaProperty(FormulaPropertyCategoryÜFktInput)
            addFormulaProperty(FormulaPropertyCategoryÜFktRegelkreis)
            addFormulaProperty(FormulaPropertyCategoryAntwort)
            addFormulaProperty(FormulaPropertyCategoryOrtskurve)
            addFormulaProperty(FormulaPropertyCategoryBode)
            addFormulaProperty(FormulaPropertyCategoryWurzelortskurve)

            ' add formula for linear systems only
            If RTEditor Is Nothing Then Exit Sub

            ' ------
            PackagePath = props.getPropertyString("APP_DIRECTORY").Replace("\", "/")
            If _debug Then
                System.Console.Out.WriteLine(PackagePath)
            End If

            ' Separieren
            Dim lst As ArrayList = RTEditor.doc.PaintJobs.getNonPathElements
            Dim elements As New ArrayList
            Dim inputs As New ArrayList
            Dim i As Integer
            For i = 0 To lst.Count - 1

                If TypeOf lst(i) Is RTElement Then
                    elements.Add(lst(i))
                ElseIf TypeOf lst(i) Is RTInput Then
                    inputs.Add(lst(i))
                End If

            Next

            ' ----------------------------------------------------------------------------
            ' Blockeigenschaften
            ' ----------------------------------------------------------------------------
            Dim formulaProperty As FormulaPropertyEntry
            Dim substr As String = ""
            Dim valueSubstr As String = ""
            Dim entireMathCmd As String = ""
            Dim value1str As String = ""
            Dim value2str As String = ""
            Dim outputstr As String = ""
            ' One entry per block. The description depends on ElementPart (controller, controlled
            ' part or generic). Then two kernel evaluations follow: value1str is the block formula
            ' with inner variable IDs replaced by variable names, and value2str is the formula
            ' with values substituted. The command shows the chain F_ID = value1str = value2str.
            For i = 0 To elements.Count - 1

                formulaProperty = New FormulaPropertyEntry
                With formulaProperty
                    ' description
                    If CType(elements(i), RTElement).ElementPart = RTElementPartType.CONTROLLER Then
                        .Description = "Für das Regelglied " + CType(elements(i), RTElement).ID + " gilt:"
                    ElseIf CType(elements(i), RTElement).ElementPart = RTElementPartType.CONTROLLED Then
                        .Description = "Für das Steckenglied " + CType(elements(i), RTElement).ID + " gilt:"
                    Else
                        .Description = "Für das Glied " + CType(elements(i), RTElement).ID + " gilt:"
                    End If
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = CType(elements(i), RTElement).createSubstitutionFromInnerVariableIDsToVariables
                    entireMathCmd = CType(elements(i), RTElement).Formula.Expression + " /. {" + substr + "}"
                    ' ResultFormat is set to InputForm before every Compute, so Result comes back
                    ' as linear input text that can be spliced directly into the next command
                    ' string.
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    value1str = CType(MathKernel.Result, String)
                    ' substitute inner formula variables by values
                    substr = CType(elements(i), RTElement).getSubstitutionFromVariableToInnerVariable()
                    ' Blocks with KeepVariable take the substitutions for the whole equation set
                    ' instead of their own inner values.
                    If CType(elements(i), RTElement).KeepVariable Then
                        valueSubstr = Equations.createSubstitutionsToFormulaValuesInT()
                    Else
                        valueSubstr = CType(elements(i), RTElement).getSubstitutionFromInnerVariablesToValues()
                    End If
                    ' Replacement lists apply from left to right: the rules from variables to
                    ' inner variables run first, then the value rules are applied to that result.
                    entireMathCmd = CType(elements(i), RTElement).Formula.Expression + " /. {" + substr + "} /. {" + valueSubstr + "}"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    value2str = CType(MathKernel.Result, String)
                    ' HoldForm stops the kernel from evaluating the equalities, so the chain is
                    ' displayed as written; the \! \( \) part is Mathematica's linear box syntax,
                    ' giving F with an underbar and the block ID as a subscript.
                    entireMathCmd = "HoldForm[ \!" + "\(F\+_\_" + CType(elements(i), RTElement).ID + "\) = " + value1str + " = " + value2str + "]"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With

                FormulaPropertyCategoryÜFktElemente.addElement(formulaProperty)
            Next

            ' ----------------------------------------------------------------------------
            ' Übertragungsfunktionen der Führungs- und Störgrößen
            ' ----------------------------------------------------------------------------
            For i = 0 To inputs.Count - 1

                formulaProperty = New FormulaPropertyEntry
                With formulaProperty
                    ' description
                    If CType(inputs(i), RTInput).InputType = RTInputType.REFERENCE Then
                        .Description = "Für die Führungsgröße " + CType(inputs(i), RTInput).ID + " gilt:"
                    Else
                        .Description = "Für die Störgröße " + CType(inputs(i), RTInput).ID + " gilt:"
                    End If
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = CType(inputs(i), RTInput).createSubstitutionFromInnerVariableIDsToVariables
                    entireMathCmd = CType(inputs(i), RTInput).Formula.Expression + " /. {" + substr + "}"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    value1str = CType(MathKernel.Result, String)
                    ' substitute inner formula variables by values
                    substr = CType(inputs(i), RTInput).getSubstitutionFromVariableToInnerVariable()
                    If CType(inputs(i), RTInput).KeepVariable Then
                        valueSubstr = Equations.createSubstitutionsToFormulaValuesInT()
                    Else
                        valueSubstr = CType(inputs(i), RTInput).getSubstitutionFromInnerVariablesToValues()
                    End If
                    entireMathCmd = CType(inputs(i), RTInput).Formula.Expression + " /. {" + substr + "} /. {" + valueSubstr + "}"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    value2str = CType(MathKernel.Result, String)
                    ' A reference input is labelled W with an underbar and no ID, while a
                    ' disturbance is labelled Z with an underbar and its ID as a subscript.
                    If CType(inputs(i), RTInput).InputType = RTInputType.REFERENCE Then
                        entireMathCmd = "HoldForm[ \!" + "\(W\+_\) = " + value1str + " = " + value2str + "]"
                    Else
                        entireMathCmd = "HoldForm[ \!" + "\(Z\+_\_" + CType(inputs(i), RTInput).ID + "\) = " + value1str + " = " + value2str + "]"
                    End If
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With

                FormulaPropertyCategoryÜFktInput.addElement(formulaProperty)
            Next

            ' ----------------------------------------------------------------------------
            ' Übertragungsfunktionen des offenen Regelkreises
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' createSubstitutionsToTransferFunctionID rewrites the open-loop expression in terms
            ' of the blocks' transfer function symbols, giving the structural form F_0 = …; the
            ' numeric form follows as a separate entry.
            With formulaProperty
                ' description
                .Description = "Für den offenen Regelkreis gilt:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToTransferFunctionID()
                entireMathCmd = Equations.openLoopTransferFunction + " /. {" + substr + "}"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "HoldForm[ \!" + "\(F\+_\_0" + "\) = " + outputstr + "]"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryÜFktRegelkreis.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' simplified open loop transfer functions
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' This entry has no description of its own and follows the structural one in the same
            ' category: the open-loop function in s with all values substituted, simplified, and
            ' shown in TraditionalForm.
            With formulaProperty
                ' description
                .Description = ""
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                entireMathCmd = "Simplify[" + Equations.openLoopTransferFunctionInS + " /. {" + Equations.createSubstitutionsToFormulaValuesInT + "}]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ F\+_\_0[s] = " + outputstr + "]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryÜFktRegelkreis.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Übertragungsfunktion des geschlossenen Regelkreises
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' Built the same way as the open-loop entry, but from closedLoopTransferFunction; the
            ' result is labelled F_ges.
            With formulaProperty
                ' description
                .Description = "Für den geschlossenen Regelkreis gilt:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToTransferFunctionID()
                entireMathCmd = Equations.closedLoopTransferFunction + " /. {" + substr + "}"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "HoldForm[ \!" + "\(F\+_\_ges" + "\) = " + outputstr + "]"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryÜFktRegelkreis.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' simplified closed loop transfer functions
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' The simplified closed loop in s with values substituted; like the open-loop pair, it
            ' is added right after its structural entry.
            With formulaProperty
                ' description
                .Description = ""
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                entireMathCmd = "Simplify[" + Equations.closedLoopTransferFunctionInS + " /. {" + Equations.createSubstitutionsToFormulaValuesInT + "}]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ F\+_\_ges[s] = " + outputstr + "]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryÜFktRegelkreis.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Antwortfunktion im Bildbereich
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' Collect groups the output function by the input symbols listed in inputCollection
            ' before Simplify, and then the transfer function IDs are substituted, so Y is shown
            ' as a sum over the inputs.
            With formulaProperty
                ' description
                .Description = "Antwortfunktion im Bildbereich:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToTransferFunctionID()
                entireMathCmd = "Simplify[Collect[" + Equations.outputFunction + ", {" + Equations.inputCollection + "}]] /. {" + substr + "}"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "HoldForm[ \!" + "\(Y\+_\) = " + outputstr + "]"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryAntwort.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' simplified output function transfer function
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' Output function in s with all values substituted, simplified and shown in
            ' TraditionalForm as Y(s).
            With formulaProperty
                ' description
                .Description = ""
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToFormulaValuesInT
                entireMathCmd = "Simplify[" + Equations.outputFunctionInS + " /. {" + substr + "}]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ Y\+_[s] = " + outputstr + "]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryAntwort.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Antwortfunktion im Zeitbereich
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' This entry is purely symbolic: y(t) shown as the inverse Laplace transform of Y(s).
            ' The command is a fixed string and nothing is computed by the kernel here.
            With formulaProperty
                ' description
                .Description = "Antwortfunktion im Zeitbereich:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToFormulaValuesInT()
                entireMathCmd = "\!" + "\(HoldForm[\ y[t]\  = \ \(\[GothicCapitalL]\^HoldForm[\(-1\)]\) {\ Y\+_[s]\ }\ ]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryAntwort.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Antwortfunktion: simplified response function in t
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' The assumptions t >= 0 and t real let ComplexExpand and Re resolve the complex terms
            ' of the output function in t. N makes the result numeric before Simplify, and the
            ' outer Re and ComplexExpand pass keeps only the real part again.
            With formulaProperty
                ' description
                .Description = ""
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                entireMathCmd = "Assuming[ t>=0 && Element[t, Reals], " + _
                                "ComplexExpand[" + _
                                "Re[" + _
                                    "Simplify[ " + _
                                        "N[" + _
                                            "ComplexExpand[" + _
                                                "Re[" + _
                                                    Equations.outputFunctionInT + " /. {" + _
                                                    Equations.createSubstitutionsToFormulaValuesInT + _
                                                "}], " + _
                                            "TargetFunctions -> {Re,Im,Abs,Arg}]" + _
                                        "]" + _
                                    "]" + _
                                "]" + _
                                "]" + _
                                "]"
                If _debug Then
                    System.Console.Out.WriteLine(entireMathCmd)
                End If
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ y[t] = " + outputstr + "]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryAntwort.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Ortskurve: Übertragungsfunktion des offenen Regelkreises
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' s is replaced by iω before the values are substituted, giving the frequency response
            ' F_0(iω) whose curve the Nyquist tab draws.
            With formulaProperty
                ' description
                .Description = "Übertragungsfunktion des offenen Regelkreises:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                entireMathCmd = "Simplify[" + Equations.openLoopTransferFunctionInS + " /. {s->\[ImaginaryI] \[Omega]} /. {" + Equations.createSubstitutionsToFormulaValuesInT + "}]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ F\+_\_0[\[ImaginaryI] \[Omega]] = " + outputstr + "]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryOrtskurve.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Amplituden-Durchtrittskreisfrequenz
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' The package is loaded again with Get for each entry that uses it, and its function
            ' receives the open-loop expression together with the names s and omega as the
            ' variables to work in.
            With formulaProperty
                ' description
                .Description = "Amplituden-Durchtrittskreisfrequenz:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToFormulaValuesInT
                ' PackagePath was converted to forward slashes because it is placed inside a
                ' Mathematica string literal, where a backslash would start an escape sequence;
                ' Chr(34) supplies the surrounding quotes.
                entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "AmplitudenDurchtrittsKreisFrequenz[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s, omega]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ \[Omega]\_D1 = " + outputstr + "]\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryOrtskurve.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Phasen-Durchtrittskreisfrequenz
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            With formulaProperty
                ' description
                .Description = "Phasen-Durchtrittskreisfrequenz:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToFormulaValuesInT
                ' Same pattern as the amplitude crossover frequency, calling the package's phase
                ' crossover function; the result is shown as ω_D2.
                entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "PhasenDurchtrittsKreisFrequenz[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s, omega]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ \[Omega]\_D2 = " + outputstr + "]\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryOrtskurve.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Phasenrand
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            With formulaProperty
                ' description
                .Description = "Phasenrand:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToFormulaValuesInT
                ' Flatten[Append[{}, …]] turns a single value or a nested list into one flat list,
                ' so the Map in the next command always receives a list.
                entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "Flatten[Append[{},PhasenRand[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s, omega]]]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                value1str = CType(MathKernel.Result, String)
                ' Maps every margin value through N[# 180/Pi] with a degree mark, turning radians
                ' into degrees; for example 0.785398 becomes 45.°. The display then shows both
                ' forms, radians first.
                entireMathCmd = "Map[" + "\!" + "\(" + " N[#1\ 180/Pi] \^\[EmptySmallCircle]" + "\)" + " &," + value1str + "]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                value2str = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ \[Psi]\_R = " + value1str + " = " + value2str + "]\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryOrtskurve.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Amplitudenrand
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            With formulaProperty
                ' description
                .Description = "Amplitudenrand:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                substr = Equations.createSubstitutionsToFormulaValuesInT
                ' Calls the package's amplitude margin function on the open-loop function, with
                ' the same Get prefix, and shows the result as A_R.
                entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "AmplitudenRand[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s, omega]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ A\_R = " + outputstr + "]\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryOrtskurve.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Bode: Amplitudengang
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' The modulus of F_0(iω) under the assumptions ω > 0 and ω real. ComplexExpand with
            ' TargetFunctions {Re, Im, Abs, Arg} is applied both inside and outside Simplify to
            ' turn the modulus into an explicit real expression in ω.
            With formulaProperty
                ' description
                .Description = "Amplitudengang:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                entireMathCmd = "Assuming[ \[Omega]>0 && Element[\[Omega],Reals], " + _
                    "ComplexExpand[" + _
                    "Re[" + _
                    " Simplify[ ComplexExpand[" + _
                    "Abs[" + Equations.openLoopTransferFunctionInS + " /. {s->\[ImaginaryI] \[Omega]} /. {" + Equations.createSubstitutionsToFormulaValuesInT + "}], " + _
                    "TargetFunctions->{Re,Im,Abs,Arg}" + _
                    "] ] ], " + _
                    "TargetFunctions->{Re,Im,Abs,Arg}" + _
                    "]]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ A[\[Omega]] = " + outputstr + "]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryBode.addElement(formulaProperty)

            ' ----------------------------------------------------------------------------
            ' Phasengang
            ' ----------------------------------------------------------------------------
            formulaProperty = New FormulaPropertyEntry
            ' Two steps: first F_0(iω) is computed with values substituted, then the phase is
            ' formed as ArcTan of the imaginary part over the real part of that result, under the
            ' same assumptions on ω as the amplitude.
            With formulaProperty
                ' description
                .Description = "Phasengang:"
                ' kernel link
                .KernelLink = MathKernel.Link
                ' inner formula
                entireMathCmd = Equations.openLoopTransferFunctionInS + " /. {s->(\[ImaginaryI] \[Omega])} /. {" + Equations.createSubstitutionsToFormulaValuesInT + "}"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                value1str = CType(MathKernel.Result, String)
                entireMathCmd = "Assuming[ \[Omega]>0 && Element[\[Omega],Reals], " + _
                    "ComplexExpand[" + _
                    "Re[" + _
                        " Simplify[ ArcTan[ComplexExpand[ " + _
                        "Im[" + value1str + "]/Re[" + value1str + _
                        "], TargetFunctions->{Re,Im,Abs,Arg}]] ]" + _
                    "], TargetFunctions->{Re,Im,Abs,Arg}]]"
                MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                MathKernel.Compute(entireMathCmd)
                outputstr = CType(MathKernel.Result, String)
                entireMathCmd = "\!" + "\(HoldForm[ \[CurlyPhi][\[Omega]] = " + outputstr + "]\  // \ TraditionalForm\)"
                ' math command
                .setMathCommand(entireMathCmd)
            End With
            FormulaPropertyCategoryBode.addElement(formulaProperty)

            ' Root locus entries are built only when the equations report a valid root locus;
            ' setTabPageTitel and documentRenderer check the same flag for the root locus tab and
            ' report page.
            If Equations.isValidRootLocus Then

                ' ----------------------------------------------------------------------------
                ' Polstellen 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Each root locus entry loads the package, applies one of its functions to the
                ' open-loop function in s with values substituted, and shows the result
                ' unevaluated under its symbol, here s_pi.
                With formulaProperty
                    ' description
                    .Description = "Polstellen:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "PolstellenErmittlung[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ s\_pi = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

                ' ----------------------------------------------------------------------------
                ' Nullstellen 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Same pattern for the zeros; the result is shown as s_nk.
                With formulaProperty
                    ' description
                    .Description = "Nullstellen:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "NullstellenErmittlung[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ s\_nk = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

                ' ----------------------------------------------------------------------------
                ' Verzweigungsstellen 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Same pattern for the branch points; the result is shown as σ_v.
                With formulaProperty
                    ' description
                    .Description = "Verzweigungsstellen:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "VerzweigungsstellenErmittlung[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ \[Sigma]\_v = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

                ' ----------------------------------------------------------------------------
                ' Austrittswinkel aus den Verzweigungsstellen 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Same pattern for the exit angles at the branch points.
                With formulaProperty
                    ' description
                    .Description = "Austrittswinkel aus den Verzweigungsstellen:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "VerzweigungsstellenAustrittswinkelErmittlung[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ \[CurlyPhi]\_\(va, aus\) = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

                ' ----------------------------------------------------------------------------
                ' Wurzelschwerpunkt 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Same pattern, calling WurzelschwerpunktErmittlung2; the result is shown as σ_w.
                With formulaProperty
                    ' description
                    .Description = "Wurzelschwerpunkt:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "WurzelschwerpunktErmittlung2[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ \[Sigma]\_w = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

                ' ----------------------------------------------------------------------------
                ' Anstiegswinkel der Asymptoten 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Same pattern for the asymptote angles, shown as φ_Ai.
                With formulaProperty
                    ' description
                    .Description = "Anstiegswinkel der Asymptoten:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "AsymptotenAnstiegswinkelErmittlung[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ \[CurlyPhi]\_Ai = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

                ' ----------------------------------------------------------------------------
                ' Austrittswinkel aus den Polstellen 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Same pattern for the exit angles at the poles.
                With formulaProperty
                    ' description
                    .Description = "Austrittswinkel aus den Polstellen:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "PolstellenAustrittswinkelErmittlung[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ \[CurlyPhi]\_\(pa, aus\) = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

                ' ----------------------------------------------------------------------------
                ' Eintrittswinkel in die Nullstellen 
                ' ----------------------------------------------------------------------------
                formulaProperty = New FormulaPropertyEntry
                ' Same pattern for the entry angles into the zeros; this is the last entry of the
                ' root locus category.
                With formulaProperty
                    ' description
                    .Description = "Eintrittswinkel in die Nullstellen:"
                    ' kernel link
                    .KernelLink = MathKernel.Link
                    ' inner formula
                    substr = Equations.createSubstitutionsToFormulaValuesInT
                    entireMathCmd = "Get[" + Chr(34) + PackageName + Chr(34) + ",Path->{" + Chr(34) + PackagePath + Chr(34) + "}]" + vbCrLf + "NullstellenEintrittswinkelErmittlung[" + Equations.openLoopTransferFunctionInS + " /. {" + substr + "}, s]"
                    MathKernel.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.InputForm
                    MathKernel.Compute(entireMathCmd)
                    outputstr = CType(MathKernel.Result, String)
                    entireMathCmd = "\!" + "\(HoldForm[ \[CurlyPhi]\_\(na, ein\) = " + outputstr + "]\)"
                    ' math command
                    .setMathCommand(entireMathCmd)
                End With
                FormulaPropertyCategoryWurzelortskurve.addElement(formulaProperty)

            End If

        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Inserts at the front, so entries added later are listed earlier.
    ''' </summary>
    Public Overridable Sub addFormulaProperty(ByVal elem As IPropertyElement)
        FormulaPropertyList.Insert(0, elem)
    End Sub

    ''' <summary>
    ''' idx counts from the end of the list. With seven entries, idx 0 appends at the end, and idx 2
    ''' inserts at position 5, in front of the entry that addFormulaProperty added second.
    ''' </summary>
    Public Overridable Sub insertFormulaProperty(ByVal idx As Integer, ByVal elem As IPropertyElement)
        FormulaPropertyList.Insert(FormulaPropertyList.Count - idx, elem)
    End Sub

    Public Overridable Sub removeFormulaProperty(ByVal elem As IPropertyElement)
        ' ArrayList.Remove deletes only the first occurrence and does nothing if elem is not in
        ' the list.
        FormulaPropertyList.Remove(elem)
    End Sub

    ''' <summary>
    ''' All seven category containers are created again on every createFormulaProperties run, so a
    ''' reference taken before a rebuild keeps pointing at the old, discarded category.
    ''' </summary>
    Friend _fpCatÜFktElemente As PropertyCategoryControl
    Public Property FormulaPropertyCategoryÜFktElemente() As PropertyCategoryControl
        Get
            Return _fpCatÜFktElemente
        End Get
        Set(ByVal Value As PropertyCategoryControl)
            _fpCatÜFktElemente = Value
        End Set
    End Property

    Friend _fpCatÜFktInput As PropertyCategoryControl
    Public Property FormulaPropertyCategoryÜFktInput() As PropertyCategoryControl
        Get
            Return _fpCatÜFktInput
        End Get
        Set(ByVal Value As PropertyCategoryControl)
            _fpCatÜFktInput = Value
        End Set
    End Property

    Friend _fpCatÜFktRegelkreis As PropertyCategoryControl
    Public Property FormulaPropertyCategoryÜFktRegelkreis() As PropertyCategoryControl
        Get
            Return _fpCatÜFktRegelkreis
        End Get
        Set(ByVal Value As PropertyCategoryControl)
            _fpCatÜFktRegelkreis = Value
        End Set
    End Property

    Friend _fpCatAntwort As PropertyCategoryControl
    Public Property FormulaPropertyCategoryAntwort() As PropertyCategoryControl
        Get
            Return _fpCatAntwort
        End Get
        Set(ByVal Value As PropertyCategoryControl)
            _fpCatAntwort = Value
        End Set
    End Property

    Friend _fpCatOrtskurve As PropertyCategoryControl
    Public Property FormulaPropertyCategoryOrtskurve() As PropertyCategoryControl
        Get
            Return _fpCatOrtskurve
        End Get
        Set(ByVal Value As PropertyCategoryControl)
            _fpCatOrtskurve = Value
        End Set
    End Property

    Friend _fpCatBode As PropertyCategoryControl
    Public Property FormulaPropertyCategoryBode() As PropertyCategoryControl
        Get
            Return _fpCatBode
        End Get
        Set(ByVal Value As PropertyCategoryControl)
            _fpCatBode = Value
        End Set
    End Property

    Friend _fpCatWurzelortskurve As PropertyCategoryControl
    Public Property FormulaPropertyCategoryWurzelortskurve() As PropertyCategoryControl
        Get
            Return _fpCatWurzelortskurve
        End Get
        Set(ByVal Value As PropertyCategoryControl)
            _fpCatWurzelortskurve = Value
        End Set
    End Property

    ''' <summary>
    ''' Marks only the root locus view invalid, and only when the equations have no valid root
    ''' locus; the other four views are always marked valid. Each tab icon starts at 5, drops to 1
    ''' if the view is invalid, and drops one more if its control is not up to date: valid and
    ''' current gives 5, valid and stale 4, invalid and current 1, invalid and stale 0.
    ''' </summary>
    Sub setTabPageTitel()
        If Not Equations.isValidRootLocus Then
            FunctionControlResponse.IsValid = True
            FunctionControlNyquist.IsValid = True
            FunctionControlBode.IsValid = True
            FunctionControlRootLocus.IsValid = False
            FormulaControl1.IsValid = True
        Else
            FunctionControlResponse.IsValid = True
            FunctionControlNyquist.IsValid = True
            FunctionControlBode.IsValid = True
            FunctionControlRootLocus.IsValid = True
            FormulaControl1.IsValid = True
        End If
        Dim imageNumber As Integer
        Dim strToBeDisplayed As String = ""
        ' Response control
        imageNumber = 5
        With FunctionControlResponse
            If Not .IsValid Then imageNumber = 1
            ' if not up to date, use the previous image
            If Not .IsUpToDate Then
                imageNumber -= 1
            End If
            TabPageResponse.ImageIndex = imageNumber
        End With
        ' Nyquist control
        imageNumber = 5
        Dim fctrlNyquist As ParametricFunctionControl = FunctionControlNyquist
        With fctrlNyquist
            If Not .IsValid Then imageNumber = 1
            ' if not up to date, use the previous image
            If Not .IsUpToDate Then
                imageNumber -= 1
            End If
            TabPageNyquist.ImageIndex = imageNumber
        End With
        ' Bode control
        imageNumber = 5
        Dim fctrlBode As BodeFunctionControl = FunctionControlBode
        With fctrlBode
            If Not .IsValid Then imageNumber = 1
            ' if not up to date, use the previous image
            If Not .IsUpToDate Then
                imageNumber -= 1
            End If
            TabPageBode.ImageIndex = imageNumber
        End With
        ' Root locus control
        imageNumber = 5
        Dim fctrlRootLocus As RootLocusFunctionControl = FunctionControlRootLocus
        With fctrlRootLocus
            If Not .IsValid Then imageNumber = 1
            ' if not up to date, use the previous image
            If Not .IsUpToDate Then
                imageNumber -= 1
            End If
            TabPageRootLocus.ImageIndex = imageNumber
        End With
        ' Formula control
        imageNumber = 5
        Dim fctrlFormel As FormulaControl = FormulaControl1
        With fctrlFormel
            If Not .IsValid Then imageNumber = 1
            ' if not up to date, use the previous image
            If Not .IsUpToDate Then
                imageNumber -= 1
            End If
            TabPageFormula.ImageIndex = imageNumber
        End With
    End Sub

    ''' <summary>
    ''' Builds the window title as description, then the file name in brackets, then an asterisk
    ''' when the editor has unsaved changes. Example: with a description "Loop", a file "loop.rte"
    ''' directly under the working directory and a dirty editor, the title is "Loop - [loop.rte]*".
    ''' </summary>
    Public Sub setTitle()
        If props Is Nothing Then Exit Sub
        If RTEditor Is Nothing Then Exit Sub

        ' file name
        Dim fname As String = RTEditor.RTEditor.Document.FileName
        Dim apath As String = props.getPropertyString("APP_WORKING_DIRECTORY")
        ' apath.Length + 1 also removes the path separator after the working directory; the
        ' StartsWith test is case-sensitive.
        If fname.StartsWith(apath) Then fname = fname.Substring(apath.Length + 1)

        ' Document description
        Dim title As String = RTEditor.RTEditor.Document.Description

        ' Build titel string
        If title.Length > 0 AndAlso fname.Length > 0 Then title += " - "

        ' The separator " - " is added only when both parts are present, so a missing description
        ' gives just "[file]".
        If fname.Length > 0 Then title += "[" + fname + "]"

        ' Document state
        If RTEditor.editor.Dirty Then title += "*"

        ' Set form title
        Me.Text = title
    End Sub

    ''' <summary>
    ''' DoEvents lets pending messages, such as repaints, run before documentRenderer reads the plot
    ''' images. The dialog is modal and its result changes nothing; the form is closed and released
    ''' either way.
    ''' </summary>
    Public Sub startReport()
        System.Windows.Forms.Application.DoEvents()
        Dim rfrm As New ReportForm
        With rfrm
            .Client = Me
            .Document = documentRenderer()
        End With
        Dim dlr As DialogResult = rfrm.ShowDialog(Me)
        If dlr = DialogResult.OK Then
            ' do nothing intentionally
        End If
        rfrm.Close()
        rfrm = Nothing
    End Sub

    ''' <summary>
    ''' The form's single page settings object. The PrinterSettings property reads and writes its
    ''' PrinterSettings, and documentRenderer clones it for every report.
    ''' </summary>
    Protected _pageSettings As New Printing.PageSettings

    Property PrinterSettings() As Printing.PrinterSettings Implements PrintPreviewFormInterface.PrinterSettings
        Get
            PrinterSettings = _pageSettings.PrinterSettings
        End Get
        Set(ByVal Value As Printing.PrinterSettings)
            ' prev is read from the same object that is about to be changed; the hook and the
            ' event run only when the old and new settings objects are not Equal.
            Dim prev As Printing.PrinterSettings = PageSettings.PrinterSettings
            _pageSettings.PrinterSettings = Value
            If prev.Equals(Value) Then Exit Property
            OnPrinterSettingsChanged(Me, Value)
            RaiseEvent PrinterSettingsChanged(Me, Value)
        End Set
    End Property

    Public Overridable Sub OnPrinterSettingsChanged(ByVal sender As SimulatorForm, ByVal ps As System.Drawing.Printing.PrinterSettings)
    End Sub

    ''' <summary>
    ''' The getter hands out the live object, so edits made through it raise no event and do not
    ''' rerun applyPageSetup.
    ''' </summary>
    Property PageSettings() As Printing.PageSettings Implements PrintPreviewFormInterface.PageSettings
        Get
            PageSettings = _pageSettings
        End Get
        Set(ByVal Value As Printing.PageSettings)
            ' Replaces the object as a whole; when it is not Equal to the old one,
            ' OnPageSettingsChanged recalculates the printable area before subscribers are
            ' notified.
            Dim prev As Printing.PageSettings = _pageSettings
            _pageSettings = Value
            If prev.Equals(Value) Then Exit Property
            OnPageSettingsChanged(Me, Value)
            RaiseEvent PageSettingsChanged(Me, Value)
        End Set
    End Property

    Public Overridable Sub OnPageSettingsChanged(ByVal sender As SimulatorForm, ByVal ps As System.Drawing.Printing.PageSettings)
        applyPageSetup()
    End Sub

    ''' <summary>
    ''' The printable area per page, in the units of PaperSize and Margins (hundredths of an inch).
    ''' The defaults of 670 by 1000 apply until applyPageSetup runs; field initializers run in
    ''' order, so _maxWidth starts at 670 and _maxHeight at 1000.
    ''' </summary>
    Public _horizontalPageCount As Integer = 1
    Public _verticalPageCount As Integer = 1
    Public _pixelProPageX As Integer = 670
    Public _pixelProPageY As Integer = 1000
    Public _maxWidth As Integer = _pixelProPageX * _horizontalPageCount
    Public _maxHeight As Integer = _pixelProPageY * _verticalPageCount

    ''' <summary>
    ''' Computes the printable area from the paper size minus the margins, swapping the axes in
    ''' landscape. Example: paper 827 by 1169 with margins of 100 gives X = 627 and Y = 969 in
    ''' portrait, and X = 969, Y = 627 in landscape. The max sizes are then page counts times those
    ''' values.
    ''' </summary>
    Public Sub applyPageSetup() Implements PrintPreviewFormInterface.applyPageSetup
        If PageSettings Is Nothing Then Exit Sub

        With PageSettings
            If .Landscape Then
                _pixelProPageY = .PaperSize.Width - .Margins.Left - .Margins.Right
                _pixelProPageX = .PaperSize.Height - .Margins.Top - .Margins.Bottom
            Else
                _pixelProPageX = .PaperSize.Width - .Margins.Left - .Margins.Right
                _pixelProPageY = .PaperSize.Height - .Margins.Top - .Margins.Bottom
            End If

            _maxWidth = _pixelProPageX * _horizontalPageCount
            _maxHeight = _pixelProPageY * _verticalPageCount

            Me.Refresh()
        End With
    End Sub

    Friend _dirty As Boolean = False
    ''' <summary>
    ''' A plain flag required by the preview interface; the optional event-args parameter is
    ''' accepted but not read.
    ''' </summary>
    Public Property Dirty(Optional ByVal e As DirtyChangeEventArgs = Nothing) As Boolean Implements PrintPreviewFormInterface.Dirty
        Get
            Return _dirty
        End Get
        Set(ByVal Value As Boolean)
            _dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' Lays out the formula images from SimulatorGeomerty.formulaImages top to bottom on the given
    ''' document. A heading is drawn whenever the category changes, each formula's text is centred
    ''' vertically against its image, and a new page starts when the next item would pass the
    ''' bottom.
    ''' </summary>
    Public Sub renderFormulas(ByVal doc As C1PrintDocument)

        Dim headFont As New System.Drawing.Font("Arial", 12, FontStyle.Bold)
        Dim run1Font As New System.Drawing.Font("Arial", 10, FontStyle.Regular)
        Dim img As Image
        Dim w As Integer = PageSettings.PaperSize.Width - PageSettings.Margins.Left - PageSettings.Margins.Right
        Dim h As Integer = PageSettings.PaperSize.Height - PageSettings.Margins.Top - PageSettings.Margins.Bottom

        ' The orientation is taken from the target document, while the sizes come from this form's
        ' PageSettings; documentRenderer clones those settings into the document, so the two agree
        ' there.
        If doc.PageSettings.Landscape Then
            w = PageSettings.PaperSize.Height - PageSettings.Margins.Top - PageSettings.Margins.Bottom
            h = PageSettings.PaperSize.Width - PageSettings.Margins.Left - PageSettings.Margins.Right
        Else
            w = PageSettings.PaperSize.Width - PageSettings.Margins.Left - PageSettings.Margins.Right
            h = PageSettings.PaperSize.Height - PageSettings.Margins.Top - PageSettings.Margins.Bottom
        End If

        Dim dim1Int As Integer
        Dim lst As ArrayList = SimulatorGeomerty.formulaImages
        Dim frmTextCat As SimulatorGeomFormulaEntryCategory = SimulatorGeomFormulaEntryCategory.NONE
        Dim str As String = ""
        ' Starts 50 units down to leave room for the "Formeln" heading that documentRenderer draws
        ' on the same page.
        Dim y As Integer = 50

        Dim dimension As Integer = 0
        Dim pagebr As Boolean

        For Each formulaImg As SimulatorGeomFormulaEntry In lst
            ' initialize total height
            dim1Int = 0
            ' On a category change, one heading line's height, measured with a sample text, is
            ' reserved, so the page-break test below covers the heading and the image together.
            If frmTextCat <> formulaImg.category Then
                str = "WWW"
                dim1Int = CInt(doc.MeasureDirectText(str, w, headFont).Height)
            End If
            ' initialize total height of string
            dimension = dim1Int + formulaImg.image.Height
            pagebr = False
            ' Breaks the page if the heading and image, plus 20 units of slack, would pass the
            ' printable height h; after a break the new page starts at y = 0 and the extra gap
            ' before the heading is skipped.
            If y + dimension + 20 > h Then
                doc.NewPage()
                y = 0
                pagebr = True
            End If
            If frmTextCat <> formulaImg.category Then
                If Not pagebr Then y = y + 10
                ' Selects the heading text for the category of the first image in a new group.
                Select Case formulaImg.category
                    Case SimulatorGeomFormulaEntryCategory.BLOCK
                        str = "Wurzelortskurve:"
                    Case SimulatorGeomFormulaEntryCategory.INPUT
                        str = "Bode-Diagramm:"
                    Case SimulatorGeomFormulaEntryCategory.TRANSFERFUNC_CTRLLOOP
                        str = "Ortskurve:"
                    Case SimulatorGeomFormulaEntryCategory.RESPONSE
                        str = "Anregungs-/Antwortfunktion:"
                    Case SimulatorGeomFormulaEntryCategory.NYQUIST
                        str = "Übertragungsfunktionen des Regelkreises:"
                    Case SimulatorGeomFormulaEntryCategory.BODE
                        str = "Übertragungsfunktionen der Führungs- und Störgrößen:"
                    Case SimulatorGeomFormulaEntryCategory.ROOTLOCUS
                        str = "Übertragungsfunktionen der Blöcke:"
                End Select
                doc.RenderDirectText(0, y, str, w, headFont, Color.Black, 0)
                y = y + CInt(doc.MeasureDirectText(str, w, headFont).Height)
                ' remember category
                frmTextCat = formulaImg.category
                y = y + 10
                ' Subtracting the heading height again leaves roughly the image's own height in
                ' dimension, which is what the centring and the advance below use.
                dimension = dimension - CInt(doc.MeasureDirectText(str, w, headFont).Height)
            End If

            ' write formula text
            Dim tmpY As Integer = y + CInt(dimension / 2) - CInt(doc.MeasureDirectText(str, w, run1Font).Height / 2)
            ' The text is centred against the image. Example: y = 50, image height 40 and a text
            ' line height of 16 give tmpY = 50 + 20 - 8 = 62, and the next y is 50 + 40 + 5 = 95.
            doc.RenderDirectText(0, tmpY, formulaImg.text, w, run1Font, Color.Black, 0)

            ' write formula image
            img = formulaImg.image
            Dim ai As New ImageAlignDef(CType(0, ImageAlignHorzEnum), CType(0, ImageAlignVertEnum), False, False, True, False, False)
            ' The image is placed at x = 300, leaving the space to its left for the formula text,
            ' and is drawn at its own pixel size.
            doc.RenderDirectImage(300, y, img, img.Width, img.Height, ai)

            y = y + (dimension + 5)

        Next

    End Sub

    ''' <summary>
    ''' Builds the report: it refreshes the formula images, optionally copies in the editor page,
    ''' and then in five passes renders the response, Nyquist, Bode and root locus plot pages and
    ''' the formula pages. startReport shows the result in ReportForm.
    ''' </summary>
    Public Function documentRenderer() As C1PrintDocument Implements PrintPreviewFormInterface.documentRenderer

        ' Evaluated first so that renderFormulas finds current formula images.
        SimulatorGeomerty.evaluateImages(Me)

        Dim pagecnt As Integer
        Dim i As Integer
        Dim withFirstPage As Boolean = True

        ' ------------------------------------------------------------------------
        ' determine, whether the editor page needs to be printed
        ' ------------------------------------------------------------------------
        Dim pg As Printing.PageSettings = Me.RTEditor.doc.PageSettings
        Dim pgs As Printing.PageSettings = Me.PageSettings
        ' The editor page is included only when its paper name, width, height and orientation all
        ' match this form's settings; otherwise the report starts with the simulator pages.
        If pg.PaperSize.PaperName.Equals(pgs.PaperSize.PaperName) AndAlso pg.PaperSize.Height = pgs.PaperSize.Height AndAlso pg.PaperSize.Width = pgs.PaperSize.Width AndAlso pg.Landscape = pgs.Landscape Then
        Else
            withFirstPage = False
        End If

        Dim res As New C1PrintDocument
        ' The document gets its own copy of the settings, so later changes on the form do not
        ' alter a report that is already built.
        res.PageSettings = CType(PageSettings.Clone(), Printing.PageSettings)
        res.StartDoc()

        ' ------------------------------------------------------------------------
        ' Paint Layout
        ' ------------------------------------------------------------------------
        If withFirstPage Then
            ' The editor layout is rendered first; NewPage then makes sure the simulator pages
            ' start on a fresh page.
            Me.RTEditor.RTEditor.Document.renderIntoDocument(res)
            ' Start a new page, to ensure correct count of pages
            res.NewPage()
        End If

        res.DefaultUnit = CType(7, UnitTypeEnum)
        pagecnt = 4

        ' pagecnt 4 makes the loop run five times, with pass 0 the response, 1 Nyquist, 2 Bode, 3
        ' root locus and 4 formulas. Each pass first paints white rectangles over the margin bands
        ' and the strip below _pixelProPageY + 1, which depends on applyPageSetup having run for
        ' the current settings.
        For i = 0 To pagecnt
            ' EMPTY WHITE SPACE
            If res.PageSettings.Landscape Then

                ' left
                res.RenderDirectRectangle(-res.PageSettings.Margins.Top, -res.PageSettings.Margins.Left, 0, res.PageSettings.PaperSize.Width, Color.White, 1, Color.White)
                ' right lower
                res.RenderDirectRectangle(res.PageSettings.PaperSize.Height - res.PageSettings.Margins.Top - res.PageSettings.Margins.Bottom, -res.PageSettings.Margins.Left, res.PageSettings.PaperSize.Height + res.PageSettings.Margins.Top, res.PageSettings.PaperSize.Width, Color.White, 1, Color.White)
                ' upper
                res.RenderDirectRectangle(-res.PageSettings.Margins.Bottom, -res.PageSettings.Margins.Left, res.PageSettings.PaperSize.Height, 0, Color.White, 1, Color.White)
                ' lower
                res.RenderDirectRectangle(-res.PageSettings.Margins.Bottom, _pixelProPageY + 1, res.PageSettings.PaperSize.Height, res.PageSettings.PaperSize.Width, Color.White, 1, Color.White)

            Else

                ' upper
                res.RenderDirectRectangle(-res.PageSettings.Margins.Left, -res.PageSettings.Margins.Top, 0, res.PageSettings.PaperSize.Height, Color.White, 1, Color.White)
                ' right lower
                res.RenderDirectRectangle(res.PageSettings.PaperSize.Width - res.PageSettings.Margins.Left - res.PageSettings.Margins.Right, -res.PageSettings.Margins.Top, res.PageSettings.PaperSize.Width + res.PageSettings.Margins.Right, res.PageSettings.PaperSize.Height, Color.White, 1, Color.White)
                ' left
                res.RenderDirectRectangle(-res.PageSettings.Margins.Left, -res.PageSettings.Margins.Top, res.PageSettings.PaperSize.Width, 0, Color.White, 1, Color.White)
                ' lower
                res.RenderDirectRectangle(-res.PageSettings.Margins.Left, _pixelProPageY + 1, res.PageSettings.PaperSize.Width, res.PageSettings.PaperSize.Height, Color.White, 1, Color.White)

            End If

            Dim dim1Font As New System.Drawing.Font("Arial", 12, FontStyle.Bold)
            Dim dim1Img As Image
            ' The width and height of the printable area are swapped in landscape, in the same way
            ' as in renderFormulas.
            Dim wdth As Integer = PageSettings.PaperSize.Width - PageSettings.Margins.Left - PageSettings.Margins.Right
            Dim hght As Integer = PageSettings.PaperSize.Height - PageSettings.Margins.Top - PageSettings.Margins.Bottom

            If res.PageSettings.Landscape Then
                wdth = PageSettings.PaperSize.Height - PageSettings.Margins.Top - PageSettings.Margins.Bottom
                hght = PageSettings.PaperSize.Width - PageSettings.Margins.Left - PageSettings.Margins.Right
            Else
                wdth = PageSettings.PaperSize.Width - PageSettings.Margins.Left - PageSettings.Margins.Right
                hght = PageSettings.PaperSize.Height - PageSettings.Margins.Top - PageSettings.Margins.Bottom
            End If

            ' Each plot page has a heading at the top and the control's current picture box image
            ' fitted into the printable area 20 units below it, followed by a NewPage.
            If i = 0 Then

                res.RenderDirectText(0, 0, "Antwort", wdth, dim1Font, Color.Black, 2)
                dim1Img = FunctionControlResponse.MathPictureBox1.Image
                Dim ai As New C1.C1PrintDocument.ImageAlignDef(CType(2, C1.C1PrintDocument.ImageAlignHorzEnum), CType(2, C1.C1PrintDocument.ImageAlignVertEnum), True, True, True, False, False)
                res.RenderDirectImage(0, 20, dim1Img, wdth, hght, ai)
                res.NewPage()

            ElseIf i = 1 Then

                res.RenderDirectText(0, 0, "Ortskurve", wdth, dim1Font, Color.Black, 2)
                dim1Img = FunctionControlNyquist.MathPictureBox1.Image
                Dim ai As New C1.C1PrintDocument.ImageAlignDef(CType(2, C1.C1PrintDocument.ImageAlignHorzEnum), CType(2, C1.C1PrintDocument.ImageAlignVertEnum), True, True, True, False, False)
                res.RenderDirectImage(0, 20, dim1Img, wdth, hght, ai)
                res.NewPage()

            ElseIf i = 2 Then

                res.RenderDirectText(0, 0, "Bode-Diagramm", wdth, dim1Font, Color.Black, 2)
                dim1Img = FunctionControlBode.MathPictureBox1.Image
                Dim ai As New C1.C1PrintDocument.ImageAlignDef(CType(2, C1.C1PrintDocument.ImageAlignHorzEnum), CType(2, C1.C1PrintDocument.ImageAlignVertEnum), True, True, True, False, False)
                res.RenderDirectImage(0, 20, dim1Img, wdth, hght, ai)
                res.NewPage()

            ElseIf i = 3 Then

                ' If the root locus is not valid, pass 3 adds no page, so the formulas follow
                ' directly on the page after the Bode diagram.
                If Equations.isValidRootLocus Then
                    res.RenderDirectText(0, 0, "Wurzelortskurve", wdth, dim1Font, Color.Black, 2)
                    dim1Img = FunctionControlRootLocus.MathPictureBox1.Image
                    Dim ai As New C1.C1PrintDocument.ImageAlignDef(CType(2, C1.C1PrintDocument.ImageAlignHorzEnum), CType(2, C1.C1PrintDocument.ImageAlignVertEnum), True, True, True, False, False)
                    res.RenderDirectImage(0, 20, dim1Img, wdth, hght, ai)
                    res.NewPage()
                End If

            ElseIf i = 4 Then

                ' The formula page has no NewPage after it; renderFormulas starts further pages
                ' itself when the images do not fit.
                res.RenderDirectText(0, 0, "Formeln", wdth, dim1Font, Color.Black, 2)
                renderFormulas(res)

            End If

        Next

        ' Closes the document so it can be handed to the report dialog.
        res.EndDoc()

        Return res

    End Function

End Class
