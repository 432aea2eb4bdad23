' Turns the block diagram held by the editor into Mathematica equation text, has the editor's
' kernel eliminate, solve and simplify it, and keeps each derived expression in public strings and
' hashtables that can be written to XML and read back. startCalculations drives a run: number the
' elements, build closed-loop and open-loop equation lists, solve for the output, divide by the
' reference input, split the output per input, then substitute element formulas in s and call ILT
' for time forms. Each step reads fields that an earlier step filled, so the call order in
' startCalculations matters. The progress form is advanced along the way and closed at the end.
Imports System.Xml
Imports GraphicEditorLibIII
Imports Wolfram.NETLink
Public Class TransformedEquations
    Implements XMLDataStorage

    ''' <summary>
    ''' When True, evaluateFunctionsInSandT writes the s-domain and t-domain response strings to the
    ''' console.
    ''' </summary>
    Private _debug As Boolean = False

    ''' <summary>
    ''' File name passed to Mathematica's Get before each ILT call; startCalculations overwrites it
    ''' with its packName argument.
    ''' </summary>
    Friend _packageName As String = "Regelungstechnik.m"
    ''' <summary>
    ''' Folder passed as the Path option of that Get; it holds the application's start folder until
    ''' startCalculations replaces it with packPath.
    ''' </summary>
    Friend _packagePath As String = System.Windows.Forms.Application.StartupPath
    Public Property PackageName() As String
        Get
            Return _packageName
        End Get
        Set(ByVal Value As String)
            _packageName = Value
        End Set
    End Property
    Public Property PackagePath() As String
        Get
            Return _packagePath
        End Get
        Set(ByVal Value As String)
            _packagePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated Mathematica equations of the form lhs == rhs: one per connected path, plus
    ''' one for the output. The transformPathFrom* methods and transformOutput only ever append, so
    ''' the string must be empty when a run starts.
    ''' </summary>
    Public equationsClosedLoop As String = ""
    ''' <summary>
    ''' Same format for the open-loop pass, in which contributions from feedback paths are left out;
    ''' it is a copy of equationsClosedLoop when the diagram has no feedback path.
    ''' </summary>
    Public equationsOpenLoop As String = ""
    ''' <summary>
    ''' Comma-separated inner IDs of every path element, passed to Eliminate as the variables to
    ''' remove, so the solved output is expressed only through input, block and output symbols.
    ''' </summary>
    Public eliminations As String = ""
    ''' <summary>
    ''' Comma-separated inner IDs of all inputs, the variable list that Collect uses when the
    ''' response is split per input.
    ''' </summary>
    Public inputCollection As String = ""
    ''' <summary>
    ''' Substitution rules from each input, output and block inner ID to its editor ID, rebuilt at
    ''' the end of transformIntoClosedLoopEquations and stored in the XML.
    ''' </summary>
    Public substToID As String = ""
    ''' <summary>
    ''' Same as substToID, but each rule maps an inner ID to the element's name.
    ''' </summary>
    Public substToName As String = ""
    ''' <summary>
    ''' Symbol the response is solved for. It stays "y" until transformOutput runs in closed-loop
    ''' mode and sets it to the single output's inner ID; the open-loop solve then reuses that
    ''' value.
    ''' </summary>
    Public outputID As String = "y"
    ''' <summary>
    ''' Symbol the response is divided by to form transfer functions. transformPathFromInput sets it
    ''' from a REFERENCE input's path, so if several paths leave reference inputs, the last one
    ''' processed wins.
    ''' </summary>
    Public inputID As String = "w"
    ''' <summary>
    ''' Output expressed through input and block symbols, from evaluateOutputFunction(True).
    ''' outputFunctionInS has block formulas in s substituted, and outputFunctionInT is the ILT of
    ''' that.
    ''' </summary>
    Public outputFunction As String = ""
    Public outputFunctionInS As String = ""
    Public outputFunctionInT As String = ""
    ''' <summary>
    ''' Open-loop counterpart of outputFunction, from evaluateOutputFunction(False);
    ''' openLoopTransferFunction is derived from it.
    ''' </summary>
    Public outputFunctionOpen As String = ""
    ''' <summary>
    ''' Kernel text of Fo = Simplify[outputFunctionOpen / inputID]. The InS version has block
    ''' formulas substituted, and the Nyquist and root-locus steps read that version.
    ''' </summary>
    Public openLoopTransferFunction As String = ""
    Public openLoopTransferFunctionInS As String = ""
    ''' <summary>
    ''' Kernel text of Fges = Simplify[outputFunction / inputID], plus its form with block formulas
    ''' substituted.
    ''' </summary>
    Public closedLoopTransferFunction As String = ""
    Public closedLoopTransferFunctionInS As String = ""
    ''' <summary>
    ''' Editor ID to inner ID and back, one pair per input, added by
    ''' eveluateDisturbanceTransferFunctions or loadXML. Hashtable.Add throws on a repeated key, so
    ''' both tables must be empty before either method fills them.
    ''' </summary>
    Public dictionaryFromIDToInnerTransformationID As New Hashtable()
    Public dictionaryFromInnerTransformationIDToID As New Hashtable()
    ''' <summary>
    ''' Keyed by input inner ID: the coefficient of that input in the response, with the remaining
    ''' input symbols set to 1. The InS table holds the coefficient times the input, with formulas
    ''' substituted, and the InT table holds the ILT of that.
    ''' </summary>
    Public disturbanceTransferFunctions As New Hashtable ' Größenübertragungsfunktionen
    Public disturbanceTransferFunctionsInS As New Hashtable ' Größenübertragungsfunktionen
    Public disturbanceTransferFunctionsInT As New Hashtable ' Größenübertragungsfunktionen
    ''' <summary>
    ''' Keyed by input inner ID. Each value starts as that same ID; InS then holds it with the
    ''' input's formula in s substituted, and InT holds its ILT.
    ''' </summary>
    Public inputFunctions As New Hashtable
    Public inputFunctionsInS As New Hashtable
    Public inputFunctionsInT As New Hashtable
    ''' <summary>
    ''' Signed sum of the inputs whose transfer function equals plus or minus that of the reference
    ''' input, such as " + w - z", together with its s form and its ILT.
    ''' </summary>
    Public quasiInputFunction As String = ""
    Public quasiInputFunctionInS As String = ""
    Public quasiInputFunctionInT As String = ""
    ''' <summary>
    ''' Open-loop transfer function in s with s replaced by I*Omega. The critical point is kept as
    ''' the text "-1".
    ''' </summary>
    Public nyquistFunction As String = ""
    Public nyquistCriticalPoint As String = "-1"

    ''' <summary>
    ''' Set True only when startCalculations finishes every step without an exception, or by loadXML
    ''' when each attribute it looks for is present.
    ''' </summary>
    Public isValid As Boolean = False
    ''' <summary>
    ''' Result of the RationalExpressionQ test in evaluateRootLocus: whether the open-loop function
    ''' in s is a ratio of polynomials in s.
    ''' </summary>
    Public isValidRootLocus As Boolean = False

    Friend _rtEditor As RTEditorControl
    Public Property RTEditor() As RTEditorControl
        Get
            Return _rtEditor
        End Get
        Set(ByVal Value As RTEditorControl)
            _rtEditor = Value
        End Set
    End Property

    ''' <summary>
    ''' Every Compute call in this class goes through the editor's kernel, so RTEditor must be set
    ''' before any evaluation. Definitions such as Fges, Fo and RationalExpressionQ are made in that
    ''' kernel's session.
    ''' </summary>
    Public ReadOnly Property MathKernel() As Wolfram.NETLink.MathKernel
        Get
            Return RTEditor.MathKernel
        End Get
    End Property

    ''' <summary>
    ''' Optional progress form; both pushSimulatorProgress overloads do nothing when it is Nothing.
    ''' </summary>
    Friend _simulatorProgress As SimulatorProgressForm
    Public Property SimulatorProgress() As SimulatorProgressForm
        Get
            Return _simulatorProgress
        End Get
        Set(ByVal Value As SimulatorProgressForm)
            _simulatorProgress = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows text at an explicit step index; startCalculations calls it once with 0 to start the
    ''' count.
    ''' </summary>
    Public Sub pushSimulatorProgress(ByVal text As String, ByVal reachedStep As Integer)
        If SimulatorProgress Is Nothing Then Return
        SimulatorProgress.display(text, reachedStep)
    End Sub

    ''' <summary>
    ''' Displays the step one past what the form reports as reached, so each call advances the bar
    ''' by exactly one of the Steps set in startCalculations.
    ''' </summary>
    Public Sub pushSimulatorProgress(ByVal text As String)
        If SimulatorProgress Is Nothing Then Return
        Dim nextStep As Integer = SimulatorProgress.ReachedStep()
        nextStep = nextStep + 1
        SimulatorProgress.display(text, nextStep)
    End Sub

    ''' <summary>
    ''' createAll has an empty body, so construction only stores the editor and the progress form;
    ''' no equations exist until startCalculations runs.
    ''' </summary>
    Public Sub New(ByVal red As RTEditorControl, ByVal progress As SimulatorProgressForm)
        RTEditor = red
        SimulatorProgress = progress
        createAll()
    End Sub

    Public Sub createAll()
    End Sub

    ''' <summary>
    ''' Numbers inputs, blocks, multipliers, dividers and paths with one running counter in
    ''' PaintJobs order; for example, input, block, path, path get 0, 1, 2, 3. Sum points, branch
    ''' points and outputs get no number. transformIntoClosedLoopEquations calls this first, so the
    ''' numbers are current before any inner ID text is built.
    ''' </summary>
    Public Sub setTransformationIDNumbers()
        Dim number As Integer = 0
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                input.TransformationIDNumber = number
                number = number + 1
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                element.TransformationIDNumber = number
                number = number + 1
            ElseIf TypeOf graph Is RTMultiplier Then
                Dim element As RTMultiplier = CType(graph, RTMultiplier)
                element.TransformationIDNumber = number
                number = number + 1
            ElseIf TypeOf graph Is RTDivider Then
                Dim element As RTDivider = CType(graph, RTDivider)
                element.TransformationIDNumber = number
                number = number + 1
            ElseIf TypeOf graph Is RTPathElement Then
                Dim path As RTPathElement = CType(graph, RTPathElement)
                path.TransformationIDNumber = number
                number = number + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds an equation stating that the path carries the input's value; for example, path c
    ''' leaving input a gives "c == a". In open-loop mode, a feedback path leaving an input is set
    ''' to 0 instead, which cuts the loop at that point.
    ''' </summary>
    Public Sub transformPathFromInput(ByVal input As RTInput, ByVal path As RTPathElement, Optional ByVal feedbackPath As RTPathElement = Nothing, Optional ByVal forClosedLoop As Boolean = True)
        Dim pathEquation As String = ""
        If forClosedLoop Then
            pathEquation = path.getInnerTransformationID() & " == " & input.getInnerTransformationID()
        Else
            If path.isFeedbackPath Then
                pathEquation = path.getInnerTransformationID() & " == " & "0"
            Else
                pathEquation = path.getInnerTransformationID() & " == " & input.getInnerTransformationID()
            End If
        End If
        ' Runs in both passes, so the reference input's ID is known before the solve and before
        ' the transfer-function divisions.
        If input.InputType = RTInputType.REFERENCE Then
            inputID = input.getInnerTransformationID()
        End If
        ' Starts the list when it is empty and otherwise appends with a comma. Every
        ' transformPathFrom* method and transformOutput repeats this, so the list becomes a
        ' Mathematica list only once it is wrapped in braces.
        If forClosedLoop Then
            If equationsClosedLoop Is Nothing OrElse equationsClosedLoop.Length = 0 Then
                equationsClosedLoop = pathEquation
            Else
                equationsClosedLoop += ", " & pathEquation
            End If
        Else
            If equationsOpenLoop Is Nothing OrElse equationsOpenLoop.Length = 0 Then
                equationsOpenLoop = pathEquation
            Else
                equationsOpenLoop += ", " & pathEquation
            End If
        End If
    End Sub

    ''' <summary>
    ''' The path leaving a sum point equals the signed sum of the paths entering it; in open-loop
    ''' mode, entering feedback paths are skipped. With entering a (positive) and b (NEGATIVE) and
    ''' leaving path c, the result is "c == a - b". If a were NEGATIVE too, the first term gets a
    ''' leading minus: "c == -a - b".
    ''' </summary>
    Public Sub transformPathFromSumPoint(ByVal sumPoint As RTSumPoint, ByVal path As RTPathElement, Optional ByVal feedbackPath As RTPathElement = Nothing, Optional ByVal forClosedLoop As Boolean = True)
        Dim pathEquation As String = ""
        Dim summedExpresssion As String = ""
        ' Each item is taken as an RTPathElement. The order of the list changes only the order of
        ' the terms, not the value.
        Dim inputSumPaths As ArrayList = sumPoint.InputConnections(Nothing)
        For Each summandPath As RTPathElement In inputSumPaths
            If forClosedLoop OrElse Not summandPath.isFeedbackPath Then
                If summedExpresssion.Length = 0 Then
                    If summandPath.PathSumming = PathSummingType.NEGATIVE Then
                        summedExpresssion = "-" & summandPath.getInnerTransformationID()
                    Else
                        summedExpresssion = summandPath.getInnerTransformationID()
                    End If
                Else
                    If summandPath.PathSumming = PathSummingType.NEGATIVE Then
                        summedExpresssion += " - " & summandPath.getInnerTransformationID()
                    Else
                        summedExpresssion += " + " & summandPath.getInnerTransformationID()
                    End If
                End If
            End If
        Next
        ' When no summand is counted, for example when the only one was a skipped feedback path,
        ' the path is set to 0 so the equation stays well formed.
        If summedExpresssion.Length = 0 Then summedExpresssion = "0"
        pathEquation = path.getInnerTransformationID() & " == " & summedExpresssion
        If forClosedLoop Then
            If equationsClosedLoop Is Nothing OrElse equationsClosedLoop.Length = 0 Then
                equationsClosedLoop = pathEquation
            Else
                equationsClosedLoop += ", " & pathEquation
            End If
        Else
            If equationsOpenLoop Is Nothing OrElse equationsOpenLoop.Length = 0 Then
                equationsOpenLoop = pathEquation
            Else
                equationsOpenLoop += ", " & pathEquation
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paths leaving a branch point equal the plain sum of the paths entering it, with no sign
    ''' handling; for example, entering a and leaving c give "c == a". Feedback inputs are skipped
    ''' in open-loop mode.
    ''' </summary>
    Public Sub transformPathFromBranchPoint(ByVal branchPoint As RTBranchPoint, ByVal path As RTPathElement, Optional ByVal feedbackPath As RTPathElement = Nothing, Optional ByVal forClosedLoop As Boolean = True)
        Dim pathEquation As String = ""
        Dim summedExpresssion As String = ""
        Dim inputSumPaths As ArrayList = branchPoint.InputConnections(Nothing)
        For Each summandPath As RTPathElement In inputSumPaths
            If Not summandPath.isFeedbackPath OrElse forClosedLoop Then
                If summedExpresssion.Length = 0 Then
                    summedExpresssion = summandPath.getInnerTransformationID()
                Else
                    summedExpresssion += " + " & summandPath.getInnerTransformationID()
                End If
            End If
        Next
        If summedExpresssion.Length = 0 Then summedExpresssion = "0"
        pathEquation = path.getInnerTransformationID() & " == " & summedExpresssion
        If forClosedLoop Then
            If equationsClosedLoop Is Nothing OrElse equationsClosedLoop.Length = 0 Then
                equationsClosedLoop = pathEquation
            Else
                equationsClosedLoop += ", " & pathEquation
            End If
        Else
            If equationsOpenLoop Is Nothing OrElse equationsOpenLoop.Length = 0 Then
                equationsOpenLoop = pathEquation
            Else
                equationsOpenLoop += ", " & pathEquation
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the block's inner ID followed by the sum of its input paths; for example, block G
    ''' with inputs a and b gives "c == G (a + b)". Mathematica reads the space as multiplication,
    ''' so G appears as a factor that the formula-in-s rules can later replace.
    ''' </summary>
    Public Sub transformPathFromBlock(ByVal block As RTElement, ByVal path As RTPathElement, Optional ByVal feedbackPath As RTPathElement = Nothing, Optional ByVal forClosedLoop As Boolean = True)
        Dim pathEquation As String = ""
        Dim summedExpresssion As String = ""
        Dim inputSumPaths As ArrayList = block.InputConnections(Nothing)
        pathEquation = path.getInnerTransformationID() & " == " & block.getInnerTransformationID() & " ("
        For Each summandPath As RTPathElement In inputSumPaths
            If Not summandPath.isFeedbackPath OrElse forClosedLoop Then
                If summedExpresssion.Length = 0 Then
                    summedExpresssion = summandPath.getInnerTransformationID()
                Else
                    summedExpresssion += " + " & summandPath.getInnerTransformationID()
                End If
            End If
        Next
        If summedExpresssion.Length = 0 Then summedExpresssion = "0"
        pathEquation += summedExpresssion & ")"
        If forClosedLoop Then
            If equationsClosedLoop Is Nothing OrElse equationsClosedLoop.Length = 0 Then
                equationsClosedLoop = pathEquation
            Else
                equationsClosedLoop += ", " & pathEquation
            End If
        Else
            If equationsOpenLoop Is Nothing OrElse equationsOpenLoop.Length = 0 Then
                equationsOpenLoop = pathEquation
            Else
                equationsOpenLoop += ", " & pathEquation
            End If
        End If
    End Sub

    ''' <summary>
    ''' The leaving path equals the product of the entering paths: a and b give "c == (a * b)". When
    ''' no input counts, the result is "c == (0)".
    ''' </summary>
    Public Sub transformPathFromMultiplier(ByVal multiplier As RTMultiplier, ByVal path As RTPathElement, Optional ByVal feedbackPath As RTPathElement = Nothing, Optional ByVal forClosedLoop As Boolean = True)
        Dim pathEquation As String = ""
        Dim summedExpresssion As String = ""
        Dim inputSumPaths As ArrayList = multiplier.InputConnections(Nothing)
        pathEquation = path.getInnerTransformationID() & " == ("
        For Each summandPath As RTPathElement In inputSumPaths
            If Not summandPath.isFeedbackPath OrElse forClosedLoop Then
                If summedExpresssion.Length = 0 Then
                    summedExpresssion = summandPath.getInnerTransformationID()
                Else
                    summedExpresssion += " * " & summandPath.getInnerTransformationID()
                End If
            End If
        Next
        If summedExpresssion.Length = 0 Then summedExpresssion = "0"
        pathEquation += summedExpresssion & ")"
        If forClosedLoop Then
            If equationsClosedLoop Is Nothing OrElse equationsClosedLoop.Length = 0 Then
                equationsClosedLoop = pathEquation
            Else
                equationsClosedLoop += ", " & pathEquation
            End If
        Else
            If equationsOpenLoop Is Nothing OrElse equationsOpenLoop.Length = 0 Then
                equationsOpenLoop = pathEquation
            Else
                equationsOpenLoop += ", " & pathEquation
            End If
        End If
    End Sub

    ''' <summary>
    ''' Numerator inputs from ZInputConnections and denominator inputs from NInputConnections are
    ''' summed separately. Z inputs a and b with N input d give "c == ((a + b) / (d))"; an empty
    ''' side becomes 0.
    ''' </summary>
    Public Sub transformPathFromDivider(ByVal divider As RTDivider, ByVal path As RTPathElement, Optional ByVal feedbackPath As RTPathElement = Nothing, Optional ByVal forClosedLoop As Boolean = True)
        Dim pathEquation As String = ""
        Dim summedExpresssion As String = ""
        Dim inputSumPathsZ As ArrayList = divider.ZInputConnections()
        Dim inputSumPathsN As ArrayList = divider.NInputConnections()
        pathEquation = path.getInnerTransformationID() & " == (("
        For Each summandPath As RTPathElement In inputSumPathsZ
            If Not summandPath.isFeedbackPath OrElse forClosedLoop Then
                If summedExpresssion.Length = 0 Then
                    summedExpresssion = summandPath.getInnerTransformationID()
                Else
                    summedExpresssion += " + " & summandPath.getInnerTransformationID()
                End If
            End If
        Next
        If summedExpresssion.Length = 0 Then summedExpresssion = "0"
        pathEquation += summedExpresssion & ") / ("
        ' Reset so the denominator terms do not continue the numerator sum.
        summedExpresssion = ""
        For Each summandPath As RTPathElement In inputSumPathsN
            If Not summandPath.isFeedbackPath OrElse forClosedLoop Then
                If summedExpresssion.Length = 0 Then
                    summedExpresssion = summandPath.getInnerTransformationID()
                Else
                    summedExpresssion += " + " & summandPath.getInnerTransformationID()
                End If
            End If
        Next
        If summedExpresssion.Length = 0 Then summedExpresssion = "0"
        pathEquation += summedExpresssion & "))"
        If forClosedLoop Then
            If equationsClosedLoop Is Nothing OrElse equationsClosedLoop.Length = 0 Then
                equationsClosedLoop = pathEquation
            Else
                equationsClosedLoop += ", " & pathEquation
            End If
        Else
            If equationsOpenLoop Is Nothing OrElse equationsOpenLoop.Length = 0 Then
                equationsOpenLoop = pathEquation
            Else
                equationsOpenLoop += ", " & pathEquation
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the output's own equation: the output ID equals the sum of its entering paths, as in "y
    ''' == (a)". Only the closed-loop pass stores the output ID, and both evaluateOutputFunction
    ''' calls then solve for it.
    ''' </summary>
    Public Sub transformOutput(ByVal output As RTOutput, Optional ByVal feedbackPath As RTPathElement = Nothing, Optional ByVal forClosedLoop As Boolean = True)
        Dim pathEquation As String = ""
        Dim summedExpresssion As String = ""
        Dim inputSumPaths As ArrayList = output.InputConnections(Nothing)
        pathEquation = output.getInnerTransformationID() & " == ("
        For Each summandPath As RTPathElement In inputSumPaths
            If Not summandPath.isFeedbackPath OrElse forClosedLoop Then
                If summedExpresssion.Length = 0 Then
                    summedExpresssion = summandPath.getInnerTransformationID()
                Else
                    summedExpresssion += " + " & summandPath.getInnerTransformationID()
                End If
            End If
        Next
        If summedExpresssion.Length = 0 Then summedExpresssion = "0"
        pathEquation += summedExpresssion & ")"
        If forClosedLoop Then
            If equationsClosedLoop Is Nothing OrElse equationsClosedLoop.Length = 0 Then
                equationsClosedLoop = pathEquation
            Else
                equationsClosedLoop += ", " & pathEquation
            End If
            outputID = output.getInnerTransformationID()
        Else
            If equationsOpenLoop Is Nothing OrElse equationsOpenLoop.Length = 0 Then
                equationsOpenLoop = pathEquation
            Else
                equationsOpenLoop += ", " & pathEquation
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the closed-loop equations. There is one equation per path with both ends attached,
    ''' chosen by the kind of element the path starts at, then the output equation, the elimination
    ''' list and the two substitution strings. Every result is appended to a field, so this must run
    ''' once on a fresh instance.
    ''' </summary>
    Public Sub transformIntoClosedLoopEquations()
        Me.setTransformationIDNumbers()

        Dim outputs As New ArrayList
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTPathElement Then
                Dim path As RTPathElement = CType(graph, RTPathElement)
                ' Paths with a loose end produce no equation, yet their IDs are still added to
                ' eliminations below.
                If path.StartConnectionPoint IsNot Nothing AndAlso path.StartConnectionPoint.Parent IsNot Nothing AndAlso path.EndConnectionPoint IsNot Nothing AndAlso path.EndConnectionPoint.Parent IsNot Nothing Then
                    Dim block As GraphicElement = path.StartConnectionPoint.Parent
                    If TypeOf (block) Is RTInput Then
                        Dim input As RTInput = CType(block, RTInput)
                        Me.transformPathFromInput(input, path, Nothing, True)
                    ElseIf TypeOf (block) Is RTSumPoint Then
                        Dim sumPoint As RTSumPoint = CType(block, RTSumPoint)
                        Me.transformPathFromSumPoint(sumPoint, path, Nothing, True)
                    ElseIf TypeOf (block) Is RTElement Then
                        Dim rtblock As RTElement = CType(block, RTElement)
                        Me.transformPathFromBlock(rtblock, path, Nothing, True)
                    ElseIf TypeOf (block) Is RTBranchPoint Then
                        Dim branchPoint As RTBranchPoint = CType(block, RTBranchPoint)
                        Me.transformPathFromBranchPoint(branchPoint, path, Nothing, True)
                    ElseIf TypeOf (block) Is RTMultiplier Then
                        Dim multiplier As RTMultiplier = CType(block, RTMultiplier)
                        Me.transformPathFromMultiplier(multiplier, path, Nothing, True)
                    ElseIf TypeOf (block) Is RTDivider Then
                        Dim divider As RTDivider = CType(block, RTDivider)
                        Me.transformPathFromDivider(divider, path, Nothing, True)
                    Else
                        ' A path starting at any other element type is only logged and gets no
                        ' defining equation.
                        Console.Out.WriteLine("Error: path is connected to an invalid element: " & block.GetType().Name)
                    End If
                End If
            ElseIf TypeOf graph Is RTOutput Then
                outputs.Add(graph)
            End If
        Next
        ' The output equation is written only when the diagram has exactly one output; with none
        ' or several, outputID keeps its previous value.
        If (outputs.Count = 1) Then
            Dim output As RTOutput = CType(outputs(0), RTOutput)
            Me.transformOutput(output, Nothing, True)
        End If

        ' Every path element is listed for elimination, connected or not, so Eliminate removes all
        ' path variables and the solve sees only input, block and output symbols.
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTPathElement Then
                Dim path As RTPathElement = CType(graph, RTPathElement)
                If eliminations Is Nothing OrElse eliminations.Length = 0 Then
                    eliminations = path.getInnerTransformationID()
                Else
                    eliminations += ", " & path.getInnerTransformationID()
                End If
            End If
        Next

        Me.createSubstitutionsToID()
        Me.createSubstitutionsToName()
    End Sub

    ''' <summary>
    ''' Open-loop pass: finds the first feedback path, then rebuilds the equations with feedback
    ''' contributions dropped. It renumbers nothing and builds no elimination list, so it relies on
    ''' transformIntoClosedLoopEquations having run first.
    ''' </summary>
    Public Sub transformIntoOpenLoopEquations()
        Dim rameter As RTPathElement = Nothing
        Dim outputs As New ArrayList
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTPathElement Then
                Dim path As RTPathElement = CType(graph, RTPathElement)
                If path.isFeedbackPath Then
                    rameter = path
                    Exit For
                End If
            End If
        Next
        ' With no feedback path, the closed-loop equations are reused unchanged, so Fo later comes
        ' out equal to Fges.
        If rameter Is Nothing Then
            Me.equationsOpenLoop = Me.equationsClosedLoop
            Exit Sub
        End If
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTPathElement Then
                Dim path As RTPathElement = CType(graph, RTPathElement)
                If path.StartConnectionPoint IsNot Nothing AndAlso path.StartConnectionPoint.Parent IsNot Nothing AndAlso path.EndConnectionPoint IsNot Nothing AndAlso path.EndConnectionPoint.Parent IsNot Nothing Then
                    Dim block As GraphicElement = path.StartConnectionPoint.Parent
                    If TypeOf (block) Is RTInput Then
                        Dim input As RTInput = CType(block, RTInput)
                        Me.transformPathFromInput(input, path, rameter, False)
                    ElseIf TypeOf (block) Is RTSumPoint Then
                        Dim sumPoint As RTSumPoint = CType(block, RTSumPoint)
                        Me.transformPathFromSumPoint(sumPoint, path, rameter, False)
                    ElseIf TypeOf (block) Is RTElement Then
                        Dim rtblock As RTElement = CType(block, RTElement)
                        Me.transformPathFromBlock(rtblock, path, rameter, False)
                    ElseIf TypeOf (block) Is RTBranchPoint Then
                        Dim branchPoint As RTBranchPoint = CType(block, RTBranchPoint)
                        Me.transformPathFromBranchPoint(branchPoint, path, rameter, False)
                    ElseIf TypeOf (block) Is RTMultiplier Then
                        Dim multiplier As RTMultiplier = CType(block, RTMultiplier)
                        Me.transformPathFromMultiplier(multiplier, path, rameter, False)
                    ElseIf TypeOf (block) Is RTDivider Then
                        Dim divider As RTDivider = CType(block, RTDivider)
                        Me.transformPathFromDivider(divider, path, rameter, False)
                    Else
                        Console.Out.WriteLine("Error: path is connected to an invalid element: " & block.GetType().Name)
                    End If
                End If
            ElseIf TypeOf graph Is RTOutput Then
                outputs.Add(graph)
            End If
        Next
        If (outputs.Count = 1) Then
            Dim output As RTOutput = CType(outputs(0), RTOutput)
            ' Passing False leaves outputID as the closed-loop pass set it.
            Me.transformOutput(output, rameter, False)
        End If
    End Sub

    ''' <summary>
    ''' Eliminates all path variables, solves for outputID and applies the first rule of the first
    ''' solution. Example: c == w - e, e == d, d == G (c), y == (d) reduce to y == G (w - y), so the
    ''' rule is y -&gt; G w/(1 + G) and outputFunction becomes G w/(1 + G).
    ''' </summary>
    Public Sub evaluateOutputFunction(Optional ByVal forClosedLoop As Boolean = True)
        Dim theString As String = ""
        Dim equations As String = ""
        If forClosedLoop Then
            equations = Me.equationsClosedLoop
        Else
            equations = Me.equationsOpenLoop
        End If
        theString = "Simplify[" & Me.outputID & " /. Solve[Eliminate[{" & equations & "},{" + Me.eliminations + "}], " & Me.outputID & "][[1]][[1]]]"

        With MathKernel
            ' OutputForm makes Result plain text, which later Compute strings splice back in.
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            If forClosedLoop Then
                outputFunction = CStr(.Result)
            Else
                outputFunctionOpen = CStr(.Result)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Divides each input's transfer function by the reference input's and keeps only inputs whose
    ''' ratio simplifies to exactly 1 or -1, written as " + XY" or " - XY". The reference input
    ''' itself gives 1. With inputs w and z, where z enters with the opposite sign, the result is "
    ''' + w - z". Needs the filled table, with inputID as one of its keys.
    ''' </summary>
    Public Sub evaluateQuasiInputFunction()
        Dim theString As String = ""
        Dim quasiInput As String = ""
        Dim denominator As String = ""
        Dim sDisturbanceTransferFunctions As ArrayList = New ArrayList(Me.disturbanceTransferFunctions.Keys)
        denominator = CStr(Me.disturbanceTransferFunctions(inputID))
        For Each XY As String In sDisturbanceTransferFunctions
            Dim numerator As String = CStr(Me.disturbanceTransferFunctions(XY))
            theString = "Simplify[(" & numerator & ") / (" & denominator & ")]"
            Dim result As String = ""
            With MathKernel
                .ResultFormat = MathKernel.ResultFormatType.OutputForm
                .Compute(theString)
                result = CStr(.Result)
            End With
            ' The kernel's text is compared literally, so an equivalent form that Simplify does
            ' not reduce to exactly 1 or -1 is not counted.
            If result.Equals("1") Then
                quasiInput += " + " + XY
            ElseIf result.Equals("-1") Then
                quasiInput += " - " + XY
            Else
                ' nur wenn die Größenübertragungsfunktionen von allen Eingängen zur Führungsgröße Null sind --> Quasiführungsgröße = Null
            End If
        Next
        Me.quasiInputFunction = quasiInput
    End Sub

    ''' <summary>
    ''' Builds "a -&gt; 1, b -&gt; 1" over all inputs. An empty first entry is replaced by the next
    ''' one, so the list never starts with a comma.
    ''' </summary>
    Public Function createSubstitutionsFromInputsToOne() As String
        Dim result As String = ""
        Dim entry As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                entry = input.getInnerTransformationID() & " -> 1"
                If result.Length = 0 Then result = entry Else If entry.Length > 0 Then result += ", " & entry
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Divides the closed-loop response by the reference input symbol and names the result Fges in
    ''' the kernel; G w/(1 + G) gives G/(1 + G). Terms from other inputs stay in the quotient,
    ''' divided by that symbol.
    ''' </summary>
    Public Sub evaluateClosedLoopTransferFunction()
        Dim theString As String = ""
        Dim singleOutput As String = ""
        theString = "Fges = Simplify[(" & Me.outputFunction & ") / (" & Me.inputID & ")]"
        singleOutput = ""
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            singleOutput = CStr(.Result)
        End With
        closedLoopTransferFunction = singleOutput
    End Sub

    ''' <summary>
    ''' Same division for the open-loop response, named Fo in the kernel.
    ''' </summary>
    Public Sub evaluateOpenLoopTransferFunction()
        Dim theString As String = ""
        Dim singleOutput As String = ""
        theString = "Fo = Simplify[(" & Me.outputFunctionOpen & ") / (" & Me.inputID & ")]"
        singleOutput = ""
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            singleOutput = CStr(.Result)
        End With
        openLoopTransferFunction = singleOutput
    End Sub

    ''' <summary>
    ''' For each input, collects the response by all input symbols and takes the coefficient of this
    ''' input; for G w/(1 + G), the coefficient of w is G/(1 + G). It needs inputCollection from
    ''' createInnerTransitionIDsForInputCollecting, and it fills four tables with Add, so it can run
    ''' only once per instance.
    ''' </summary>
    Public Sub eveluateDisturbanceTransferFunctions()
        Dim theString As String = ""
        Dim sDisturbanceTransferFunction As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                Me.pushSimulatorProgress("Größenübertragungsfunktion " & graph.ID())
                theString = "Simplify[Coefficient[Collect[" + outputFunction + ", {" + inputCollection + "}], " & input.getInnerTransformationID() & "]]"
                sDisturbanceTransferFunction = ""
                With MathKernel
                    .ResultFormat = MathKernel.ResultFormatType.OutputForm
                    .Compute(theString)
                    sDisturbanceTransferFunction = CStr(.Result)
                End With
                ' Setting every input symbol to 1 removes input symbols that remain in the
                ' coefficient, so the stored function keeps only block and constant terms.
                theString = Me.createSubstitutionsFromInputsToOne()
                theString = "Simplify[" & sDisturbanceTransferFunction & " /. {" & theString & "}]"
                With MathKernel
                    .ResultFormat = MathKernel.ResultFormatType.OutputForm
                    .Compute(theString)
                    sDisturbanceTransferFunction = CStr(.Result)
                End With
                Dim key As String = input.getInnerTransformationID()
                Dim keyID As String = graph.ID()
                disturbanceTransferFunctions.Add(key, sDisturbanceTransferFunction)
                dictionaryFromIDToInnerTransformationID.Add(keyID, key)
                dictionaryFromInnerTransformationIDToID.Add(key, keyID)
                Me.pushSimulatorProgress("Größe " & keyID)
                ' The input function starts as the input's own symbol; evaluateFunctionsInSandT
                ' later substitutes the input's formula in s into it.
                Dim inputFunction As String = key
                inputFunctions.Add(key, inputFunction)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Comma list of all input inner IDs for Collect; empty IDs after the first one are skipped.
    ''' </summary>
    Public Sub createInnerTransitionIDsForInputCollecting()
        Dim inputCollect As String = ""
        Dim wti As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                wti = input.getInnerTransformationID()
                If inputCollect.Length = 0 Then inputCollect = wti Else If wti.Length > 0 Then inputCollect += ", " & wti
            End If
        Next
        inputCollection = inputCollect
    End Sub

    ''' <summary>
    ''' Asks each input and block for its rule from inner ID to formula in s, passing the kernel,
    ''' and joins the non-empty rules with commas. This rule list turns the symbolic results into
    ''' expressions in s.
    ''' </summary>
    Public Function createSubstitutionsToFormulaInS() As String
        Dim result As String = ""
        Dim entry As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                entry = input.getSubstitutionFromInnerTransformationToFormulaInS(Me.MathKernel)
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                entry = element.getSubstitutionFromInnerTransformationToFormulaInS(Me.MathKernel)
            Else
                entry = ""
            End If
            If result.Length = 0 Then result = entry Else If entry.Length > 0 Then result += ", " & entry
        Next
        Return result
    End Function

    ''' <summary>
    ''' Rules from inner variables to values, gathered only from inputs and blocks that have
    ''' KeepVariable set, joined with commas.
    ''' </summary>
    Public Function createSubstitutionsToFormulaValuesInT() As String
        Dim result As String = ""
        Dim entry As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            entry = ""
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                If input.KeepVariable Then
                    entry = input.getSubstitutionFromInnerVariablesToValues()
                End If
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                If element.KeepVariable Then
                    entry = element.getSubstitutionFromInnerVariablesToValues()
                End If
            End If
            If result.Length = 0 Then result = entry Else If entry.Length > 0 Then result += ", " & entry
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same selection as createSubstitutionsToFormulaValuesInT, but the per-element settings are
    ''' joined with line breaks instead of commas.
    ''' </summary>
    Public Function createSettingsToFormulaValuesInT() As String
        Dim result As String = ""
        Dim entry As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            entry = ""
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                If input.KeepVariable Then
                    entry = input.getSettingsFromInnerVariablesToValues()
                End If
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                If element.KeepVariable Then
                    entry = element.getSettingsFromInnerVariablesToValues()
                End If
            End If
            If result.Length = 0 Then result = entry Else If entry.Length > 0 Then result += vbCrLf & entry
        Next
        Return result
    End Function

    ''' <summary>
    ''' Collects each input, output and block rule from inner ID to editor ID into substToID;
    ''' elements of other kinds add nothing.
    ''' </summary>
    Public Sub createSubstitutionsToID()
        Dim result As String = ""
        Dim entry As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            entry = ""
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                entry = input.getSubstitutionFromInnerTransformationIDToID()
            ElseIf TypeOf graph Is RTOutput Then
                Dim output As RTOutput = CType(graph, RTOutput)
                entry = output.getSubstitutionFromInnerTransformationIDToID()
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                entry = element.getSubstitutionFromInnerTransformationIDToID()
            End If
            If result.Length = 0 Then result = entry Else If entry.Length > 0 Then result += ", " & entry
        Next
        Me.substToID = result
    End Sub

    Public Sub createSubstitutionsToName()
        Dim result As String = ""
        Dim entry As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            entry = ""
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                entry = input.getSubstitutionFromInnerTransformationIDToName()
            ElseIf TypeOf graph Is RTOutput Then
                Dim output As RTOutput = CType(graph, RTOutput)
                entry = output.getSubstitutionFromInnerTransformationIDToName()
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                entry = element.getSubstitutionFromInnerTransformationIDToName()
            End If
            If result.Length = 0 Then result = entry Else If entry.Length > 0 Then result += ", " & entry
        Next
        Me.substToName = result
    End Sub

    ''' <summary>
    ''' Returns, rather than stores, the rules from inner ID to transfer-function ID over inputs,
    ''' outputs and blocks.
    ''' </summary>
    Public Function createSubstitutionsToTransferFunctionID() As String
        Dim result As String = ""
        Dim entry As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            entry = ""
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                entry = input.getSubstitutionFromInnerTransformationIDToTransferFunctionID()
            ElseIf TypeOf graph Is RTOutput Then
                Dim output As RTOutput = CType(graph, RTOutput)
                entry = output.getSubstitutionFromInnerTransformationIDToTransferFunctionID()
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                entry = element.getSubstitutionFromInnerTransformationIDToTransferFunctionID()
            End If
            If result.Length = 0 Then result = entry Else If entry.Length > 0 Then result += ", " & entry
        Next
        Return result
    End Function

    ''' <summary>
    ''' Comma list of inner variable names from inputs and blocks. Trim makes blank entries count as
    ''' empty, so they are dropped; the names are declared real before each ILT.
    ''' </summary>
    Public Function createListOfInnerVariables() As String
        Dim result As String = ""
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            Dim inner As String = ""
            If TypeOf graph Is RTInput Then
                Dim input As RTInput = CType(graph, RTInput)
                inner = input.getListOfInnerVariables()
            ElseIf TypeOf graph Is RTElement Then
                Dim element As RTElement = CType(graph, RTElement)
                inner = element.getListOfInnerVariables()
            End If
            If result.Trim().Length = 0 Then result = inner Else If inner.Trim().Length > 0 Then result += "," & inner
        Next
        Return result
    End Function

    ''' <summary>
    ''' Substitutes formulas in s into the response, into each input transfer function times its
    ''' input, into each input, into the quasi input and into both loop transfer functions, then
    ''' runs ILT on the first four kinds. It reads results of every earlier evaluate step, so it
    ''' must come after them.
    ''' </summary>
    Public Sub evaluateFunctionsInSandT()
        Dim concaterate As String = Me.createSubstitutionsToFormulaInS()
        Dim theString As String = ""
        Dim output As String = ""
        Dim logical As String = ""

        ' antwortFunctionInS
        output = "" & Me.outputFunction & " /. {" & concaterate & "}"
        Me.pushSimulatorProgress("Antwortfunktion im Bildbereich")
        ' The rules are applied twice, once inside output and again here, so a formula inserted by
        ' the first pass that still contains an inner ID is replaced on the second.
        theString = "Simplify[" & output & " /. {" & concaterate & "}]"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            Me.outputFunctionInS = CStr(.Result)
        End With
        If _debug Then Console.Out.WriteLine(Me.outputFunctionInS)

        ' antwortFunctinInT
        Me.pushSimulatorProgress("Antwortfunktion im Zeitbereich")
        ' Symbols declared real under Assuming always start with t; inner variables K and T give
        ' "t,K,T".
        Dim listOfInnerVariables As String = Me.createListOfInnerVariables()
        logical = "t"
        If listOfInnerVariables.Length > 0 Then logical += "," + listOfInnerVariables
        ' Each ILT request starts with a Get of the package, in the same string and separated by a
        ' line break, so the package is loaded in the kernel before ILT is evaluated.
        theString = "Get[""" + Me.PackageName + """" + ",Path->{" + """" + Me.PackagePath + """" + "}" + "]" + vbCrLf
        ' Assumes t >= 0 and all listed symbols real, then calls ILT on the s form with variables
        ' s and t.
        theString = theString + "Assuming[Element[{" & logical & "},Reals] && t>=0" & ",ILT[" & Me.outputFunctionInS & ",s,t]]"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            Me.outputFunctionInT = CStr(.Result)
        End With
        If _debug Then Console.Out.WriteLine(outputFunctionInT)

        ' Größenübertragungsfunktionen
        Dim kIS As String = ""
        Dim kTS As String = ""
        Dim unityName As String = ""
        Dim sDisturbanceTransferFunctions As ArrayList = New ArrayList(Me.disturbanceTransferFunctions.Keys)
        For Each XY As String In sDisturbanceTransferFunctions
            ' Multiplies the transfer function by the input symbol, as in "(G/(1 + G)) z", so the
            ' rules also insert that input's own formula in s.
            kIS = "(" & CStr(Me.disturbanceTransferFunctions(XY)) & ") " & XY
            ' The editor ID is used only for progress text; it relies on the dictionary filled by
            ' eveluateDisturbanceTransferFunctions.
            unityName = CStr(dictionaryFromInnerTransformationIDToID(XY))
            kTS = ""
            Me.pushSimulatorProgress("Größenübertragungsfunktion " & unityName & " im Bildbereich")
            theString = "Simplify[" & kIS & " /. {" & concaterate & "}]"
            With MathKernel
                .ResultFormat = MathKernel.ResultFormatType.OutputForm
                .Compute(theString)
                kTS = CStr(.Result)
            End With
            ' Add throws if XY is already present, so the InS and InT tables must be empty on
            ' entry.
            disturbanceTransferFunctionsInS.Add(XY, kTS)
            Me.pushSimulatorProgress("Größenübertragungsfunktion " & unityName & " im Zeitbereich")
            theString = "Get[""" + Me.PackageName + """" + ",Path->{" + """" + Me.PackagePath + """" + "}" + "]" + vbCrLf
            theString = theString + "Assuming[Element[{" & logical & "},Reals] && t>=0" & ",ILT[" & kTS & ",s,t]]"
            With MathKernel
                .ResultFormat = MathKernel.ResultFormatType.OutputForm
                .Compute(theString)
                kTS = CStr(.Result)
            End With
            disturbanceTransferFunctionsInT.Add(XY, kTS)
        Next

        ' Eingangsmatrix (ohne Führungsgröße)
        For Each XY As String In sDisturbanceTransferFunctions
            ' A second pass over the same keys handles the inputs on their own, without any
            ' transfer function.
            Dim inputFunction As String = ""
            Dim unity As String = ""
            Dim unityFunction As String = ""
            inputFunction = CStr(inputFunctions(XY))
            unity = CStr(dictionaryFromInnerTransformationIDToID(XY))
            unityFunction = ""
            Me.pushSimulatorProgress("Größe " & unity & " im Bildbereich")
            theString = "Simplify[" & inputFunction & " /. {" & concaterate & "}]"
            With MathKernel
                .ResultFormat = MathKernel.ResultFormatType.OutputForm
                .Compute(theString)
                unityFunction = CStr(.Result)
            End With
            inputFunctionsInS.Add(XY, unityFunction)
            Me.pushSimulatorProgress("Größe " & unity & " im Zeitbereich")
            theString = "Get[""" + Me.PackageName + """" + ",Path->{" + """" + Me.PackagePath + """" + "}" + "]" + vbCrLf
            theString = theString + "Assuming[Element[{" & logical & "},Reals] && t>=0" & ",ILT[" & unityFunction & ",s,t]]"
            With MathKernel
                .ResultFormat = MathKernel.ResultFormatType.OutputForm
                .Compute(theString)
                unityFunction = CStr(.Result)
            End With
            inputFunctionsInT.Add(XY, unityFunction)
        Next

        ' QuasiInput function (Führungsgröße)
        Dim quasiInputFunc As String = Me.quasiInputFunction
        ' quasiInputFunction is a signed sum such as " + w - z"; the leading plus parses as a
        ' unary plus, and the substitution turns each term into its input's formula.
        Me.pushSimulatorProgress("Quasiführungsgröße im Bildbereich")
        theString = "Simplify[" & quasiInputFunc & " /. {" & concaterate & "}]"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            Me.quasiInputFunctionInS = CStr(.Result)
        End With
        Me.pushSimulatorProgress("Quasiführungsgröße im Zeitbereich")
        theString = "Get[""" + Me.PackageName + """" + ",Path->{" + """" + Me.PackagePath + """" + "}" + "]" + vbCrLf
        theString = theString + "Assuming[Element[{" & logical & "},Reals] && t>=0" & ",ILT[" & Me.quasiInputFunctionInS & ",s,t]]"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            Me.quasiInputFunctionInT = CStr(.Result)
        End With

        ' open loop transfer function openLoopTransferFunctionInS
        theString = Me.openLoopTransferFunction & " /. {" & concaterate & "}"
        ' The loop transfer functions get the substitution without Simplify and without ILT;
        ' evaluateNyquist later overwrites openLoopTransferFunctionInS with a simplified form.
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            Me.openLoopTransferFunctionInS = CStr(.Result)
        End With

        ' closed loop transfer function closedLoopTransferFunctionInS
        theString = Me.closedLoopTransferFunction & " /. {" & concaterate & "}"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            Me.closedLoopTransferFunctionInS = CStr(.Result)
        End With
    End Sub

    ''' <summary>
    ''' Substitutes formulas in s into Fo and simplifies the result, then replaces s with I*Omega to
    ''' get the frequency response expression. Omega stays a free symbol in the stored text.
    ''' </summary>
    Public Sub evaluateNyquist()
        Dim theString As String = ""
        Dim equationToEvaluate As String = ""
        Dim substitutions As String = Me.createSubstitutionsToFormulaInS()

        equationToEvaluate = Me.openLoopTransferFunction & " /. { " & substitutions & " }"
        theString = "Simplify[" & equationToEvaluate & "]"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            Me.openLoopTransferFunctionInS = CStr(.Result)
        End With

        ' nyquist evaluation
        theString = Me.openLoopTransferFunctionInS & " /. { s -> (\[ImaginaryI]*Omega)}"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
        End With
        ' Result is read after the With block, from the same kernel, so it still holds the output
        ' of this Compute.
        Me.nyquistFunction = CStr(MathKernel.Result)

        ' Reset to -1 on every run.
        Me.nyquistCriticalPoint = "-1"
    End Sub

    Public Sub evaluateBode()
    End Sub

    ''' <summary>
    ''' Defines RationalExpressionQ in the kernel, which tests whether the numerator and denominator
    ''' of Together[f] are polynomials in x, then applies it to the open-loop function in s with s
    ''' as the variable.
    ''' </summary>
    Public Sub evaluateRootLocus()
        ' Cleared first, so a failed Compute or parse leaves it False.
        Me.isValidRootLocus = False

        Dim theString As String = ""
        Dim listOfInnerVariables As String = Me.createListOfInnerVariables()

        theString = "RationalExpressionQ[f_, x_] := With[{f1 = Together[f]}, PolynomialQ[Numerator[f1], x] && PolynomialQ[Denominator[f1], x]];" + vbCrLf
        theString = theString + "RationalExpressionQ[" + Me.openLoopTransferFunctionInS + ",s]"
        With MathKernel
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(theString)
            ' Boolean.Parse accepts the kernel's True or False text. Any other result throws,
            ' which startCalculations catches, marking the whole run invalid.
            isValidRootLocus = Boolean.Parse(CType(.Result, String))
        End With
    End Sub

    ''' <summary>
    ''' Runs the full chain for the current diagram with the given package file and folder, sizing
    ''' the progress bar first. An exception anywhere in the chain is logged and leaves isValid
    ''' False, while fields already filled keep their partial values.
    ''' </summary>
    Public Sub startCalculations(ByVal packName As String, ByVal packPath As String)
        PackageName = packName
        PackagePath = packPath
        Dim numberOfInputs As Integer = 0
        For Each graph As GraphicElement In RTEditor.doc.PaintJobs
            If TypeOf graph Is RTInput Then
                numberOfInputs += 1
            End If
        Next
        ' For n inputs, the pushes after the first number 11 + 6n: three before the per-input
        ' tables, two per input in eveluateDisturbanceTransferFunctions, one for the quasi input,
        ' four plus four per input in evaluateFunctionsInSandT, and three at the end. With two
        ' inputs, Steps is 24 and the last push reaches step 23.
        Dim steps As Integer = 12 + numberOfInputs * 6
        ' Unlike the push helpers, this line needs a progress form to be present, and it runs
        ' before the Try.
        Me.SimulatorProgress.Steps = steps

        Try

            Me.pushSimulatorProgress("Gleichung", 0)

            ' The closed-loop pass comes first because it numbers the elements, sets outputID and
            ' fills eliminations, all of which the open-loop pass and both solves reuse.
            Me.transformIntoClosedLoopEquations()
            Me.transformIntoOpenLoopEquations()

            Me.pushSimulatorProgress("Antwortfunktion")
            Me.evaluateOutputFunction(True)
            Me.evaluateOutputFunction(False)
            ' Must come before eveluateDisturbanceTransferFunctions, whose Collect call uses
            ' inputCollection.
            Me.createInnerTransitionIDsForInputCollecting()

            Me.pushSimulatorProgress("ÜFkt. d. geschlossenen Regelkreises")
            Me.evaluateClosedLoopTransferFunction()

            Me.pushSimulatorProgress("ÜFkt. d. offenen Regelkreises")
            Me.evaluateOpenLoopTransferFunction()

            Me.eveluateDisturbanceTransferFunctions()

            Me.pushSimulatorProgress("Quasiführungsgröße w*")
            ' Needs the per-input transfer functions and inputID, so it follows the previous step.
            Me.evaluateQuasiInputFunction()

            ' always evaluate function and transfer function and ilt
            Me.evaluateFunctionsInSandT()

            Me.pushSimulatorProgress("Ortskurve")
            Me.evaluateNyquist()

            Me.pushSimulatorProgress("Bode-Diagramm")
            Me.evaluateBode()

            Me.pushSimulatorProgress("Wurzelortkurve")
            Me.evaluateRootLocus()

            ' Reached only when no step threw.
            isValid = True

        Catch exc As Exception
            isValid = False
            Console.Out.WriteLine(exc.ToString())
            Console.Out.WriteLine(exc.StackTrace)
        End Try
        ' The form is closed whether the run succeeded or failed, because this runs after the Try,
        ' and on the thread that shows it.
        If Me.SimulatorProgress Is Nothing Then Return
        ' The run may be on another thread; BeginInvoke queues the close on the form's own thread
        ' without waiting for it.
        If Me.SimulatorProgress.InvokeRequired Then
            Me.SimulatorProgress.BeginInvoke(New MethodInvoker(AddressOf Me.SimulatorProgress.Close))
        Else
            Me.SimulatorProgress.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads stored results when the reader is positioned on an equations element, dispatching on
    ''' each element name until the closing equations tag. isValid starts True and is cleared by any
    ''' missing attribute; an element absent altogether leaves it unchanged.
    ''' </summary>
    Public Sub loadXML(ByVal reader As System.Xml.XmlTextReader) Implements XMLDataStorage.loadXML
        If reader.Name.Equals("equations") Then
            Me.isValid = True
            ' IsStartElement first moves to content, so the loop stops on the equations end tag,
            ' where the name matches but no start element follows.
            While (Not reader.Name.Equals("equations") OrElse reader.IsStartElement())
                If reader.Name.Equals("responseFunction") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        Me.outputFunction = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                    If reader.GetAttribute("valueInS") IsNot Nothing Then
                        Me.outputFunctionInS = reader.GetAttribute("valueInS")
                    Else
                        isValid = False
                    End If
                    If reader.GetAttribute("valueInT") IsNot Nothing Then
                        Me.outputFunctionInT = reader.GetAttribute("valueInT")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("nyquistFunction") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        Me.nyquistFunction = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("nyquistCriticalPoint") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        Me.nyquistCriticalPoint = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("openLoopTransferFunctionInS") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        Me.openLoopTransferFunctionInS = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("openLoopTransferFunction") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        Me.openLoopTransferFunction = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("closedLoopTransferFunctionInS") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        Me.closedLoopTransferFunctionInS = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("closedLoopTransferFunction") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        Me.closedLoopTransferFunction = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("inputFunctions") Then
                    ' Walks the children of inputFunctions up to its end tag; an empty
                    ' <inputFunctions/> fails the condition at once, so no entries are read.
                    While (Not reader.Name.Equals("inputFunctions") OrElse ((reader.IsStartElement AndAlso Not reader.IsEmptyElement)))
                        If reader.Name.Equals("inputFunction") Then
                            Dim key As String = ""
                            ' KEY
                            If reader.GetAttribute("key") IsNot Nothing Then
                                key = reader.GetAttribute("key")
                                If reader.GetAttribute("input") IsNot Nothing Then
                                    ' INPUT FUNCTION
                                    Dim input As String = reader.GetAttribute("input")
                                    ' Each table is filled with Add, so a key repeated in the
                                    ' file, or already present from an earlier run, throws an
                                    ' ArgumentException.
                                    inputFunctions.Add(key, input)
                                Else
                                    isValid = False
                                End If
                                If reader.GetAttribute("inputInS") IsNot Nothing Then
                                    ' INPUT FUNCTION IN S
                                    Dim inputInS As String = reader.GetAttribute("inputInS")
                                    inputFunctionsInS.Add(key, inputInS)
                                Else
                                    isValid = False
                                End If
                                If reader.GetAttribute("inputInT") IsNot Nothing Then
                                    ' INPUT FUNCTION IN T
                                    Dim inputInT As String = reader.GetAttribute("inputInT")
                                    inputFunctionsInT.Add(key, inputInT)
                                Else
                                    isValid = False
                                End If
                                If reader.GetAttribute("inpTransferFunc") IsNot Nothing Then
                                    ' INPUT TRANSFERFUNCTION
                                    Dim inpTransferFunc As String = reader.GetAttribute("inpTransferFunc")
                                    disturbanceTransferFunctions.Add(key, inpTransferFunc)
                                Else
                                    isValid = False
                                End If
                                If reader.GetAttribute("inpTransferFuncInS") IsNot Nothing Then
                                    ' INPUT TRANSFERFUNCTION IN S
                                    Dim inpTransferFuncInS As String = reader.GetAttribute("inpTransferFuncInS")
                                    disturbanceTransferFunctionsInS.Add(key, inpTransferFuncInS)
                                Else
                                    isValid = False
                                End If
                                If reader.GetAttribute("inpTransferFuncInT") IsNot Nothing Then
                                    ' INPUT TRANSFERFUNCTION IN T
                                    Dim inpTransferFuncInT As String = reader.GetAttribute("inpTransferFuncInT")
                                    disturbanceTransferFunctionsInT.Add(key, inpTransferFuncInT)
                                Else
                                    isValid = False
                                End If
                            Else
                                isValid = False
                            End If
                        End If
                        ' Advances inside the container; the outer Read then steps past its end
                        ' tag.
                        reader.Read()
                    End While
                ElseIf reader.Name.Equals("quasiInputFunction") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        ' QASIINPUT FUNCTION
                        Me.quasiInputFunction = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                    If reader.GetAttribute("valueInS") IsNot Nothing Then
                        ' QASIINPUT FUNCTION IN S
                        Me.quasiInputFunctionInS = reader.GetAttribute("valueInS")
                    Else
                        isValid = False
                    End If
                    If reader.GetAttribute("valueInT") IsNot Nothing Then
                        ' QASIINPUT FUNCTION IN T
                        Me.quasiInputFunctionInT = reader.GetAttribute("valueInT")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("equationsClosedLoop") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        equationsClosedLoop = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("equationsOpenLoop") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        equationsOpenLoop = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("eliminations") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        eliminations = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("inputCollection") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        inputCollection = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("substToID") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        substToID = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                ElseIf reader.Name.Equals("substToName") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        substToName = reader.GetAttribute("value")
                    Else
                        isValid = False
                    End If
                    ' dictionaries
                ElseIf reader.Name.Equals("dictionaryIDToInnerTransformationID") Then
                    ' Same container walk as for inputFunctions, reading key and value pairs from
                    ' each entry element.
                    While (Not reader.Name.Equals("dictionaryIDToInnerTransformationID") OrElse ((reader.IsStartElement AndAlso Not reader.IsEmptyElement)))
                        If reader.Name.Equals("entry") Then
                            If reader.GetAttribute("key") IsNot Nothing Then
                                Dim key As String = reader.GetAttribute("key")
                                If reader.GetAttribute("value") IsNot Nothing Then
                                    Me.dictionaryFromIDToInnerTransformationID.Add(key, reader.GetAttribute("value"))
                                Else
                                    isValid = False
                                End If
                            Else
                                Me.isValid = False
                            End If
                        End If
                        reader.Read()
                    End While
                ElseIf reader.Name.Equals("dictionaryInnerTransformationIDToID") Then
                    While (Not reader.Name.Equals("dictionaryInnerTransformationIDToID") OrElse ((reader.IsStartElement AndAlso Not reader.IsEmptyElement)))
                        If reader.Name.Equals("entry") Then
                            If reader.GetAttribute("key") IsNot Nothing Then
                                Dim key As String = reader.GetAttribute("key")
                                If reader.GetAttribute("value") IsNot Nothing Then
                                    Me.dictionaryFromInnerTransformationIDToID.Add(key, reader.GetAttribute("value"))
                                Else
                                    isValid = False
                                End If
                            Else
                                Me.isValid = False
                            End If
                        End If
                        reader.Read()
                    End While
                ElseIf reader.Name.Equals("isValidRootLocus") Then
                    If reader.GetAttribute("value") IsNot Nothing Then
                        ' Boolean.Parse reads the True or False text that saveXML wrote with
                        ' ToString; any other text throws here.
                        isValidRootLocus = Boolean.Parse(reader.GetAttribute("value"))
                    Else
                        isValid = False
                    End If
                End If
                reader.Read()
            End While
        End If
    End Sub
    ''' <summary>
    ''' Writes all stored results as one equations element whose children carry their values in
    ''' attributes, using the element names that loadXML dispatches on. Element order does not
    ''' matter when loading, and isValid is not written because loadXML derives it.
    ''' </summary>
    Public Sub saveXML(ByVal writer As System.Xml.XmlTextWriter) Implements XMLDataStorage.saveXML
            ' equations
            writer.WriteStartElement("equations")
            ' response function
            writer.WriteStartElement("responseFunction")
            ' The attribute names value, valueInS and valueInT must match the ones loadXML looks
            ' up.
            writer.WriteAttributeString("value", Me.outputFunction)
            writer.WriteAttributeString("valueInS", Me.outputFunctionInS)
            writer.WriteAttributeString("valueInT", Me.outputFunctionInT)
            writer.WriteEndElement()

            ' open loop transfer function
            writer.WriteStartElement("openLoopTransferFunction")
            writer.WriteAttributeString("value", Me.openLoopTransferFunction)
            writer.WriteEndElement()

            ' open loop transfer function in s
            writer.WriteStartElement("openLoopTransferFunctionInS")
            writer.WriteAttributeString("value", Me.openLoopTransferFunctionInS)
            writer.WriteEndElement()

            ' closed loop transfer function
        writer.WriteStartElement("closedLoopTransferFunction")
        writer.WriteAttributeString("value", Me.closedLoopTransferFunction)
            writer.WriteEndElement()

            ' closed loop transfer function in s
            writer.WriteStartElement("closedLoopTransferFunctionInS")
            writer.WriteAttributeString("value", Me.closedLoopTransferFunctionInS)
            writer.WriteEndElement()

            ' nyquist function
            writer.WriteStartElement("nyquistFunction")
        writer.WriteAttributeString("value", Me.nyquistFunction)
            writer.WriteEndElement()

            ' nyquist critical point
            writer.WriteStartElement("nyquistCriticalPoint")
            writer.WriteAttributeString("value", Me.nyquistCriticalPoint)
            writer.WriteEndElement()

            writer.WriteStartElement("inputFunctions")
            Dim XY As String
            ' Writes one inputFunction element per key of inputFunctions and looks up the other
            ' five tables by that same key, so all six tables are expected to share their keys.
            Dim sDisturbanceTransferFunctions As ArrayList = New ArrayList(Me.inputFunctions.Keys)
            For Each XY In sDisturbanceTransferFunctions
                writer.WriteStartElement("inputFunction")
                writer.WriteAttributeString("key", XY)
                ' INPUT FUNCTION
                writer.WriteAttributeString("input", CType(Me.inputFunctions(XY), String))
                ' INPUT FUNCTION IN S
                writer.WriteAttributeString("inputInS", CType(Me.inputFunctionsInS(XY), String))
                ' INPUT FUNCTION IN T
                writer.WriteAttributeString("inputInT", CType(Me.inputFunctionsInT(XY), String))
                ' INPUT TRANSFER FUNCTION 
                writer.WriteAttributeString("inpTransferFunc", CType(Me.disturbanceTransferFunctions(XY), String))
                ' INPUT TRANSFER FUNCTION IN S
                writer.WriteAttributeString("inpTransferFuncInS", CType(Me.disturbanceTransferFunctionsInS(XY), String))
                ' INPUT TRANSFER FUNCTION IN T
                writer.WriteAttributeString("inpTransferFuncInT", CType(Me.disturbanceTransferFunctionsInT(XY), String))
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()

            ' quasiinput function
        writer.WriteStartElement("quasiInputFunction")
        writer.WriteAttributeString("value", Me.quasiInputFunction)
        writer.WriteAttributeString("valueInS", Me.quasiInputFunctionInS)
        writer.WriteAttributeString("valueInT", Me.quasiInputFunctionInT)
        writer.WriteEndElement()

            ' other facts
            ' equationsClosedLoop
            writer.WriteStartElement("equationsClosedLoop")
            writer.WriteAttributeString("value", Me.equationsClosedLoop)
            writer.WriteEndElement()
            ' equationsOpenLoop
            writer.WriteStartElement("equationsOpenLoop")
            writer.WriteAttributeString("value", Me.equationsOpenLoop)
            writer.WriteEndElement()
            ' eliminations
            writer.WriteStartElement("eliminations")
            writer.WriteAttributeString("value", Me.eliminations)
            writer.WriteEndElement()
            ' inputCollection
            writer.WriteStartElement("inputCollection")
            writer.WriteAttributeString("value", Me.inputCollection)
            writer.WriteEndElement()
            ' substToID
            writer.WriteStartElement("substToID")
            writer.WriteAttributeString("value", Me.substToID)
            writer.WriteEndElement()
            ' substToName
            writer.WriteStartElement("substToName")
            writer.WriteAttributeString("value", Me.substToName)
            writer.WriteEndElement()

            ' dictionaryIDToInnerTransformationID
            writer.WriteStartElement("dictionaryIDToInnerTransformationID")
            Dim key As String
        ' Hashtable key order is not defined, so the entry order in the file can differ between
        ' saves of equal data.
        sDisturbanceTransferFunctions = New ArrayList(Me.dictionaryFromIDToInnerTransformationID.Keys)
            For Each key In sDisturbanceTransferFunctions
                writer.WriteStartElement("entry")
                writer.WriteAttributeString("key", key)
            writer.WriteAttributeString("value", CType(Me.dictionaryFromIDToInnerTransformationID(key), String))
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()

            ' dictionaryInnerTransformationIDToID
            writer.WriteStartElement("dictionaryInnerTransformationIDToID")
        sDisturbanceTransferFunctions = New ArrayList(Me.dictionaryFromInnerTransformationIDToID.Keys)
            For Each key In sDisturbanceTransferFunctions
                writer.WriteStartElement("entry")
                writer.WriteAttributeString("key", key)
            writer.WriteAttributeString("value", CType(Me.dictionaryFromInnerTransformationIDToID(key), String))
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()

            'isValidRootLocus (zeitsparen)
            writer.WriteStartElement("isValidRootLocus")
            ' ToString gives True or False, the form that Boolean.Parse expects on load.
            writer.WriteAttributeString("value", Me.isValidRootLocus.ToString())
            writer.WriteEndElement()

            ' Closes the equations element opened at the start.
            writer.WriteEndElement()
    End Sub
End Class
