' Implements a round signal-source element for a block diagram. The chosen signal kind selects a
' transfer-function formula from RTFormulaBase that has up to five numeric parameters, a, b, c, d
' and k. Two parallel sets of property entries mirror the same state: one for the editor panel and
' one, prefixed Rt, for the simulator. Setters and change handlers push each new value into both
' sets and into cached text lines drawn around the shape. Changing InputSignal calls setFormula,
' which rebuilds the parameter entries through setVariableProperties and then the info image. The
' element is saved as XML attributes, restored by loadXMLAttributes and then postLoadingXML, and
' builds Mathematica rule strings keyed by TransformationIDNumber for evaluation on a Wolfram
' kernel.
Imports System.Xml
Imports GraphicEditorLibIII

'##############################################################################################
'######################################    RTInput    #########################################
'##############################################################################################

Public Class RTInput
	Inherits BaseElementConnectable

	'Event definitions.
	Public Event KeepVariableChanged(ByVal sender As RTInput, ByVal e As EventArgs)
	''' <summary>
	''' Raised by the InputSignal setter only when the value really changes, right after
	''' OnInputSignalChanged. Handlers run before setFormula, so they see the new signal while
	''' Formula still belongs to the previous one.
	''' </summary>
	Public Event InputSignalChanged(ByVal sender As RTInput, ByVal e As EventArgs)
	''' <summary>
	''' Raised by the InputType setter only on a real change, after OnInputTypeChanged and before
	''' the two type entries are updated.
	''' </summary>
	Public Event InputTypeChanged(ByVal sender As RTInput, ByVal e As EventArgs)


#Region "attributes"

	''' <summary>
	''' Delays hiding the connection points after a drag leaves or ends. createAll sets its interval
	''' to 1000 ms, and the Tick handler stops it on its first tick, so each Start hides the points
	''' at most once. DragEnter stops it again, which cancels a pending hide.
	''' </summary>
	Protected WithEvents connectionPointTimer As New Timer

	'connection points
	Friend topCP As RTConnectionPoint
	''' <summary>
	''' Together with topCP above, these cache the four edge connection points. initializeComponents
	''' fills them for a new element and attachConnectionPoints fills them after loading or cloning.
	''' The Resize handler moves them, and Dispose sets them to Nothing.
	''' </summary>
	Friend leftCP As RTConnectionPoint
	Friend rightCP As RTConnectionPoint
	Friend bottomCP As RTConnectionPoint

	''' <summary>
	''' Defaults to a reference input. Its numeric value is used as an index into the type list
	''' items, so the list order must follow the enum.
	''' </summary>
	Friend _InputType As RTInputType = RTInputType.REFERENCE
	''' <summary>
	''' Defaults to no signal. Its numeric value indexes both the signal list items and the
	''' document's InputInfoImages image list.
	''' </summary>
	Friend _InputSignal As RTInputSignal = RTInputSignal.NONE
	''' <summary>
	''' Normally replaced only through setFormula, which also rebuilds the parameter entries to
	''' match the new formula's variables.
	''' </summary>
	Friend _formula As RTFormula
	''' <summary>
	''' All parameters start at 1, the same starting value the editor and RT entries get in
	''' createProperties and createRtProperties. A parameter is shown, saved and substituted only
	''' while the current formula contains a variable with that lower-case name.
	''' </summary>
	Friend _variableA As Double = 1
	Friend _variableB As Double = 1
	Friend _variableC As Double = 1
	Friend _variableD As Double = 1
	Friend _variableK As Double = 1
	Friend _simulator As SimulatorForm
	''' <summary>
	''' Starts False, but createAll assigns True, so the setter treats that first assignment as a
	''' change and raises KeepVariableChanged during construction.
	''' </summary>
	Friend _keepVariable As Boolean
	''' <summary>
	''' Backing field for PropertyCategoryInput. setVariableProperties does nothing while it is
	''' Nothing.
	''' </summary>
	Friend _propertyCatInput As PropertyCategoryControl
	''' <summary>
	''' Where the ID, the name and the parameter values are drawn. Each numeric value is used as an
	''' index into the Nein/Oben/Unten/Links/Rechts list items, and each is written to XML as an
	''' integer.
	''' </summary>
	Friend _showID As TextAlignment
	Friend _showName As TextAlignment
	Friend _showValues As TextAlignment

	''' <summary>
	''' Categories shown on the simulator side. createRtProperties fills it, and the Count &gt; 0
	''' checks elsewhere use it to tell whether that has happened yet.
	''' </summary>
	Friend _rtProperties As ArrayList
	Friend _rtCatAllgemein As PropertyCategoryControl
	Friend _rtCatInput As PropertyCategoryControl

	''' <summary>
	''' Last known Dimension and slider position of each RT parameter entry. The RT change handlers
	''' and updateRTEntryPropertyVariables copy them from the entries, and
	''' updateRTPropertyNumericValues copies them back after loading or cloning. This lets these
	''' settings survive save, load and copy.
	''' </summary>
	Friend _rtEntryDimensionVariableA As Integer = 0 
	Friend _rtEntryDimensionVariableB As Integer  = 0
	Friend _rtEntryDimensionVariableC As Integer  = 0
	Friend _rtEntryDimensionVariableD As Integer  = 0
	Friend _rtEntryDimensionVariableK As Integer  = 0
	Friend _rtEntrySliderValueVariableA As Integer  = 0
	Friend _rtEntrySliderValueVariableB As Integer  = 0
	Friend _rtEntrySliderValueVariableC As Integer  = 0
	Friend _rtEntrySliderValueVariableD As Integer  = 0
	Friend _rtEntrySliderValueVariableK As Integer  = 0

	''' <summary>
	''' Cached lines drawn above, below, left and right of the shape. Each starts as one empty
	''' string, so painting before the first updateInfoStrings shows nothing. updateInfoStrings
	''' always leaves at least one element, because splitting an empty string yields a single empty
	''' piece.
	''' </summary>
	Friend _topStrings() As String = {""}
	Friend _bottomStrings() As String = {""}
	Friend _leftStrings() As String = {""}
	Friend _rightStrings() As String = {""}

	''' <summary>
	''' Suffix that tells this element's inner variables and disturbance symbol apart from those of
	''' other elements in the rule strings. It is saved to XML and copied by CloneDataImpl.
	''' </summary>
	Friend _transformationIDNumber As Integer = 0

#End Region


#Region "constructor"

	''' <summary>
	''' Parameterless construction runs the base constructor first, then the same setup as the
	''' document constructor.
	''' </summary>
	Public Sub New()
		MyBase.New()
		createAll()
	End Sub
	''' <summary>
	''' This constructor has to be used by the application. Otherwise, the 
	''' serializer cannot create a new instance.
	''' </summary>
	''' <param name="doc">The document.</param>
	Public Sub New(ByVal doc As GraphicDocument)
		' The base class is initialised with the document before createAll runs, so createAll and
		' the setters it calls can already reach Me.Document.
		MyBase.New(doc)
		createAll()
	End Sub

#End Region


	''' <summary>
	''' Setup shared by both constructors. setFormula runs while InputSignal is still NONE, so the
	''' element starts with the no-signal formula. If the input category does not exist yet,
	''' setVariableProperties returns without building any entries.
	''' </summary>
	Public Sub createAll()
		setFormula()
		' Because _keepVariable starts False, this assignment counts as a change. It fires the
		' KeepVariable hook and event and updates whichever entries already exist.
		KeepVariable = True

		' One-second delay before the connection points are hidden again after a drag.
		connectionPointTimer.Interval = 1000

		'set initial settings for element
		Me.Size = New Drawing.Size(40, 40)
		Me.ForeColor = Color.Black
		Me.SelectedForeColor = Color.Black
		Me.HoverForeColor = Color.Black
		Me.BackColor = Color.White
		Me.SelectedBackColor = Color.Yellow
		Me.HoverBackColor = Color.Yellow
		' The size is fixed at 40 by 40 and resizing is switched off. The Resize handler still
		' keeps the connection points on the edges if the size is set in code.
		Me.Resizable = False
		Me.Font = New Font("Arial", 10, FontStyle.Regular)
		'set properties default values
		_showID = TextAlignment.Bottom
		_showName = TextAlignment.Bottom
		_showValues = TextAlignment.None
		' If the show lists already exist, they are synced by using each alignment's numeric value
		' as the item index. The order Nein, Oben, Unten, Links, Rechts in createProperties must
		' therefore match TextAlignment.
		If Not PropertyListEntryShowID Is Nothing Then PropertyListEntryShowID.Value = PropertyListEntryShowID.ListProperty.Items(_showID)
		If Not PropertyListEntryShowName Is Nothing Then PropertyListEntryShowName.Value = PropertyListEntryShowName.ListProperty.Items(_showName)
		If Not PropertyListEntryShowValues Is Nothing Then PropertyListEntryShowValues.Value = PropertyListEntryShowValues.ListProperty.Items(_showValues)
	End Sub

	Public Sub initializeComponents()
		'create a connection point at the top of the element
		Dim cp = New RTConnectionPoint(Me.Document)
		cp.MidPoint = New Point(Me.Width / 2, 0)
		cp.Visible = False
		Me.GraphicElements.Add(cp)
		Me.topCP = cp

		'create a connection point at the left of the element
		cp = New RTConnectionPoint(Me.Document)
		cp.MidPoint = New Point(0, Me.Height / 2)
		cp.Visible = False
		Me.GraphicElements.Add(cp)
		Me.leftCP = cp

		'create a connection point at the right of the element
		cp = New RTConnectionPoint(Me.Document)
		cp.MidPoint = New Point(Me.Width, Me.Height / 2)
		cp.Visible = False
		Me.GraphicElements.Add(cp)
		Me.rightCP = cp

		'create a connection point at the bottom of the element
		cp = New RTConnectionPoint(Me.Document)
		cp.MidPoint = New Point(Me.Width / 2, Me.Height)
		cp.Visible = False
		Me.GraphicElements.Add(cp)
		Me.bottomCP = cp
	End Sub

	''' <summary>
	''' Rebinds the four connection-point fields by position in ConnectionPoints. It assumes the
	''' order top, left, right, bottom in which initializeComponents adds them. With fewer than four
	''' points, the fields keep whatever they held before.
	''' </summary>
	Friend Sub attachConnectionPoints()
		If Me.ConnectionPoints.Count >= 4 Then
			Me.topCP = CType(Me.ConnectionPoints(0), RTConnectionPoint)
			Me.leftCP = CType(Me.ConnectionPoints(1), RTConnectionPoint)
			Me.rightCP = CType(Me.ConnectionPoints(2), RTConnectionPoint)
			Me.bottomCP = CType(Me.ConnectionPoints(3), RTConnectionPoint)
		End If
	End Sub

	''' <summary>
	''' Deletes all relations of this element to other elements.
	''' </summary>
    Public Overrides Sub Dispose()
		' Drops this element's own references to its connection points before the base class tears
		' down its relations. Code that uses these fields afterwards must expect Nothing, as the
		' Resize handler does.
		Me.topCP = Nothing
		Me.leftCP = Nothing
		Me.rightCP = Nothing
		Me.bottomCP = Nothing
		MyBase.Dispose()
	End Sub

#Region "properties"

#Region "class"

	''' <summary>
	''' Represents the type of the input.
	''' </summary>
	Public Property InputType() As RTInputType
		Get
			Return _InputType
		End Get
		Set(ByVal Value As RTInputType)
			' The field is stored before the comparison, so the hook and event handlers below
			' already read the new type. Assigning the current value only stores it and does
			' nothing else.
			Dim old As RTInputType = _InputType
			_InputType = Value
			If old <> Value Then
				OnInputTypeChanged(Me, New EventArgs)
				RaiseEvent InputTypeChanged(Me, New EventArgs)

				If Not PropertyListEntryType Is Nothing Then
					' Maps the enum to the German list text, falling back to the reference text
					' for any other value. The same mapping is repeated for the RT entry below. A
					' new input type must also be added there, in _entryType_PropertyChanged and
					' in the list built by createProperties.
					Dim e As String = "Führungsgröße"
					Select Case Value
						Case RTInputType.REFERENCE : e = "Führungsgröße"
						Case RTInputType.DISTURBANCE : e = "Störgröße"
					End Select
					PropertyListEntryType.Value = CObj(e)
				End If
				If Not RtPropertyTextEntryType Is Nothing Then
					Dim e As String = "Führungsgröße"
					Select Case Value
						Case RTInputType.REFERENCE : e = "Führungsgröße"
						Case RTInputType.DISTURBANCE : e = "Störgröße"
					End Select
					RtPropertyTextEntryType.Value = CObj(e)
				End If
			End If
		End Set
	End Property
	''' <summary>
	''' Raises the InputTypeChanged Event.
	''' </summary>
	''' <param name="sender">The RTInput element.</param>
	''' <param name="e">Additional event arguments.</param>
	Public Overridable Sub OnInputTypeChanged(ByVal sender As RTInput, ByVal e As EventArgs)
		'empty, can be overridden by derived classes
	End Sub
	''' <summary>
	''' Represents the type of the signal which is emitted by this input.
	''' </summary>
	Public Property InputSignal() As RTInputSignal
		Get
			Return _InputSignal
		End Get
		Set(ByVal Value As RTInputSignal)
			' Same change-only pattern as InputType, with one difference: on a change, the formula
			' and its parameter entries are also rebuilt at the end.
			Dim old As RTInputSignal = _InputSignal
			_InputSignal = Value
			If old <> Value Then
				OnInputSignalChanged(Me, New EventArgs)
				RaiseEvent InputSignalChanged(Me, New EventArgs)

				If Not PropertyListEntrySignal Is Nothing Then
					' Unbekannt appears only for a value outside the fifteen handled cases. These
					' texts must match exactly the ones _entrySignal_PropertyChanged compares
					' against and the ones createProperties adds, because that handler maps the
					' text back to the enum.
					Dim e As String = "Unbekannt"
					Select Case Value
						Case RTInputSignal.NONE : e = "Kein"
						Case RTInputSignal.IMPULSE : e = "Impuls"
						Case RTInputSignal.JUMP : e = "Sprung"
						Case RTInputSignal.RAMP : e = "Rampe"
						Case RTInputSignal.SINUS : e = "Sinus"
						Case RTInputSignal.COSINUS : e = "Cosinus"
						Case RTInputSignal.IMPULSE2 : e = "Impuls2"
						Case RTInputSignal.JUMP2 : e = "Sprung2"
						Case RTInputSignal.RAMP2 : e = "Rampe2"
						Case RTInputSignal.SINUS2 : e = "Sinus2"
						Case RTInputSignal.COSINUS2 : e = "Cosinus2"
						Case RTInputSignal.RAMP3 : e = "Rampe3"
						Case RTInputSignal.SAW : e = "Sägezahn"
						Case RTInputSignal.TRIANGLE : e = "Dreieck"
						Case RTInputSignal.SQUARE : e = "Rechteck"
					End Select
					PropertyListEntrySignal.Value = CObj(e)
				End If
				If Not RtPropertyTextEntrySignal Is Nothing Then
					Dim e As String = "Unbekannt"
					Select Case Value
						Case RTInputSignal.NONE : e = "Kein"
						Case RTInputSignal.IMPULSE : e = "Impuls"
						Case RTInputSignal.JUMP : e = "Sprung"
						Case RTInputSignal.RAMP : e = "Rampe"
						Case RTInputSignal.SINUS : e = "Sinus"
						Case RTInputSignal.COSINUS : e = "Cosinus"
						Case RTInputSignal.IMPULSE2 : e = "Impuls2"
						Case RTInputSignal.JUMP2 : e = "Sprung2"
						Case RTInputSignal.RAMP2 : e = "Rampe2"
						Case RTInputSignal.SINUS2 : e = "Sinus2"
						Case RTInputSignal.COSINUS2 : e = "Cosinus2"
						Case RTInputSignal.RAMP3 : e = "Rampe3"
						Case RTInputSignal.SAW : e = "Sägezahn"
						Case RTInputSignal.TRIANGLE : e = "Dreieck"
						Case RTInputSignal.SQUARE : e = "Rechteck"
					End Select
					RtPropertyTextEntrySignal.Value = CObj(e)
				End If

				' The formula is rebuilt last, after the events and both signal entries have been
				' updated. setFormula then recreates the parameter entries and the info image for
				' the new signal.
				setFormula()
			End If
		End Set
	End Property
	''' <summary>
	''' Raises the InputSignalChanged Event.
	''' </summary>
	''' <param name="sender">The RTInput element.</param>
	''' <param name="e">Additional event arguments.</param>
	Public Overridable Sub OnInputSignalChanged(ByVal sender As RTInput, ByVal e As EventArgs)
		'empty, can be overridden by derived classes
	End Sub
	''' <summary>
	''' Represents the formula.
	''' </summary>
	Public Property Formula() As RTFormula
		Get
			Return _formula
		End Get
		Set(ByVal Value As RTFormula)
			' A plain assignment. Unlike setFormula, it does not rebuild the parameter entries, so
			' code that sets Formula directly must call setVariableProperties itself.
			_formula = Value
		End Set
	End Property
	''' <summary>
	''' Creates a string, that formulates a substitution of 
	''' inner variable identifiers to variables.
	''' </summary>
	''' <returns>Substitution string.</returns>
	Public Function createSubstitutionFromInnerVariableIDsToVariables() As String
		' Builds a Mathematica rule list that maps positional placeholders to the display symbols
		' of the formula's variables, in VariablesToArray order. For example, variables named a
		' and k give \!\(v\_1\)->\!\(a\), \!\(v\_2\)->\!\(k\). A name not handled below leaves
		' nothing after that rule's arrow. Formula must be set.
		Dim list As ArrayList = Formula.VariablesToArray()
		Dim i As Integer
		Dim str As String = ""
		For i = 0 To list.Count - 1
			' The separator goes only between rules, never before the first one.
			If str.Length > 0 Then str &= ", "
			str &= "\!\(v\_" & (i + 1) & "\)->"
			Dim v As RTVariable = CType(list(i), RTVariable)
			If v.Name.Equals("Kp") Then str &= "\!\(K\_p\)"
			If v.Name.Equals("Ki") Then str &= "\!\(K\_i\)"
			If v.Name.Equals("Kd") Then str &= "\!\(K\_d\)"
			If v.Name.Equals("Tn") Then str &= "\!\(T\_n\)"
			If v.Name.Equals("Tv") Then str &= "\!\(T\_v\)"
			If v.Name.Equals("T1") Then str &= "\!\(T\_1\)"
			If v.Name.Equals("T2") Then str &= "\!\(T\_2\)"
			' Both D and d produce the same d symbol on the right-hand side.
			If v.Name.Equals("D") Then str &= "\!\(d\)"
			If v.Name.Equals("omega0") Then str &= "\!\(\[Omega]\_0\)"
			If v.Name.Equals("k") Then str &= "\!\(k\)"
			If v.Name.Equals("a") Then str &= "\!\(a\)"
			If v.Name.Equals("b") Then str &= "\!\(b\)"
			If v.Name.Equals("c") Then str &= "\!\(c\)"
			If v.Name.Equals("d") Then str &= "\!\(d\)"
		Next i
		Return str
	End Function
	''' <summary>
	''' Sets the formula regarding to the selected signal.
	''' </summary>
	Public Sub setFormula()
        ' Each signal kind maps to one factory formula from RTFormulaBase. A value outside these
        ' cases keeps the current Formula, but the parameter entries are still rebuilt for it
        ' below.
        Select Case InputSignal
            Case RTInputSignal.NONE : Formula = RTFormulaBase.TransferFunction_Signal_None()
            Case RTInputSignal.IMPULSE : Formula = RTFormulaBase.TransferFunction_Signal_Impuls()
            Case RTInputSignal.JUMP : Formula = RTFormulaBase.TransferFunction_Signal_Jump()
            Case RTInputSignal.RAMP : Formula = RTFormulaBase.TransferFunction_Signal_Ramp()
            Case RTInputSignal.SINUS : Formula = RTFormulaBase.TransferFunction_Signal_Sinus()
            Case RTInputSignal.COSINUS : Formula = RTFormulaBase.TransferFunction_Signal_Cosinus()
            Case RTInputSignal.IMPULSE2 : Formula = RTFormulaBase.TransferFunction_Signal_Impuls2()
            Case RTInputSignal.JUMP2 : Formula = RTFormulaBase.TransferFunction_Signal_Jump2()
            Case RTInputSignal.RAMP2 : Formula = RTFormulaBase.TransferFunction_Signal_Ramp2()
            Case RTInputSignal.SINUS2 : Formula = RTFormulaBase.TransferFunction_Signal_Sinus2()
            Case RTInputSignal.COSINUS2 : Formula = RTFormulaBase.TransferFunction_Signal_Cosinus2()
            Case RTInputSignal.RAMP3 : Formula = RTFormulaBase.TransferFunction_Signal_Ramp3()
            Case RTInputSignal.SAW : Formula = RTFormulaBase.TransferFunction_Signal_Saw()
            Case RTInputSignal.TRIANGLE : Formula = RTFormulaBase.TransferFunction_Signal_Triangle()
            Case RTInputSignal.SQUARE : Formula = RTFormulaBase.TransferFunction_Signal_Square()
        End Select
        setVariableProperties()
    End Sub
	''' <summary>
	''' Removes all variable properties of the formula.
	''' </summary>
	Friend Sub clearVariableProperies()
		' Removes each parameter entry only if the category holds it, so calling this when none
		' were added changes nothing. PropertyCategoryInput must exist, which
		' setVariableProperties checks before calling.
		If PropertyCategoryInput.Contains(PropertyVariableNumericValueA) Then PropertyCategoryInput.removeElement(PropertyVariableNumericValueA)
		If PropertyCategoryInput.Contains(PropertyVariableNumericValueB) Then PropertyCategoryInput.removeElement(PropertyVariableNumericValueB)
		If PropertyCategoryInput.Contains(PropertyVariableNumericValueC) Then PropertyCategoryInput.removeElement(PropertyVariableNumericValueC)
		If PropertyCategoryInput.Contains(PropertyVariableNumericValueD) Then PropertyCategoryInput.removeElement(PropertyVariableNumericValueD)
		If PropertyCategoryInput.Contains(PropertyVariableNumericValueK) Then PropertyCategoryInput.removeElement(PropertyVariableNumericValueK)

		' The RT category exists only after createRtProperties has filled RtPropertyList, so the
		' simulator side is skipped until then.
		If RtPropertyList.Count > 0 Then
			If RTPropertyCategoryInput.Contains(RtPropertyVariableNumericValueA) Then RTPropertyCategoryInput.removeElement(RtPropertyVariableNumericValueA)
			If RTPropertyCategoryInput.Contains(RtPropertyVariableNumericValueB) Then RTPropertyCategoryInput.removeElement(RtPropertyVariableNumericValueB)
			If RTPropertyCategoryInput.Contains(RtPropertyVariableNumericValueC) Then RTPropertyCategoryInput.removeElement(RtPropertyVariableNumericValueC)
			If RTPropertyCategoryInput.Contains(RtPropertyVariableNumericValueD) Then RTPropertyCategoryInput.removeElement(RtPropertyVariableNumericValueD)
			If RTPropertyCategoryInput.Contains(RtPropertyVariableNumericValueK) Then RTPropertyCategoryInput.removeElement(RtPropertyVariableNumericValueK)
		End If
	End Sub
	''' <summary>
	''' Sets the properties for the variables regarding to 
	''' the selected formula.
	''' </summary>
	Public Sub setVariableProperties()
		' Covers calls made before createProperties has built the input category, such as the one
		' from createAll on a new element.
		If PropertyCategoryInput Is Nothing Then Exit Sub 'no init

		'delete all properties
		clearVariableProperies()

		'create properties for each variable
		If Formula Is Nothing Then Exit Sub
		' Entries are re-added in the formula's variable order. A formula with k before a adds the
		' k entry first. Only RTVariableNumericValue objects named a, b, c, d or k get an entry;
		' every other variable is ignored here.
		Dim list As ArrayList = Formula.VariablesToArray()

		Dim o As Object
		For Each o In list
			If TypeOf o Is RTVariableNumericValue Then
				Dim var As RTVariableNumericValue = CType(o, RTVariableNumericValue)
				If var.Name.Equals("a") Then
					PropertyCategoryInput.addElement(PropertyVariableNumericValueA)
				ElseIf var.Name.Equals("b") Then
					PropertyCategoryInput.addElement(PropertyVariableNumericValueB)
				ElseIf var.Name.Equals("c") Then
					PropertyCategoryInput.addElement(PropertyVariableNumericValueC)
                ElseIf var.Name.Equals("d") Then
                    PropertyCategoryInput.addElement(PropertyVariableNumericValueD)
                ElseIf var.Name.Equals("k") Then
                    PropertyCategoryInput.addElement(PropertyVariableNumericValueK)
                End If
				' The same entries are mirrored into the simulator category, but only once
				' createRtProperties has run.
				If RtPropertyList.Count > 0 Then
					If var.Name.Equals("a") Then
						RTPropertyCategoryInput.addElement(RtPropertyVariableNumericValueA)
					ElseIf var.Name.Equals("b") Then
						RTPropertyCategoryInput.addElement(RtPropertyVariableNumericValueB)
					ElseIf var.Name.Equals("c") Then
						RTPropertyCategoryInput.addElement(RtPropertyVariableNumericValueC)
                    ElseIf var.Name.Equals("d") Then
                        RTPropertyCategoryInput.addElement(RtPropertyVariableNumericValueD)
                    ElseIf var.Name.Equals("k") Then
                        RTPropertyCategoryInput.addElement(RtPropertyVariableNumericValueK)
                    End If
                End If
            End If
        Next
		'fire the propertiesChanged Event on the document so that the
		'propertiespanel can update
		If Me.Document Is Nothing Then Exit Sub
		' Tells the document that this element's set of properties changed, so the properties
		' panel can rebuild. Without a document the method stops before this, and the info image
		' is not refreshed either.
		Me.Document.propertiesChangedOn(Me)

		setInfoImage()
	End Sub

	''' <summary>
	''' Picks the picture for the current signal from the document's InputInfoImages list, using the
	''' signal's numeric value as the index. Signal value 3 uses image 3. If the list is missing or
	''' has too few images, both image entries keep their current picture.
	''' </summary>
	Friend Sub setInfoImage()
		If Me.Document Is Nothing Then Exit Sub
		Dim list As ImageList = CType(Me.Document.getObject("InputInfoImages"), ImageList)
		Dim n As Integer = CInt(InputSignal)
		If Not list Is Nothing AndAlso list.Images.Count > n Then
			Dim img As Image = list.Images(n)
			If Not PropertyImageEntryInfoImage Is Nothing Then PropertyImageEntryInfoImage.Value = img
			If Not RtPropertyImageEntryInfoImage Is Nothing Then RtPropertyImageEntryInfoImage.Value = img
        End If
    End Sub
    ''' <summary>
    ''' Represents the variable "a".
    ''' </summary>
    Public Property VariableA() As Double
        Get
            Return _variableA
        End Get
        Set(ByVal Value As Double)
            ' Stores the value and, only when it differs, mirrors it into the editor and RT
            ' entries. Loading and cloning use this setter. Values typed into an entry arrive
            ' through the entry handlers, which write _variableA directly instead. VariableB to
            ' VariableK below follow the same pattern.
            Dim old As Double = _variableA
            _variableA = Value

            If old <> Value Then                
                If Not PropertyVariableNumericValueA Is Nothing Then PropertyVariableNumericValueA.Value = CObj(Value)
                If Not RtPropertyVariableNumericValueA Is Nothing Then RtPropertyVariableNumericValueA.Value = CObj(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Represents the variable "b".
    ''' </summary>
    Public Property VariableB() As Double
        Get
            Return _variableB
        End Get
        Set(ByVal Value As Double)
			Dim old As Double = _variableB
			_variableB = Value

			If old <> Value Then
				If Not PropertyVariableNumericValueB Is Nothing Then PropertyVariableNumericValueB.Value = CObj(Value)
				If Not RtPropertyVariableNumericValueB Is Nothing Then RtPropertyVariableNumericValueB.Value = CObj(Value)
			End If
		End Set
	End Property
	''' <summary>
	''' Represents the variable "c".
	''' </summary>
	Public Property VariableC() As Double
		Get
			Return _variableC
		End Get
		Set(ByVal Value As Double)
			Dim old As Double = _variableC
			_variableC = Value

			If old <> Value Then
				If Not PropertyVariableNumericValueC Is Nothing Then PropertyVariableNumericValueC.Value = CObj(Value)
				If Not RtPropertyVariableNumericValueC Is Nothing Then RtPropertyVariableNumericValueC.Value = CObj(Value)
			End If
		End Set
	End Property
	''' <summary>
	''' Represents the variable "d".
	''' </summary>
	Public Property VariableD() As Double
		Get
			Return _variableD
		End Get
		Set(ByVal Value As Double)
			Dim old As Double = _variableD
			_variableD = Value

			If old <> Value Then
				If Not PropertyVariableNumericValueD Is Nothing Then PropertyVariableNumericValueD.Value = CObj(Value)
				If Not RtPropertyVariableNumericValueD Is Nothing Then RtPropertyVariableNumericValueD.Value = CObj(Value)
			End If
		End Set
	End Property
	''' <summary>
	''' Represents the variable "k".
	''' </summary>
	Public Property VariableK() As Double
		Get
			Return _variableK
		End Get
		Set(ByVal Value As Double)
			Dim old As Double = _variableK
			_variableK = Value

			If old <> Value Then
				If Not PropertyVariableNumericValueK Is Nothing Then PropertyVariableNumericValueK.Value = CObj(Value)
				If Not RtPropertyVariableNumericValueK Is Nothing Then RtPropertyVariableNumericValueK.Value = CObj(Value)
			End If
		End Set
	End Property
	''' <summary>
	''' Represents the simulator.
	''' </summary>
	Public Property Simulator() As SimulatorForm
		Get
			Return _simulator
		End Get
		Set(ByVal Value As SimulatorForm)
			' Assigned from outside this class. The RT change handlers notify it only while it is
			' set and not closing.
			_simulator = Value
		End Set
	End Property
    ''' <summary>
    ''' Represents whether variables can be kept or not.
    ''' </summary>
    Public Property KeepVariable() As Boolean
		Get
			Return _keepVariable
		End Get
		Set(ByVal Value As Boolean)
			' On a real change, the hook and event fire first. Then both entries are synced, and
			' the RT parameter entries are made editable or read-only to match.
			Dim old As Boolean = _keepVariable
			_keepVariable = Value
			If old <> Value Then
				OnKeepVariableChanged(Me, New EventArgs)
				RaiseEvent KeepVariableChanged(Me, New EventArgs)

				If Not PropertyBooleanEntryKeepVariable Is Nothing Then PropertyBooleanEntryKeepVariable.Value = KeepVariable
				If Not RtPropertyTextEntryKeepVariable Is Nothing Then
					' The RT entry shows the boolean entry's list text: item 0 for True and item 1
					' for False. This needs PropertyBooleanEntryKeepVariable to exist and to list
					' the true text first.
					Dim index As Integer = 0
					If Not KeepVariable Then index = 1
					RtPropertyTextEntryKeepVariable.Value = CType(PropertyBooleanEntryKeepVariable.ListProperty.Items(index), String)
				End If
				If KeepVariable Then
					enableRtVariables()
				Else
					disableRtVariables()
				End If
			End If
		End Set
    End Property
    ''' <summary>
    ''' Raises the KeepVariableChanged Event.
    ''' </summary>
    ''' <param name="sender">The RTInput element.</param>
    ''' <param name="e">Additional event arguments.</param>
    Public Overridable Sub OnKeepVariableChanged(ByVal sender As RTInput, ByVal e As EventArgs)
		'empty, can be overridden by derived classes
	End Sub
	''' <summary>
	''' Enables all variable properties which are interactable on the simulator.
	''' </summary>
	Public Sub enableRtVariables()
		' Only the text fields of the RT parameter entries are switched. Entries not created yet
		' are skipped, and the editor entries are not affected.
		If Not RtPropertyVariableNumericValueA Is Nothing Then RtPropertyVariableNumericValueA.TextPropertyEnabled = True
		If Not RtPropertyVariableNumericValueB Is Nothing Then RtPropertyVariableNumericValueB.TextPropertyEnabled = True
		If Not RtPropertyVariableNumericValueC Is Nothing Then RtPropertyVariableNumericValueC.TextPropertyEnabled = True
		If Not RtPropertyVariableNumericValueD Is Nothing Then RtPropertyVariableNumericValueD.TextPropertyEnabled = True
		If Not RtPropertyVariableNumericValueK Is Nothing Then RtPropertyVariableNumericValueK.TextPropertyEnabled = True
	End Sub
	''' <summary>
	''' Disables all variable properties which are interactable on the simulator.
	''' </summary>
	Public Sub disableRtVariables()
		' Counterpart of enableRtVariables, called when KeepVariable becomes False.
		If Not RtPropertyVariableNumericValueA Is Nothing Then RtPropertyVariableNumericValueA.TextPropertyEnabled = False
		If Not RtPropertyVariableNumericValueB Is Nothing Then RtPropertyVariableNumericValueB.TextPropertyEnabled = False
		If Not RtPropertyVariableNumericValueC Is Nothing Then RtPropertyVariableNumericValueC.TextPropertyEnabled = False
		If Not RtPropertyVariableNumericValueD Is Nothing Then RtPropertyVariableNumericValueD.TextPropertyEnabled = False
		If Not RtPropertyVariableNumericValueK Is Nothing Then RtPropertyVariableNumericValueK.TextPropertyEnabled = False
	End Sub

#End Region


#Region "objects"

	''' <summary>
	''' Entry for keepVariable property.
	''' </summary>
	Friend WithEvents _entryKeepVariable As PropertyBooleanEntry
    ''' <summary>
    ''' Entry for informationImage property.
    ''' </summary>
    Friend WithEvents _entryInfoImage As PropertyImageEntry
    ''' <summary>
    ''' Entry for Variable "a".
    ''' </summary>
    Friend WithEvents _entryVariableA As PropertyVariableNumericValueEntry
    ''' <summary>
    ''' Entry for Variable "b".
    ''' </summary>
    Friend WithEvents _entryVariableB As PropertyVariableNumericValueEntry
    ''' <summary>
    ''' Entry for Variable "c".
    ''' </summary>
    Friend WithEvents _entryVariableC As PropertyVariableNumericValueEntry
    ''' <summary>
    ''' Entry for Variable "d".
    ''' </summary>
    Friend WithEvents _entryVariableD As PropertyVariableNumericValueEntry
    ''' <summary>
    ''' Entry for Variable "k".
    ''' </summary>
    Friend WithEvents _entryVariableK As PropertyVariableNumericValueEntry
    ''' <summary>
    ''' Entry for showID.
    ''' </summary>
    Friend WithEvents _entryShowID As PropertyListEntry
    ''' <summary>
    ''' Entry for showName.
    ''' </summary>
    Friend WithEvents _entryShowName As PropertyListEntry
    ''' <summary>
    ''' Entry for showValues.
    ''' </summary>
    Friend WithEvents _entryShowValues As PropertyListEntry
    ''' <summary>
    ''' Category for input properties.
    ''' </summary>
    Public Property PropertyCategoryInput() As PropertyCategoryControl
		Get
			Return _propertyCatInput
		End Get
		Set(ByVal Value As PropertyCategoryControl)
			_propertyCatInput = Value
		End Set
	End Property
	''' <summary>
	''' Entry for InputType property.
	''' </summary>
	Friend WithEvents _entryType As PropertyListEntry
	''' <summary>
	''' Entry for InputType property.
	''' </summary>
	Public Property PropertyListEntryType() As PropertyListEntry
		Get
			Return _entryType
		End Get
		Set(ByVal Value As PropertyListEntry)
			_entryType = Value
		End Set
	End Property
	''' <summary>
	''' Sets the InputType property.
	''' </summary>
	Private Sub _entryType_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryType.PropertyChanged
		' Any text other than the reference label is taken as a disturbance. The RT entry gets the
		' raw new text. The document is marked dirty on every event, even if the type did not
		' change.
		If e.newValue.Equals("Führungsgröße") Then
			InputType = RTInputType.REFERENCE
		Else
			InputType = RTInputType.DISTURBANCE
		End If

		If Not RtPropertyTextEntryType Is Nothing Then RtPropertyTextEntryType.Value = e.newValue

		If Me.Document Is Nothing Then Exit Sub
		Me.Document.fireDirtyChangePropertyChangedEvent("InputType")
	End Sub
	''' <summary>
	''' Entry for Signal property.
	''' </summary>
	Friend WithEvents _entrySignal As PropertyListEntry
	''' <summary>
	''' Entry for InputSignal property.
	''' </summary>
	Public Property PropertyListEntrySignal() As PropertyListEntry
		Get
			Return _entrySignal
		End Get
		Set(ByVal Value As PropertyListEntry)
			_entrySignal = Value
		End Set
	End Property
	''' <summary>
	''' Sets the InputSignal property.
	''' </summary>
	Private Sub _entrySignal_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entrySignal.PropertyChanged
		' Translates the list text back to the enum using the same labels the InputSignal setter
		' produces. Unknown text is replaced by Kein in the event arguments and treated as no
		' signal. When the value differs, the setter call here rebuilds the formula and the
		' parameter entries.
		If e.newValue.Equals("Kein") Then
			InputSignal = RTInputSignal.NONE
		ElseIf e.newValue.Equals("Impuls") Then
			InputSignal = RTInputSignal.IMPULSE
		ElseIf e.newValue.Equals("Sprung") Then
			InputSignal = RTInputSignal.JUMP
		ElseIf e.newValue.Equals("Rampe") Then
			InputSignal = RTInputSignal.RAMP
		ElseIf e.newValue.Equals("Sinus") Then
			InputSignal = RTInputSignal.SINUS
		ElseIf e.newValue.Equals("Cosinus") Then
			InputSignal = RTInputSignal.COSINUS
		ElseIf e.newValue.Equals("Impuls2") Then
			InputSignal = RTInputSignal.IMPULSE2
		ElseIf e.newValue.Equals("Sprung2") Then
			InputSignal = RTInputSignal.JUMP2
		ElseIf e.newValue.Equals("Rampe2") Then
			InputSignal = RTInputSignal.RAMP2
		ElseIf e.newValue.Equals("Sinus2") Then
			InputSignal = RTInputSignal.SINUS2
		ElseIf e.newValue.Equals("Cosinus2") Then
			InputSignal = RTInputSignal.COSINUS2
		ElseIf e.newValue.Equals("Rampe3") Then
			InputSignal = RTInputSignal.RAMP3
		ElseIf e.newValue.Equals("Sägezahn") Then
			InputSignal = RTInputSignal.SAW
		ElseIf e.newValue.Equals("Dreieck") Then
			InputSignal = RTInputSignal.TRIANGLE
		ElseIf e.newValue.Equals("Rechteck") Then
			InputSignal = RTInputSignal.SQUARE
		Else
			e.newValue = "Kein"
			InputSignal = RTInputSignal.NONE
		End If

		If Not RtPropertyTextEntrySignal Is Nothing Then RtPropertyTextEntrySignal.Value = e.newValue

		' The value lines depend on which variables the new formula contains, so the cached text
		' is rebuilt after the signal change.
		updateInfoStrings()

		If Me.Document Is Nothing Then Exit Sub
		Me.Document.fireDirtyChangePropertyChangedEvent("InputSignal")
	End Sub

	''' <summary>
	''' Represents the boolean property for KeepVariable.
	''' </summary>
	Public Property PropertyBooleanEntryKeepVariable() As PropertyBooleanEntry
		Get
			Return _entryKeepVariable
		End Get
		Set(ByVal Value As PropertyBooleanEntry)
			_entryKeepVariable = Value
		End Set
	End Property
	''' <summary>
	''' Sets the KeepVariable property.
	''' </summary>
	Private Sub _entryKeepVariable_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryKeepVariable.PropertyChanged
		' Compares first, so only a real change reaches the setter and marks the document dirty.
		' CBool requires the entry's value to convert to a boolean.
		Dim chg As Boolean = Me.KeepVariable

		If chg <> CBool(e.newValue) Then
			KeepVariable = CBool(e.newValue)
			If Me.Document Is Nothing Then Exit Sub
			Me.Document.fireDirtyChangePropertyChangedEvent("KeepVariable")
		End If
	End Sub
	''' <summary>
	''' Represents the PropertyImageEntry for InfoImage.
	''' </summary>
	Public Property PropertyImageEntryInfoImage() As PropertyImageEntry
		Get
			Return _entryInfoImage
		End Get
		Set(ByVal Value As PropertyImageEntry)
			_entryInfoImage = Value
		End Set
	End Property
	Private Sub _entryInfoImage_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryInfoImage.PropertyChanged
	End Sub
	''' <summary>
	''' Represents the PropertyTextEntry to show the ID.
	''' </summary>
	Public Property PropertyListEntryShowID() As PropertyListEntry
		Get
			Return _entryShowID
		End Get
		Set(ByVal Value As PropertyListEntry)
			_entryShowID = Value
		End Set
	End Property
	''' <summary>
	''' Shows or hides the ID of the element.
	''' </summary>
	Private Sub _entryShowID_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowID.PropertyChanged
		' Maps the German list text to an alignment; unrecognised text hides the ID. Unlike the
		' type and signal handlers, this does not mark the document dirty.
		Dim value As String = CStr(e.newValue)
		Dim align As TextAlignment = TextAlignment.None
		If value.Equals("Nein") Then
			align = TextAlignment.None
		ElseIf value.Equals("Oben") Then
			align = TextAlignment.Top
		ElseIf value.Equals("Unten") Then
			align = TextAlignment.Bottom
		ElseIf value.Equals("Links") Then
			align = TextAlignment.Left
		ElseIf value.Equals("Rechts") Then
			align = TextAlignment.Right
		End If
		_showID = align
		updateInfoStrings()
	End Sub
	''' <summary>
	''' Represents the PropertyTextEntry to show the name.
	''' </summary>
	Public Property PropertyListEntryShowName() As PropertyListEntry
		Get
			Return _entryShowName
		End Get
		Set(ByVal Value As PropertyListEntry)
			_entryShowName = Value
		End Set
	End Property
	''' <summary>
	''' Shows or hides the name of the element.
	''' </summary>
	Private Sub _entryShowName_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowName.PropertyChanged
		' Same mapping as for the ID, applied to the name position.
		Dim value As String = CStr(e.newValue)
		Dim align As TextAlignment = TextAlignment.None
		If value.Equals("Nein") Then
			align = TextAlignment.None
		ElseIf value.Equals("Oben") Then
			align = TextAlignment.Top
		ElseIf value.Equals("Unten") Then
			align = TextAlignment.Bottom
		ElseIf value.Equals("Links") Then
			align = TextAlignment.Left
		ElseIf value.Equals("Rechts") Then
			align = TextAlignment.Right
		End If
		_showName = align
		updateInfoStrings()
	End Sub
	''' <summary>
	''' Represents the PropertyTextEntry to show the values.
	''' </summary>
	Public Property PropertyListEntryShowValues() As PropertyListEntry
		Get
			Return _entryShowValues
		End Get
		Set(ByVal Value As PropertyListEntry)
			_entryShowValues = Value
		End Set
	End Property
	''' <summary>
	''' Shows or hides the values of the element.
	''' </summary>
	Private Sub _entryShowValues_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowValues.PropertyChanged
		' Same mapping as for the ID, applied to the position of the parameter value lines.
		Dim value As String = CStr(e.newValue)
		Dim align As TextAlignment = TextAlignment.None
		If value.Equals("Nein") Then
			align = TextAlignment.None
		ElseIf value.Equals("Oben") Then
			align = TextAlignment.Top
		ElseIf value.Equals("Unten") Then
			align = TextAlignment.Bottom
		ElseIf value.Equals("Links") Then
			align = TextAlignment.Left
		ElseIf value.Equals("Rechts") Then
			align = TextAlignment.Right
		End If
		_showValues = align
		updateInfoStrings()
	End Sub
	''' <summary>
	''' Represents the PropertyNumericEntry of the variable "a".
	''' </summary>
	Public Property PropertyVariableNumericValueA() As PropertyVariableNumericValueEntry
		Get
			Return _entryVariableA
		End Get
		Set(ByVal Value As PropertyVariableNumericValueEntry)
			_entryVariableA = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "a".
	''' </summary>
	Private Sub _entryVariableA_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryVariableA.PropertyChanged
		' Turns the entry's text into a number. Empty or non-string values become 0. Text that
		' Double.Parse rejects under the current culture keeps the previous value. In every case
		' e.newValue is set to the resulting number's text, so typing x while a is 2 keeps a at 2
		' and sets e.newValue to "2". The field is written directly, bypassing VariableA, so the
		' RT entry is synced by hand below.
		Dim num As Double = Me._variableA
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		_variableA = num

		If Not RtPropertyVariableNumericValueA Is Nothing Then RtPropertyVariableNumericValueA.Value = Me._variableA

		updateInfoStrings()
        If Me.Document Is Nothing Then Exit Sub
        ' The document is marked dirty on every edit, even when the parsed value equals the old
        ' one.
        Me.Document.fireDirtyChangePropertyChangedEvent("VariableA")
    End Sub
	''' <summary>
	''' Represents the PropertyNumericEntry of the variable "b".
	''' </summary>
	Public Property PropertyVariableNumericValueB() As PropertyVariableNumericValueEntry
		Get
			Return _entryVariableB
		End Get
		Set(ByVal Value As PropertyVariableNumericValueEntry)
			_entryVariableB = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "b".
	''' </summary>
	Private Sub _entryVariableB_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryVariableB.PropertyChanged
		' Same parsing rules and fallbacks as the handler for variable a.
		Dim num As Double = Me._variableB
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		_variableB = num

		If Not RtPropertyVariableNumericValueB Is Nothing Then RtPropertyVariableNumericValueB.Value = Me._variableB

		updateInfoStrings()
		If Me.Document Is Nothing Then Exit Sub
		Me.Document.fireDirtyChangePropertyChangedEvent("VariableB")
	End Sub
	''' <summary>
	''' Represents the PropertyNumericEntry of the variable "c".
	''' </summary>
	Public Property PropertyVariableNumericValueC() As PropertyVariableNumericValueEntry
		Get
			Return _entryVariableC
		End Get
		Set(ByVal Value As PropertyVariableNumericValueEntry)
			_entryVariableC = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "c".
	''' </summary>
	Private Sub _entryVariableC_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryVariableC.PropertyChanged
		' Same parsing rules and fallbacks as the handler for variable a.
		Dim num As Double = Me._variableC
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		_variableC = num

		If Not RtPropertyVariableNumericValueC Is Nothing Then RtPropertyVariableNumericValueC.Value = Me._variableC

		updateInfoStrings()
		If Me.Document Is Nothing Then Exit Sub
		Me.Document.fireDirtyChangePropertyChangedEvent("VariableC")
	End Sub
	''' <summary>
	''' Represents the PropertyNumericEntry of the variable "d".
	''' </summary>
	Public Property PropertyVariableNumericValueD() As PropertyVariableNumericValueEntry
		Get
			Return _entryVariableD
		End Get
		Set(ByVal Value As PropertyVariableNumericValueEntry)
			_entryVariableD = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "d".
	''' </summary>
	Private Sub _entryVariableD_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryVariableD.PropertyChanged
		' Same parsing rules and fallbacks as the handler for variable a.
		Dim num As Double = Me._variableD
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		_variableD = num

		If Not RtPropertyVariableNumericValueD Is Nothing Then RtPropertyVariableNumericValueD.Value = Me._variableD

		updateInfoStrings()
		If Me.Document Is Nothing Then Exit Sub
		Me.Document.fireDirtyChangePropertyChangedEvent("VariableD")
	End Sub
	''' <summary>
	''' Represents the PropertyNumericEntry of the variable "k".
	''' </summary>
	Public Property PropertyVariableNumericValueK() As PropertyVariableNumericValueEntry
		Get
			Return _entryVariableK
		End Get
		Set(ByVal Value As PropertyVariableNumericValueEntry)
			_entryVariableK = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "k".
	''' </summary>
	Private Sub _entryVariableK_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryVariableK.PropertyChanged
		' Same parsing rules and fallbacks as the handler for variable a.
		Dim num As Double = Me._variableK
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		_variableK = num

		If Not RtPropertyVariableNumericValueK Is Nothing Then RtPropertyVariableNumericValueK.Value = Me._variableK

		updateInfoStrings()
		If Me.Document Is Nothing Then Exit Sub
		Me.Document.fireDirtyChangePropertyChangedEvent("VariableK")
	End Sub

#End Region


#Region "property methods"

	''' <summary>
	''' Creates all necessary PropertyEntryControls.
	''' </summary>
	Overrides Sub createProperties()
		' Builds the editor panel. An input category holding the type, signal, keep-variable and
		' info-image entries is inserted at position 1 of the base list. The five parameter
		' entries are created but only held; setVariableProperties attaches the ones the formula
		' needs. Three show lists go into the base's general category. createRtProperties reads
		' several of these entries, so that call must stay last.
		MyBase.createProperties()

		Me.PropertyCategoryInput = New PropertyCategoryControl(Nothing, "Signal")
		Me.PropertyListEntryType = New PropertyListEntry(Nothing, "Typ", "Führungsgröße")
		With Me.PropertyListEntryType
			.ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
			.addEntry("Führungsgröße")
			.addEntry("Störgröße")
			' The enum's numeric value picks the item, so the two addEntry calls above must follow
			' the order of RTInputType.
			Dim value As String = CStr(.ListProperty.Items(CInt(Me.InputType)))
			.Value = value
		End With
		PropertyCategoryInput.addElement(PropertyListEntryType)
		Me.PropertyListEntrySignal = New PropertyListEntry(Nothing, "Signal", "Kein")
		With Me.PropertyListEntrySignal
			.ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
			.addEntry("Kein")
			.addEntry("Impuls")
			.addEntry("Sprung")
			.addEntry("Rampe")
			.addEntry("Sinus")
			.addEntry("Cosinus")
			.addEntry("Impuls2")
			.addEntry("Sprung2")
			.addEntry("Rampe2")
			.addEntry("Sinus2")
			.addEntry("Cosinus2")
			.addEntry("Rampe3")
			.addEntry("Sägezahn")
			.addEntry("Dreieck")
			.addEntry("Rechteck")
			' The signal's numeric value picks the item, so these fifteen entries must stay in
			' enum order. That order also has to match the images in InputInfoImages.
			Dim value As String = CStr(.ListProperty.Items(CInt(Me.InputSignal)))
			.Value = value
		End With
		PropertyCategoryInput.addElement(PropertyListEntrySignal)
		Me.PropertyBooleanEntryKeepVariable = New PropertyBooleanEntry(Nothing, "Variabel", KeepVariable)
		PropertyCategoryInput.addElement(PropertyBooleanEntryKeepVariable)
		Me.PropertyImageEntryInfoImage = New PropertyImageEntry(Nothing, "Info", Nothing)
		PropertyCategoryInput.addElement(PropertyImageEntryInfoImage)
        Me.insertProperty(1, PropertyCategoryInput)
        ' The parameter entries start at 1.0 and are placed in a category only by
        ' setVariableProperties.
        Me.PropertyVariableNumericValueA = New PropertyVariableNumericValueEntry(Nothing, "a", 1.0#)
		Me.PropertyVariableNumericValueB = New PropertyVariableNumericValueEntry(Nothing, "b", 1.0#)
		Me.PropertyVariableNumericValueC = New PropertyVariableNumericValueEntry(Nothing, "c", 1.0#)
		Me.PropertyVariableNumericValueD = New PropertyVariableNumericValueEntry(Nothing, "d", 1.0#)
		Me.PropertyVariableNumericValueK = New PropertyVariableNumericValueEntry(Nothing, "k", 1.0#)
		'show id
		PropertyListEntryShowID = New PropertyListEntry(Nothing, "Zeige ID", "Nein")
		With Me.PropertyListEntryShowID
			.ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
			.addEntry("Nein")
			.addEntry("Oben")
			.addEntry("Unten")
			.addEntry("Links")
			.addEntry("Rechts")
			' The alignment's numeric value selects the item, so the five entries above must
			' follow TextAlignment's order.
			Dim value As String = CStr(.ListProperty.Items(CInt(Me._showID)))
			.Value = value
		End With
		PropertyCategoryAllgemein.addElement(Me.PropertyListEntryShowID)
		'show name
		Me.PropertyListEntryShowName = New PropertyListEntry(Nothing, "Zeige Name", "Nein")
		With Me.PropertyListEntryShowName
			.ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
			.addEntry("Nein")
			.addEntry("Oben")
			.addEntry("Unten")
			.addEntry("Links")
			.addEntry("Rechts")
			Dim value As String = CStr(.ListProperty.Items(CInt(Me._showName)))
			.Value = value
		End With
		PropertyCategoryAllgemein.addElement(Me.PropertyListEntryShowName)
		'show values
		Me.PropertyListEntryShowValues = New PropertyListEntry(Nothing, "Zeige Werte", "Nein")
		With Me.PropertyListEntryShowValues
			.ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
			.addEntry("Nein")
			.addEntry("Oben")
			.addEntry("Unten")
			.addEntry("Links")
			.addEntry("Rechts")
			Dim value As String = CStr(.ListProperty.Items(CInt(Me._showValues)))
			.Value = value
		End With
		PropertyCategoryAllgemein.addElement(Me.PropertyListEntryShowValues)

		createRtProperties()
	End Sub

#End Region


#End Region


#Region "Rt properties"

	''' <summary>
	''' Entry for ID property.
	''' </summary>
	Friend WithEvents _rtEntryID As PropertyTextEntry
	''' <summary>
	''' Entry for Name property.
	''' </summary>
	Friend WithEvents _rtEntryName As PropertyTextEntry
	''' <summary>
	''' Entry for Signal property.
	''' </summary>
	Friend WithEvents _rtEntrySignal As PropertyTextEntry
	''' <summary>
	''' Entry for Type property.
	''' </summary>
	Friend WithEvents _rtEntryType As PropertyTextEntry
	''' <summary>
	''' Entry for KeepVariable property.
	''' </summary>
	Friend WithEvents _rtEntryKeepVariable As PropertyTextEntry
	''' <summary>
	''' Entry for informationImage property.
	''' </summary>
	Friend WithEvents _rtEntryInfoImage As PropertyImageEntry
    ''' <summary>
    ''' Entry for Variable "a".
    ''' </summary>
    Friend WithEvents _rtEntryVariableA As RTPropertyNumericVariableEntry
    ''' <summary>
    ''' Entry for Variable "b".
    ''' </summary>
    Friend WithEvents _rtEntryVariableB As RTPropertyNumericVariableEntry
    ''' <summary>
    ''' Entry for Variable "c".
    ''' </summary>
    Friend WithEvents _rtEntryVariableC As RTPropertyNumericVariableEntry
    ''' <summary>
    ''' Entry for Variable "d".
    ''' </summary>
    Friend WithEvents _rtEntryVariableD As RTPropertyNumericVariableEntry
    ''' <summary>
    ''' Entry for Variable "k".
    ''' </summary>
    Friend WithEvents _rtEntryVariableK As RTPropertyNumericVariableEntry
    ''' <summary>
    ''' List of all properties.
    ''' </summary>
    Public Property RtPropertyList() As ArrayList
		Get
			Return _rtProperties
		End Get
		Set(ByVal Value As ArrayList)
			_rtProperties = Value
		End Set
	End Property
	''' <summary>
	''' Category for general properties.
	''' </summary>
	Public Property RTPropertyCategoryAllgemein() As PropertyCategoryControl
		Get
			Return _rtCatAllgemein
		End Get
		Set(ByVal Value As PropertyCategoryControl)
			_rtCatAllgemein = Value
		End Set
	End Property
	''' <summary>
	''' Category for input properties.
	''' </summary>
	Public Property RTPropertyCategoryInput() As PropertyCategoryControl
		Get
			Return _rtCatInput
		End Get
		Set(ByVal Value As PropertyCategoryControl)
			_rtCatInput = Value
		End Set
	End Property
	''' <summary>
	''' Represents the PropertyTextEntry for ID.
	''' </summary>
	Public Property RtPropertyTextEntryID() As PropertyTextEntry
		Get
			Return _rtEntryID
		End Get
		Set(ByVal Value As PropertyTextEntry)
			_rtEntryID = Value
		End Set
	End Property
	''' <summary>
	''' Keeps the read-only RT ID text in step with the element's ID once the RT entries exist.
	''' </summary>
	Private Sub RTElement_IDChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.IDChanged
		If Not _rtEntryID Is Nothing Then
			_rtEntryID.Value = Me.ID
		End If
	End Sub
	''' <summary>
	''' Keeps the read-only RT name text in step with the element's name.
	''' </summary>
	Private Sub RTElement_NameChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.NameChanged
		If Not _rtEntryName Is Nothing Then
			_rtEntryName.Value = Me.Name
		End If
	End Sub
	''' <summary>
	''' Represents the PropertyTextEntry for Name.
	''' </summary>
	Public Property RtPropertyTextEntryName() As PropertyTextEntry
		Get
			Return _rtEntryName
		End Get
		Set(ByVal Value As PropertyTextEntry)
			_rtEntryName = Value
		End Set
	End Property
	''' <summary>
	''' Represents the PropertyTextEntry for Signal.
	''' </summary>
	Public Property RtPropertyTextEntrySignal() As PropertyTextEntry
		Get
			Return _rtEntrySignal
		End Get
		Set(ByVal Value As PropertyTextEntry)
			_rtEntrySignal = Value
		End Set
	End Property
	''' <summary>
	''' Represents the PropertyTextEntry for InputType.
	''' </summary>
	Public Property RtPropertyTextEntryType() As PropertyTextEntry
		Get
			Return _rtEntryType
		End Get
		Set(ByVal Value As PropertyTextEntry)
			_rtEntryType = Value
		End Set
	End Property
	''' <summary>
	''' Represents the PropertyTextEntry for KeepVariable.
	''' </summary>
	Public Property RtPropertyTextEntryKeepVariable() As PropertyTextEntry
		Get
			Return _rtEntryKeepVariable
		End Get
		Set(ByVal Value As PropertyTextEntry)
			_rtEntryKeepVariable = Value
		End Set
	End Property
	''' <summary>
	''' Represents the PropertyImageEntry for InfoImage.
	''' </summary>
	Public Property RtPropertyImageEntryInfoImage() As PropertyImageEntry
		Get
			Return _rtEntryInfoImage
		End Get
		Set(ByVal Value As PropertyImageEntry)
			_rtEntryInfoImage = Value
		End Set
	End Property
	''' <summary>
	''' Represents the RTPropertyNumericEntry of the variable "a".
	''' </summary>
	Public Property RtPropertyVariableNumericValueA() As RTPropertyNumericVariableEntry
		Get
			Return _rtEntryVariableA
		End Get
		Set(ByVal Value As RTPropertyNumericVariableEntry)
			_rtEntryVariableA = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "a".
	''' </summary>
	Private Sub _rtentryVariableA_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _rtEntryVariableA.PropertyChanged
		' Parses the same way as the editor handler. It also copies the entry's current Dimension
		' and slider position into the cached fields, so saving and cloning see them. The
		' simulator refresh and the dirty mark happen only when the number changed and the
		' simulator is set and not closing. For example, a going from 1 to 1.5 triggers one
		' refresh; a second 1.5 triggers none.
		Dim num As Double = Me._variableA
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		' The old value is kept so the simulator is only disturbed by real changes.
		Dim chg As Double = _variableA
		_variableA = num
        _rtEntryDimensionVariableA = _rtEntryVariableA.Dimension
        _rtEntrySliderValueVariableA = CInt(_rtEntryVariableA.SliderProperty.Value)
		If Not PropertyVariableNumericValueA Is Nothing Then PropertyVariableNumericValueA.Value = Me._variableA

		updateInfoStrings()
		If chg <> num AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
			Simulator.updateDisplayValuesChanged(False, False)
			If Not Document Is Nothing Then Document.fireDirtyChangePropertyChangedEvent("VariableA")
		End If
	End Sub
	''' <summary>
	''' Represents the RTPropertyNumericEntry of the variable "b".
	''' </summary>
	Public Property RtPropertyVariableNumericValueB() As RTPropertyNumericVariableEntry
		Get
			Return _rtEntryVariableB
		End Get
		Set(ByVal Value As RTPropertyNumericVariableEntry)
			_rtEntryVariableB = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "b".
	''' </summary>
	Private Sub _rtEntryVariableB_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _rtEntryVariableB.PropertyChanged
		' Same steps as the RT handler for variable a, applied to b and its cached dimension and
		' slider fields.
		Dim num As Double = Me._variableB
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		Dim chg As Double = _variableB
		_variableB = num
        _rtEntryDimensionVariableB = _rtEntryVariableB.Dimension
        _rtEntrySliderValueVariableB = CInt(_rtEntryVariableB.SliderProperty.Value)
		If Not PropertyVariableNumericValueB Is Nothing Then PropertyVariableNumericValueB.Value = Me._variableB

		updateInfoStrings()
		If chg <> num AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
			Simulator.updateDisplayValuesChanged(False, False)
			If Not Document Is Nothing Then Document.fireDirtyChangePropertyChangedEvent("VariableB")
		End If
	End Sub
	''' <summary>
	''' Represents the RTPropertyNumericEntry of the variable "c".
	''' </summary>
	Public Property RtPropertyVariableNumericValueC() As RTPropertyNumericVariableEntry
		Get
			Return _rtEntryVariableC
		End Get
		Set(ByVal Value As RTPropertyNumericVariableEntry)
			_rtEntryVariableC = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "c".
	''' </summary>
	Private Sub _rtEntryVariableC_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _rtEntryVariableC.PropertyChanged
		' Same steps as the RT handler for variable a, applied to c.
		Dim num As Double = Me._variableC
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		Dim chg As Double = _variableC
		_variableC = num
        _rtEntryDimensionVariableC = _rtEntryVariableC.Dimension
        _rtEntrySliderValueVariableC = CInt(_rtEntryVariableC.SliderProperty.Value)
		If Not PropertyVariableNumericValueC Is Nothing Then PropertyVariableNumericValueC.Value = Me._variableC

		updateInfoStrings()
		If chg <> num AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
			Simulator.updateDisplayValuesChanged(False, False)
			If Not Document Is Nothing Then Document.fireDirtyChangePropertyChangedEvent("VariableC")
		End If
	End Sub
	''' <summary>
	''' Represents the RTPropertyNumericEntry of the variable "d".
	''' </summary>
	Public Property RtPropertyVariableNumericValueD() As RTPropertyNumericVariableEntry
		Get
			Return _rtEntryVariableD
		End Get
		Set(ByVal Value As RTPropertyNumericVariableEntry)
			_rtEntryVariableD = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "d".
	''' </summary>
	Private Sub _rtEntryVariableD_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _rtEntryVariableD.PropertyChanged
		' Same steps as the RT handler for variable a, applied to d.
		Dim num As Double = Me._variableD
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		Dim chg As Double = _variableD
		_variableD = num
        _rtEntryDimensionVariableD = _rtEntryVariableD.Dimension
        _rtEntrySliderValueVariableD = CInt(_rtEntryVariableD.SliderProperty.Value)
		If Not PropertyVariableNumericValueD Is Nothing Then PropertyVariableNumericValueD.Value = Me._variableD

		updateInfoStrings()
		If chg <> num AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
			Simulator.updateDisplayValuesChanged(False, False)
			If Not Document Is Nothing Then Document.fireDirtyChangePropertyChangedEvent("VariableD")
		End If
	End Sub
	''' <summary>
	''' Represents the RTPropertyNumericEntry of the variable "k".
	''' </summary>
	Public Property RtPropertyVariableNumericValueK() As RTPropertyNumericVariableEntry
		Get
			Return _rtEntryVariableK
		End Get
		Set(ByVal Value As RTPropertyNumericVariableEntry)
			_rtEntryVariableK = Value
		End Set
	End Property
	''' <summary>
	''' Sets the value to the variable "k".
	''' </summary>
	Private Sub _rtEntryVariableK_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _rtEntryVariableK.PropertyChanged
		' Same steps as the RT handler for variable a, applied to k.
		Dim num As Double = Me._variableK
		Try
			If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
				num = Double.Parse(CType(e.newValue, String))
			Else
				num = 0.0
			End If
			e.newValue = num.ToString

		Catch ex As Exception
			e.newValue = num.ToString
		End Try

		Dim chg As Double = _variableK
		_variableK = num
        _rtEntryDimensionVariableK = _rtEntryVariableK.Dimension
        _rtEntrySliderValueVariableK = CInt(_rtEntryVariableK.SliderProperty.Value)
		If Not PropertyVariableNumericValueK Is Nothing Then PropertyVariableNumericValueK.Value = Me._variableK

		updateInfoStrings()
		If chg <> num AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
			Simulator.updateDisplayValuesChanged(False, False)
			If Not Document Is Nothing Then Document.fireDirtyChangePropertyChangedEvent("VariableK")
		End If
	End Sub

	''' <summary>
	''' Inserts at the front, so items added one after another end up in reverse order.
	''' createRtProperties adds the general category and then the signal category, leaving signal at
	''' index 0 and general at index 1.
	''' </summary>
	Public Overridable Sub addRtProperty(ByVal elem As IPropertyElement)
		RtPropertyList.Insert(0, elem)
	End Sub

	Public Overridable Sub insertRtProperty(ByVal idx As Integer, ByVal elem As IPropertyElement)
		' Counts idx from the end of the list. With four items, idx 1 inserts at position 3, just
		' before the last item, and idx 0 appends.
		RtPropertyList.Insert(RtPropertyList.Count - idx, elem)
	End Sub

	Public Overridable Sub removeRtProperty(ByVal elem As IPropertyElement)
		RtPropertyList.Remove(elem)
	End Sub
	''' <summary>
	''' Creates all necessary PropertyEntryControls.
	''' </summary>
	Overridable Sub createRtProperties()
		' Rebuilds the simulator panel from scratch; the list is created once and cleared on later
		' calls. The type, signal and keep-variable texts are copied from the editor entries' item
		' lists, so createProperties must have built those first.
		If RtPropertyList Is Nothing Then RtPropertyList = New ArrayList
		RtPropertyList.Clear()

		RTPropertyCategoryAllgemein = New PropertyCategoryControl(Nothing, "Allgemein")
		RTPropertyCategoryInput = New PropertyCategoryControl(Nothing, "Signal")
		addRtProperty(RTPropertyCategoryAllgemein)
		addRtProperty(RTPropertyCategoryInput)

		Me.RtPropertyTextEntryID = New PropertyTextEntry(Nothing, "ID", Me.ID)
		With Me.RtPropertyTextEntryID
			' The RT side only displays the ID; editing happens in the editor panel.
			.TextPropertyEnabled = False
		End With
		Me.RtPropertyTextEntryName = New PropertyTextEntry(Nothing, "Name", Me.Name)
		With Me.RtPropertyTextEntryName
			.TextPropertyEnabled = False
		End With
		Me.RtPropertyTextEntryType = New PropertyTextEntry(Nothing, "Typ", "Führungsgröße")
		With Me.RtPropertyTextEntryType
			.TextPropertyEnabled = False
			' The displayed text comes from the editor list, indexed by the type's numeric value,
			' so both panels show the same label.
			.Value = PropertyListEntryType.ListProperty.Items(CInt(Me.InputType))
		End With
		Me.RtPropertyTextEntrySignal = New PropertyTextEntry(Nothing, "Signal", "Kein")
		With Me.RtPropertyTextEntrySignal
			.TextPropertyEnabled = False
			.Value = PropertyListEntrySignal.ListProperty.Items(CInt(Me.InputSignal))
		End With
		Me.RtPropertyTextEntryKeepVariable = New PropertyTextEntry(Nothing, "Variabel", "")
		With Me.RtPropertyTextEntryKeepVariable
			.TextPropertyEnabled = False
			Dim index As Integer = 0
			If Not KeepVariable Then index = 1
			' Same item 0 for True, item 1 for False convention as the KeepVariable setter.
			.Value = PropertyBooleanEntryKeepVariable.ListProperty.Items(index)
		End With
		Me.RtPropertyImageEntryInfoImage = New PropertyImageEntry(Nothing, "Info", Nothing)
		With Me.RtPropertyImageEntryInfoImage
			' The picture is looked up only when a document is attached, using the signal's
			' numeric value as the image index, as setInfoImage does.
			If Not Me.Document Is Nothing Then
				Dim list As ImageList = CType(Me.Document.getObject("InputInfoImages"), ImageList)
				.Value = list.Images(CInt(Me.InputSignal))
			End If
		End With
		' Created here but placed in the signal category only by setVariableProperties, which
		' decides from the formula which ones appear.
		Me.RtPropertyVariableNumericValueA = New RTPropertyNumericVariableEntry(Nothing, "a", 1.0#)
		Me.RtPropertyVariableNumericValueB = New RTPropertyNumericVariableEntry(Nothing, "b", 1.0#)
		Me.RtPropertyVariableNumericValueC = New RTPropertyNumericVariableEntry(Nothing, "c", 1.0#)
		Me.RtPropertyVariableNumericValueD = New RTPropertyNumericVariableEntry(Nothing, "d", 1.0#)
		Me.RtPropertyVariableNumericValueK = New RTPropertyNumericVariableEntry(Nothing, "k", 1.0#)

		With Me.RTPropertyCategoryAllgemein
			.addElement(Me.RtPropertyTextEntryID)
			.addElement(Me.RtPropertyTextEntryName)
		End With
		With Me.RTPropertyCategoryInput
			.addElement(Me.RtPropertyTextEntryType)
			.addElement(Me.RtPropertyTextEntrySignal)
			.addElement(Me.RtPropertyTextEntryKeepVariable)
			.addElement(Me.RtPropertyImageEntryInfoImage)
		End With
	End Sub

#End Region


#Region "Drawing/Shape"

	''' <summary>
	''' Colours follow a fixed priority: hovering or dragging wins over selection, which wins over
	''' the normal colours. OnPrint repeats the same choice.
	''' </summary>
	Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		Dim g As Graphics = e.Graphics
		Dim fc As Color
		Dim bc As Color
		Dim tc As Color
		If Me.isMouseInside OrElse Me.isDragging Then
			fc = Me.HoverForeColor
			bc = Me.HoverBackColor
			tc = Me.HoverTextColor
		Else
			If Me.Selected Then
				fc = Me.SelectedForeColor
				bc = Me.SelectedBackColor
				tc = Me.SelectedTextColor
			Else
				fc = Me.ForeColor
				bc = Me.BackColor
				tc = Me.TextColor
			End If
		End If
		'paint ellipse
		Using br As New SolidBrush(bc)
			' The filled ellipse covers the element's full bounds, the same ellipse OnDrawRegion
			' uses as the element's region.
			g.FillEllipse(br, New Rectangle(0, 0, Me.Width, Me.Height))
		End Using
		Dim pen As New Pen(fc, 2)
		g.DrawEllipse(pen, New Rectangle(0, 0, Me.Width, Me.Height))
		pen.Dispose()

		'paint triangle
		Dim up As Integer = CInt(Me.Height / 4)
		' The glyph is two parallel zigzag polylines on a grid of quarter heights and fifth
		' widths. For 40 by 40: up 10, middle 20, low 30, left 8, center 16, center2 24, right 32.
		' That gives the points (8,20)(16,10)(24,20)(32,10) for the upper line and
		' (8,30)(16,20)(24,30)(32,20) for the lower one.
		Dim middle As Integer = CInt(Me.Height / 2)
		Dim low As Integer = Me.Height - up

		Dim left As Integer = CInt(Me.Width / 5)
		Dim center As Integer = 2 * left
		Dim center2 As Integer = Me.Width - center
		Dim right As Integer = Me.Width - left

		Dim ptLeft1 As New Point(left, middle)
		Dim ptCenter1 As New Point(center, up)
		Dim ptCenter2 As New Point(center2, middle)
		Dim ptRight1 As New Point(right, up)

		Dim ptLeft2 As New Point(left, low)
		Dim ptCenter3 As New Point(center, middle)
		Dim ptCenter4 As New Point(center2, low)
		Dim ptRight2 As New Point(right, middle)

		Dim pts1() As Point = {ptLeft1, ptCenter1, ptCenter2, ptRight1}
		Dim pts2() As Point = {ptLeft2, ptCenter3, ptCenter4, ptRight2}

		Dim pen2 As New Pen(fc, 1)
		g.DrawLines(pen2, pts1)
		g.DrawLines(pen2, pts2)
		' Texts are then laid out around a rectangle 10 pixels larger on every side than the
		' element, so they keep clear of the outline.
		pen2.Dispose()

		'paint texts (name, signal, variables)
		Me.paintID_Name_Values(g, New Rectangle(-10, -10, Me.Width + 20, Me.Height + 20), Me.Font, tc)
	End Sub

	''' <summary>
	''' Assembles each side's text in the fixed order ID, name, values, joining parts with CRLF when
	''' they share a side. It then splits every side into lines and asks the document to repaint.
	''' For example, ID and name both at the bottom with values hidden give two bottom lines and one
	''' empty line for each other side. Painting only reads the cached arrays, so this must run
	''' after any change to these inputs.
	''' </summary>
	Public Sub updateInfoStrings()
		Dim topStr As String = ""
		Dim bottomStr As String = ""
		Dim leftStr As String = ""
		Dim rightStr As String = ""
		'ID
		Select Case _showID
			' No text for this item.
			Case TextAlignment.None
			Case TextAlignment.Top
				If topStr.Length = 0 Then
					topStr = Me.ID
				Else
					topStr &= vbCrLf & Me.ID
				End If
			Case TextAlignment.Bottom
				If bottomStr.Length = 0 Then
					bottomStr = Me.ID
				Else
					bottomStr &= vbCrLf & Me.ID
				End If
			Case TextAlignment.Left
				If leftStr.Length = 0 Then
					leftStr = Me.ID
				Else
					leftStr &= vbCrLf & Me.ID
				End If
			Case TextAlignment.Right
				If rightStr.Length = 0 Then
					rightStr = Me.ID
				Else
					rightStr &= vbCrLf & Me.ID
				End If
		End Select
		'Name
		Select Case _showName
			Case TextAlignment.None
			Case TextAlignment.Top
				If topStr.Length = 0 Then
					topStr = Me.Name
				Else
					topStr &= vbCrLf & Me.Name
				End If
			Case TextAlignment.Bottom
				If bottomStr.Length = 0 Then
					bottomStr = Me.Name
				Else
					bottomStr &= vbCrLf & Me.Name
				End If
			Case TextAlignment.Left
				If leftStr.Length = 0 Then
					leftStr = Me.Name
				Else
					leftStr &= vbCrLf & Me.Name
				End If
			Case TextAlignment.Right
				If rightStr.Length = 0 Then
					rightStr = Me.Name
				Else
					rightStr &= vbCrLf & Me.Name
				End If
		End Select
		'Values
		Select Case _showValues
			Case TextAlignment.None
			Case TextAlignment.Top
				If topStr.Length = 0 Then
					topStr = createValuesStr()
				Else
					topStr &= vbCrLf & createValuesStr()
				End If
			Case TextAlignment.Bottom
				If bottomStr.Length = 0 Then
					bottomStr = createValuesStr()
				Else
					bottomStr &= vbCrLf & createValuesStr()
				End If
			Case TextAlignment.Left
				If leftStr.Length = 0 Then
					leftStr = createValuesStr()
				Else
					leftStr &= vbCrLf & createValuesStr()
				End If
			Case TextAlignment.Right
				If rightStr.Length = 0 Then
					rightStr = createValuesStr()
				Else
					rightStr &= vbCrLf & createValuesStr()
				End If
		End Select

		' Splitting on the line feed separates the CRLF-joined parts. An empty side still yields
		' one empty element.
		Dim delim() As Char = vbLf.ToCharArray

		_topStrings = topStr.Split(delim)
		_bottomStrings = bottomStr.Split(delim)
		_leftStrings = leftStr.Split(delim)
		_rightStrings = rightStr.Split(delim)

		' Without a document there is nothing to repaint; the cached lines are still updated.
		If Not Me.Document Is Nothing Then Me.Document.Refresh()
	End Sub
#Region "print"

	''' <summary>
	''' Draws the cached lines around rect. Top lines stack upward so the last ends at rect's top
	''' edge; with font height 16, two lines and rect.Y of -10, they start at -42 and -26. Top and
	''' bottom lines are centred on the element's width. Left lines all start at one x chosen so the
	''' widest ends at rect's left edge; widths 30 and 50 with rect.X of -10 give -60. Left and
	''' right blocks are centred vertically.
	''' </summary>
	Sub paintID_Name_Values(ByVal g As Graphics, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
		Dim b As New SolidBrush(col)

		If _topStrings.Length > 0 Then
			Dim fheight As Integer = Me.Font.Height
			Dim startY As Integer = rect.Y - (fheight * _topStrings.Length)
			Dim i As Integer
			For i = 0 To _topStrings.Length - 1
				Dim sf As SizeF = g.MeasureString(_topStrings(i), Me.Font)
				Dim stringWidth As Integer = CInt(sf.Width)
				g.DrawString(_topStrings(i), Me.Font, b, CInt((Me.Width - stringWidth) / 2), startY + (fheight * i))
			Next i
		End If

		If _bottomStrings.Length > 0 Then
			Dim fheight As Integer = Me.Font.Height
			Dim startY As Integer = rect.Y + rect.Height

			Dim i As Integer
			For i = 0 To _bottomStrings.Length - 1
				Dim sf As SizeF = g.MeasureString(_bottomStrings(i), Me.Font)
				Dim stringWidth As Integer = CInt(sf.Width)
				g.DrawString(_bottomStrings(i), Me.Font, b, CInt((Me.Width - stringWidth) / 2), startY + (fheight * i))
			Next i
		End If

		If _leftStrings.Length > 0 Then
			Dim fheight As Integer = Me.Font.Height
			Dim startY As Integer = rect.Y + CInt(rect.Height / 2) _
			  - CInt((fheight * _leftStrings.Length) / 2)
			Dim startX As Integer = rect.X
			Dim i As Integer
			For i = 0 To _leftStrings.Length - 1
				Dim sf As SizeF = g.MeasureString(_leftStrings(i), Me.Font)
				Dim stringWidth As Integer = CInt(sf.Width)
				' Tracks the widest line so the whole left block shares one start position.
				If rect.X - stringWidth < startX Then startX = rect.X - stringWidth
			Next i
			For i = 0 To _leftStrings.Length - 1
				g.DrawString(_leftStrings(i), Me.Font, b, startX, startY + (fheight * i))
			Next i
		End If

		If _rightStrings.Length > 0 Then
			Dim fheight As Integer = Me.Font.Height
			Dim startY As Integer = rect.Y + CInt(rect.Height / 2) _
			  - CInt((fheight * _rightStrings.Length) / 2)
			Dim startX As Integer = rect.X + rect.Width

			Dim i As Integer
			For i = 0 To _rightStrings.Length - 1
				g.DrawString(_rightStrings(i), Me.Font, b, startX, startY + (fheight * i))
			Next i
		End If
	End Sub

	''' <summary>
	''' Creates a string for all Values like "a = 1".
	''' </summary>
	''' <returns>String with all variables.</returns>
    Public Function createValuesStr() As String
        ' Builds one "name = value" line per numeric parameter, in the formula's variable order,
        ' using each Variable property's ToString. The result is empty when there is no formula or
        ' no numeric variable. For a and k with values 2 and 0.5, the result is "a = 2", CRLF, "k
        ' = 0.5", with the decimal separator of the current culture.
        Dim str As String = ""

        If Formula Is Nothing Then Return str

        Dim list As ArrayList = Formula.VariablesToArray()

        Dim customStr As String = ""
        Dim o As Object
        For Each o In list
            If TypeOf o Is RTVariableNumericValue Then
                Dim var As RTVariableNumericValue = CType(o, RTVariableNumericValue)
                If var.Name.Equals("k") Then
                    customStr = "k = " & VariableK.ToString
                ElseIf var.Name.Equals("a") Then
                    customStr = "a = " & VariableA.ToString
                ElseIf var.Name.Equals("b") Then
                    customStr = "b = " & VariableB.ToString
                ElseIf var.Name.Equals("c") Then
                    customStr = "c = " & VariableC.ToString
                ElseIf var.Name.Equals("d") Then
                    customStr = "d = " & VariableD.ToString
                End If
                If str.Length = 0 Then
                    str = customStr
                Else
                    str &= vbCrLf & customStr
                End If
            End If
        Next
        Return str
    End Function
#End Region

	''' <summary>
	''' The element's region is the same ellipse that OnPaint fills.
	''' </summary>
	Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
		grPath.AddEllipse(New Rectangle(0, 0, Me.Width, Me.Height))
	End Sub

	''' <summary>
	''' Print counterpart of OnPaint for the C1 print document. Element-local coordinates are
	''' shifted by X - offsetX and Y - offsetY, because the print document expects page positions.
	''' The glyph grid is the same as on screen.
	''' </summary>
	Public Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
		Dim fc As Color
		Dim bc As Color
		Dim tc As Color
		If Me.isMouseInside OrElse Me.isDragging Then
			fc = Me.HoverForeColor
			bc = Me.HoverBackColor
			tc = Me.HoverTextColor
		Else
			If Me.Selected Then
				fc = Me.SelectedForeColor
				bc = Me.SelectedBackColor
				tc = Me.SelectedTextColor
			Else
				fc = Me.ForeColor
				bc = Me.BackColor
				tc = Me.TextColor
			End If
		End If
		'paint ellipse
		With doc
			' The outline is drawn 2 units wide over the background colour, matching the on-screen
			' pens.
			.RenderDirectEllipse(Me.X - offsetX, Me.Y - offsetY, Me.Width, Me.Height, fc, 2, bc)
		End With

		'paint triangle
		Dim up As Integer = CInt(Me.Height / 4)
		Dim middle As Integer = CInt(Me.Height / 2)
		Dim low As Integer = Me.Height - up

		Dim left As Integer = CInt(Me.Width / 5)
		Dim center As Integer = 2 * left
		Dim center2 As Integer = Me.Width - center
		Dim right As Integer = Me.Width - left

		Dim ptLeft1 As New Point(left + (Me.X - offsetX), middle + (Me.Y - offsetY))
		Dim ptCenter1 As New Point(center + (Me.X - offsetX), up + (Me.Y - offsetY))
		Dim ptCenter2 As New Point(center2 + (Me.X - offsetX), middle + (Me.Y - offsetY))
		Dim ptRight1 As New Point(right + (Me.X - offsetX), up + (Me.Y - offsetY))

		Dim ptLeft2 As New Point(left + (Me.X - offsetX), low + (Me.Y - offsetY))
		Dim ptCenter3 As New Point(center + (Me.X - offsetX), middle + (Me.Y - offsetY))
		Dim ptCenter4 As New Point(center2 + (Me.X - offsetX), low + (Me.Y - offsetY))
		Dim ptRight2 As New Point(right + (Me.X - offsetX), middle + (Me.Y - offsetY))

		Dim pts1() As Point = {ptLeft1, ptCenter1, ptCenter2, ptRight1}
		Dim pts2() As Point = {ptLeft2, ptCenter3, ptCenter4, ptRight2}

		With doc
			.RenderDirectPolyline(pts1, fc, 1)
			.RenderDirectPolyline(pts2, fc, 1)
		End With

		'paint texts (name, signal, variables)
		Me.printID_Name_Values(doc, New Rectangle(Me.X - offsetX - 10, Me.Y - offsetY - 10, Me.Width + 20, Me.Height + 20), Me.Font, tc)
	End Sub

	''' <summary>
	''' Follows the same layout as paintID_Name_Values but measures with the print document. Here
	''' the top and bottom lines are centred within rect's width rather than the element's width.
	''' Each line is rendered with its own measured width.
	''' </summary>
	Sub printID_Name_Values(ByVal doc As C1.C1PrintDocument.C1PrintDocument, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
		If _topStrings.Length > 0 Then
			Dim fheight As Integer = f.Height
			Dim startY As Integer = rect.Y - (fheight * _topStrings.Length)
			Dim i As Integer
			Dim w As Integer
			For i = 0 To _topStrings.Length - 1
				w = doc.MeasureDirectText(_topStrings(i), Nothing, f).Width
				doc.RenderDirectText(rect.X + CInt((rect.Width - w) / 2), startY + (fheight * i), _topStrings(i), w, f, col, C1.C1PrintDocument.AlignHorzEnum.Center)
			Next i
		End If

		If _bottomStrings.Length > 0 Then
			Dim fheight As Integer = f.Height
			Dim startY As Integer = rect.Y + rect.Height

			Dim i As Integer
			Dim w As Integer
			For i = 0 To _bottomStrings.Length - 1
				w = doc.MeasureDirectText(_bottomStrings(i), Nothing, f).Width
				doc.RenderDirectText(rect.X + CInt((rect.Width - w) / 2), startY + (fheight * i), _bottomStrings(i), w, f, col, C1.C1PrintDocument.AlignHorzEnum.Center)
			Next i
		End If

		If _leftStrings.Length > 0 Then
			Dim fheight As Integer = Me.Font.Height
			Dim startY As Integer = rect.Y + CInt(rect.Height / 2) _
			  - CInt((fheight * _leftStrings.Length) / 2)
			Dim startX As Integer = rect.X
			Dim i As Integer
			Dim w As Integer
			For i = 0 To _leftStrings.Length - 1
				w = doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width
				If rect.X - w < startX Then startX = rect.X - w
			Next i
			For i = 0 To _leftStrings.Length - 1
				w = doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width
				doc.RenderDirectText(startX, startY + (fheight * i), _leftStrings(i), w, f, col, C1.C1PrintDocument.AlignHorzEnum.Left)
			Next i
		End If

		If _rightStrings.Length > 0 Then
			Dim fheight As Integer = Me.Font.Height
			Dim startY As Integer = rect.Y + CInt(rect.Height / 2) _
			  - CInt((fheight * _rightStrings.Length) / 2)
			Dim startX As Integer = rect.X + rect.Width

			Dim i As Integer
			Dim w As Integer
			For i = 0 To _rightStrings.Length - 1
				w = doc.MeasureDirectText(_rightStrings(i), Nothing, f).Width
				doc.RenderDirectText(startX, startY + (fheight * i), _rightStrings(i), w, f, col, C1.C1PrintDocument.AlignHorzEnum.Left)
			Next i
		End If

	End Sub
#End Region


#Region "Events"

	''' <summary>
	''' Selecting shows every child graphic element, connection points included, and brings the
	''' element to the front. Deselecting hides them all again.
	''' </summary>
	Private Sub RTSumPoint_SelectedChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.SelectedChanged
		If Me.Selected Then
			'RTSumPoint selektiert -> alle Connection Points anzeigen
			Dim sub_elem As GraphicElement
			For Each sub_elem In Me.GraphicElements
				sub_elem.Visible = True
			Next
			If Not Me.Document Is Nothing Then Me.Document.ToFront(Me)
		Else
			'RTSumPoint nicht selektiert -> Connection Points  ausblenden
			Dim sub_elem As GraphicElement
			For Each sub_elem In Me.GraphicElements
				sub_elem.Visible = False
			Next
		End If
	End Sub

	''' <summary>
	''' Hovering shows the connection points only while unselected, because selection already shows
	''' them.
	''' </summary>
	Private Sub RTSumPoint_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseEnter
		If Not Selected Then
			Dim cp As ConnectionPoint
			For Each cp In Me.ConnectionPoints
				CType(cp, RTConnectionPoint).Visible = True
			Next
			If Not Me.Document Is Nothing Then Me.Document.Refresh()
		End If
	End Sub

	''' <summary>
	''' Leaving hides the points again unless the element is selected, in which case they stay
	''' visible.
	''' </summary>
	Private Sub RTSumPoint_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseLeave
		If Not Selected Then
			Dim cp As ConnectionPoint
			For Each cp In Me.ConnectionPoints
				CType(cp, RTConnectionPoint).Visible = False
			Next
			If Not Me.Document Is Nothing Then Me.Document.Refresh()
		End If
	End Sub

	Private Sub RTSumPoint_Connecting(ByVal sender As Object, ByVal e As ConnectionEventArgs) Handles MyBase.Connecting
		Dim peer As PathElement = CType(e.pp.Parent, PathElement)
	End Sub

	''' <summary>
	''' Stops a pending hide from an earlier drag-leave, so the points stay visible while a drag is
	''' over the element again.
	''' </summary>
	Private Sub RTSumPoint_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.DragEnter
		connectionPointTimer.Stop()
		If Not Selected Then
			Dim cp As ConnectionPoint
			For Each cp In Me.ConnectionPoints
				CType(cp, RTConnectionPoint).Visible = True
			Next
			If Not Me.Document Is Nothing Then Me.Document.Refresh()
		End If
	End Sub

	Private Sub RTSumPoint_DragLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.DragLeave
		If Not Selected Then
			' Hiding is delayed by the timer, so the points stay visible for about a second after
			' the drag leaves.
			connectionPointTimer.Start()
		End If
	End Sub

	Private Sub RTSumPoint_DragEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal exclude As GraphicElement) Handles MyBase.DragEnd
		If Not Selected Then
			' Same delayed hide as DragLeave, used when the drag finishes anywhere.
			connectionPointTimer.Start()
		End If
	End Sub

	Private Sub connectionPointTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles connectionPointTimer.Tick
		' Stopping first makes each Start produce at most one hide.
		connectionPointTimer.Stop()
		If Not Selected Then
			Dim cp As ConnectionPoint
			For Each cp In Me.ConnectionPoints
				CType(cp, RTConnectionPoint).Visible = False
			Next
			Me.Document.Refresh()
		End If
	End Sub

	Private Sub RTSumPoint_OpeningContextMenu(ByVal sender As GraphicElement, ByVal cm As C1.Win.C1Command.C1ContextMenu, ByVal x As Integer, ByVal y As Integer) Handles MyBase.OpeningContextMenu
		Dim strName As String = "RTInput - " & sender.ID
	End Sub

#End Region


#Region "SERIALIZE METHODS"

	''' <summary>
	''' Serializes the XML attributes which belong to the element itself.
	''' </summary>
	''' <param name="writer">The XML writer.</param>
	Overrides Sub saveXMLAttributes(ByVal writer As XmlTextWriter)
		' Writes the alignments, the type and the signal as integers. A parameter's value,
		' dimension and slider position are written only if the current formula has that variable,
		' after fresh dimension and slider values are pulled from the RT entries. Numbers use
		' ToString under the current culture, which matches the Double.Parse used when loading.
		MyBase.saveXMLAttributes(writer)

		writer.WriteAttributeString("showID", CInt(Me._showID).ToString)
		writer.WriteAttributeString("showName", CInt(Me._showName).ToString)
		writer.WriteAttributeString("showValues", CInt(Me._showValues).ToString)

		writer.WriteAttributeString("inputType", CInt(Me.InputType).ToString)
		writer.WriteAttributeString("inputSignal", CInt(Me.InputSignal).ToString)

		If Not Formula Is Nothing Then
			' Needs the five RT parameter entries to exist, because their Dimension and slider
			' values are read here.
			updateRTEntryPropertyVariables()
			If Formula.existVariable("a") Then
				writer.WriteAttributeString("variableA", VariableA.ToString)
				writer.WriteAttributeString("variableADim", _rtEntryDimensionVariableA.ToString)
				writer.WriteAttributeString("variableASlider", _rtEntrySliderValueVariableA.ToString)
			End If
			If Formula.existVariable("b") Then
				writer.WriteAttributeString("variableB", VariableB.ToString)
				writer.WriteAttributeString("variableBDim", _rtEntryDimensionVariableB.ToString)
				writer.WriteAttributeString("variableBSlider", _rtEntrySliderValueVariableB.ToString)
			End If
			If Formula.existVariable("c") Then
				writer.WriteAttributeString("variableC", VariableC.ToString)
				writer.WriteAttributeString("variableCDim", _rtEntryDimensionVariableC.ToString)
				writer.WriteAttributeString("variableCSlider", _rtEntrySliderValueVariableC.ToString)
			End If
			If Formula.existVariable("d") Then
				writer.WriteAttributeString("variableD", VariableD.ToString)
				writer.WriteAttributeString("variableDDim", _rtEntryDimensionVariableD.ToString)
				writer.WriteAttributeString("variableDSlider", _rtEntrySliderValueVariableD.ToString)
			End If
			If Formula.existVariable("k") Then
				writer.WriteAttributeString("variableK", VariableK.ToString)
				writer.WriteAttributeString("variableKDim", _rtEntryDimensionVariableK.ToString)
				writer.WriteAttributeString("variableKSlider", _rtEntrySliderValueVariableK.ToString)
			End If
        End If

        ' Written as the Boolean's text, which loadXMLAttributes reads back with Boolean.Parse.
        writer.WriteAttributeString("keepVariable", "" & KeepVariable.ToString)

        ' The transformation number is saved so the rule strings keep using the same suffix after
        ' reloading.
        writer.WriteAttributeString("transformationIDNum", "" & TransformationIDNumber)
    End Sub

    ''' <summary>
    ''' Reads the XML attributes which are important for 
    ''' this element itself.
    ''' </summary>
    ''' <param name="reader">The XML reader.</param>
    Overrides Sub loadXMLAttributes(ByVal reader As XmlTextReader)
        ' Every attribute is optional, and a missing one keeps the constructor default. Type and
        ' signal go through their properties so the formula and its entries are rebuilt. The
        ' signal is set before the parameters, so the formula they belong to is already in place
        ' when their setters push values into the entries.
        MyBase.loadXMLAttributes(reader)
        If Not reader.GetAttribute("showID") Is Nothing Then
            ' Alignments go straight into the fields without touching the list entries;
            ' postLoadingXML rebuilds the text lines from them.
            Me._showID = CType(Integer.Parse(reader.GetAttribute("showID")), TextAlignment)
        End If
        If Not reader.GetAttribute("showName") Is Nothing Then
            Me._showName = CType(Integer.Parse(reader.GetAttribute("showName")), TextAlignment)
        End If
        If Not reader.GetAttribute("showValues") Is Nothing Then
            Me._showValues = CType(Integer.Parse(reader.GetAttribute("showValues")), TextAlignment)
        End If

        If Not reader.GetAttribute("inputType") Is Nothing Then
            Me.InputType = CType(Integer.Parse(reader.GetAttribute("inputType")), RTInputType)
        End If
        If Not reader.GetAttribute("inputSignal") Is Nothing Then
            Me.InputSignal = CType(Integer.Parse(reader.GetAttribute("inputSignal")), RTInputSignal)
        End If

        If Not reader.GetAttribute("variableA") Is Nothing Then
            VariableA = Double.Parse(reader.GetAttribute("variableA"))
            ' Dimension and slider are read only together with their variable, mirroring how
            ' saveXMLAttributes writes them.
            If Not reader.GetAttribute("variableADim") Is Nothing Then
                _rtEntryDimensionVariableA = Integer.Parse(reader.GetAttribute("variableADim"))
            End If
            If Not reader.GetAttribute("variableASlider") Is Nothing Then
                _rtEntrySliderValueVariableA = Integer.Parse(reader.GetAttribute("variableASlider"))
            End If
        End If
        If Not reader.GetAttribute("variableB") Is Nothing Then
            VariableB = Double.Parse(reader.GetAttribute("variableB"))
            If Not reader.GetAttribute("variableBDim") Is Nothing Then
                _rtEntryDimensionVariableB = Integer.Parse(reader.GetAttribute("variableBDim"))
            End If
            If Not reader.GetAttribute("variableBSlider") Is Nothing Then
                _rtEntrySliderValueVariableB = Integer.Parse(reader.GetAttribute("variableBSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableC") Is Nothing Then
            VariableC = Double.Parse(reader.GetAttribute("variableC"))
            If Not reader.GetAttribute("variableCDim") Is Nothing Then
                _rtEntryDimensionVariableC = Integer.Parse(reader.GetAttribute("variableCDim"))
            End If
            If Not reader.GetAttribute("variableCSlider") Is Nothing Then
                _rtEntrySliderValueVariableC = Integer.Parse(reader.GetAttribute("variableCSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableD") Is Nothing Then
            VariableD = Double.Parse(reader.GetAttribute("variableD"))
            If Not reader.GetAttribute("variableDDim") Is Nothing Then
                _rtEntryDimensionVariableD = Integer.Parse(reader.GetAttribute("variableDDim"))
            End If
            If Not reader.GetAttribute("variableDSlider") Is Nothing Then
                _rtEntrySliderValueVariableD = Integer.Parse(reader.GetAttribute("variableDSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableK") Is Nothing Then
            VariableK = Double.Parse(reader.GetAttribute("variableK"))
            If Not reader.GetAttribute("variableKDim") Is Nothing Then
                _rtEntryDimensionVariableK = Integer.Parse(reader.GetAttribute("variableKDim"))
            End If
            If Not reader.GetAttribute("variableKSlider") Is Nothing Then
                _rtEntrySliderValueVariableK = Integer.Parse(reader.GetAttribute("variableKSlider"))
            End If
        End If

        If Not reader.GetAttribute("keepVariable") Is Nothing Then
            ' Text that Boolean.Parse rejects is ignored, so KeepVariable keeps its current value.
            Try
                KeepVariable = Boolean.Parse(reader.GetAttribute("keepVariable"))
            Catch e As Exception
            End Try
        End If
        If Not reader.GetAttribute("transformationIDNum") Is Nothing Then
            TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))
        End If
    End Sub
    ''' <summary>
    ''' Updates the value properties for Dimension and SliderValue
    ''' regarding the assigned values.
    ''' </summary>
    Public Sub updateRTPropertyNumericValues()
        ' Pushes the cached dimension and slider position into all five RT entries, whether or not
        ' the formula uses that variable. _suppressSliderValueChanged is set on each entry before
        ' its Dimension and slider value are assigned. All five entries must exist.
        With _rtEntryVariableA
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableA
            .SliderProperty.Value = _rtEntrySliderValueVariableA
        End With
        With _rtEntryVariableB
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableB
            .SliderProperty.Value = _rtEntrySliderValueVariableB
        End With
        With _rtEntryVariableC
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableC
            .SliderProperty.Value = _rtEntrySliderValueVariableC
        End With
        With _rtEntryVariableD
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableD
            .SliderProperty.Value = _rtEntrySliderValueVariableD
        End With
        With _rtEntryVariableK
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableK
            .SliderProperty.Value = _rtEntrySliderValueVariableK
        End With
    End Sub
    ''' <summary>
    ''' Updates the value properties for Dimension and SliderValue
    ''' regarding the entry values.
    ''' </summary>
    Public Sub updateRTEntryPropertyVariables()
        ' Reverse direction of updateRTPropertyNumericValues: it reads the live Dimension and
        ' slider position from all five RT entries into the cached fields.
        With _rtEntryVariableA
            _rtEntryDimensionVariableA = .Dimension
            _rtEntrySliderValueVariableA = CInt(.SliderProperty.Value)
        End With
        With _rtEntryVariableB
            _rtEntryDimensionVariableB = .Dimension
            _rtEntrySliderValueVariableB = CInt(.SliderProperty.Value)
        End With
        With _rtEntryVariableC
            _rtEntryDimensionVariableC = .Dimension
            _rtEntrySliderValueVariableC = CInt(.SliderProperty.Value)
        End With
        With _rtEntryVariableD
            _rtEntryDimensionVariableD = .Dimension
            _rtEntrySliderValueVariableD = CInt(.SliderProperty.Value)
        End With
        With _rtEntryVariableK
            _rtEntryDimensionVariableK = .Dimension
            _rtEntrySliderValueVariableK = CInt(.SliderProperty.Value)
        End With
    End Sub
    ''' <summary>
    ''' Links the endpoints after deserializing the information.
    ''' </summary>
    Overrides Sub postLoadingXML()
		' Order matters: connection points are bound first, then the restored dimension and slider
		' values reach the RT entries, and finally the text lines are rebuilt from the loaded
		' fields.
		attachConnectionPoints()
		updateRTPropertyNumericValues()
		updateInfoStrings()
	End Sub
	''' <summary>
	''' Clones the element's data - needed for the copy/paste routine.
	''' </summary>
	Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
		' Copies this element's settings onto master, the new copy. The copy's connection points
		' are bound first. Alignments go straight into its fields and list entries. Type, signal,
		' keep-variable and parameters go through setters, so the copy's formula and entries
		' follow. Then the cached dimension and slider values are pushed into the copy's RT
		' entries and its text lines are rebuilt.
		MyBase.CloneDataImpl(master) 'first call base function

		'now copy all specific data from me to master
		Dim Rtmaster As RTInput = CType(master, RTInput)
		With Rtmaster
			.attachConnectionPoints()

			._showID = _showID
			._showName = _showName
			._showValues = _showValues
			' Each alignment's numeric value is used as the list index, as in createAll.
			If Not .PropertyListEntryShowID Is Nothing Then .PropertyListEntryShowID.Value = .PropertyListEntryShowID.ListProperty.Items(_showID)
			If Not .PropertyListEntryShowName Is Nothing Then .PropertyListEntryShowName.Value = .PropertyListEntryShowName.ListProperty.Items(_showName)
			If Not .PropertyListEntryShowValues Is Nothing Then .PropertyListEntryShowValues.Value = .PropertyListEntryShowValues.ListProperty.Items(_showValues)

            .InputType = InputType
            ' The signal is set before the parameters, so the copy's formula and parameter entries
            ' exist when the parameter setters mirror the values.
            .InputSignal = InputSignal
            .KeepVariable = KeepVariable
            .VariableA = VariableA
            .VariableB = VariableB
            .VariableC = VariableC
            .VariableD = VariableD
            .VariableK = VariableK
            ._rtEntryDimensionVariableA = _rtEntryDimensionVariableA
            ._rtEntryDimensionVariableB = _rtEntryDimensionVariableB
            ._rtEntryDimensionVariableC = _rtEntryDimensionVariableC
            ._rtEntryDimensionVariableD = _rtEntryDimensionVariableD
            ._rtEntryDimensionVariableK = _rtEntryDimensionVariableK
            ._rtEntrySliderValueVariableA = _rtEntrySliderValueVariableA
            ._rtEntrySliderValueVariableB = _rtEntrySliderValueVariableB
            ._rtEntrySliderValueVariableC = _rtEntrySliderValueVariableC
            ._rtEntrySliderValueVariableD = _rtEntrySliderValueVariableD
            ._rtEntrySliderValueVariableK = _rtEntrySliderValueVariableK

			' Runs on the copy after its cached fields are filled; otherwise its RT entries would
			' keep their own defaults.
			.updateRTPropertyNumericValues()
			.updateInfoStrings()

			.TransformationIDNumber = TransformationIDNumber
        End With
	End Sub

	Overrides Function Clone() As Object
		' A new element on the same document is recorded as CloneHolder before CloneDataImpl
		' copies the settings into it.
		Dim sl As New RTInput(Me.Document)
		Me.CloneHolder = sl
		Me.CloneDataImpl(sl)
		Return sl
	End Function


	''' <summary>
	''' Re-centres the connection points on the element's edges; 40 by 40 gives (20,0), (0,20),
	''' (40,20) and (20,40). Points not bound yet are skipped.
	''' </summary>
	Private Sub RTInput_Resize(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.Resize
		If Not topCP Is Nothing Then
			topCP.MidPoint = New Point(Me.Width / 2, 0)
		End If
		If Not leftCP Is Nothing Then
			leftCP.MidPoint = New Point(0, Me.Height / 2)
		End If
		If Not rightCP Is Nothing Then
			rightCP.MidPoint = New Point(Me.Width, Me.Height / 2)
		End If
		If Not bottomCP Is Nothing Then
			bottomCP.MidPoint = New Point(Me.Width / 2, Me.Height)
		End If
	End Sub

#End Region

#Region "Transformation"
	''' <summary>
	''' Represents the ID number of this element in a transformation process.
	''' </summary>
	Public Property TransformationIDNumber() As Integer
		Get
			Return _transformationIDNumber
		End Get
		Set(ByVal Value As Integer)
			_transformationIDNumber = Value
		End Set
	End Property
	''' <summary>
	''' Returns the inner transformation id.
	''' </summary>
	Public Function getInnerTransformationID() As String
		' A reference input is always the symbol w. A disturbance is a subscripted z carrying
		' TransformationIDNumber, so number 3 gives \!\(z\_3\). Other types give an empty string.
		Dim str As String = ""
		If InputType = RTInputType.REFERENCE Then
			str = "w"
		ElseIf InputType = RTInputType.DISTURBANCE Then
			str = "\!\(z\_" & TransformationIDNumber & "\)"
		End If
		Return str
	End Function
	''' <summary>
	''' Returns the substition string of the inner ID to the 
	''' element's ID.
	''' </summary>
	Public Function getSubstitutionFromInnerTransformationIDToID() As String
		' Produces a Mathematica rule from the inner symbol to the element's ID, for example w ->
		' E1 for an element whose ID is E1.
		Dim str As String = getInnerTransformationID() & " -> " & Me.ID
		Return str
	End Function
	''' <summary>
	''' Returns the substition string of the inner ID to the 
	''' element's name. If the name is empty, the ID is returned.
	''' </summary>
	Public Function getSubstitutionFromInnerTransformationIDToName() As String
		' Uses the name when one is set; otherwise it falls back to a subscripted w or z with the
		' element's ID, so for ID E1 a disturbance maps to \!\(z\_E1\).
		Dim str As String = getInnerTransformationID() & " -> "
		If Not Me.Name Is Nothing AndAlso Me.Name.Length > 0 Then
			str &= Me.Name
		Else
			If InputType = RTInputType.REFERENCE Then
				str &= "\!\(w\_" & Me.ID & "\)"
			ElseIf InputType = RTInputType.DISTURBANCE Then
				str &= "\!\(z\_" & Me.ID & "\)"
			End If
		End If

		Return str
	End Function
	''' <summary>
	''' Returns the substition string of the inner ID to the 
	''' element's transfer function name. If the name is empty, the ID is returned.
	''' </summary>
	Public Function getSubstitutionFromInnerTransformationIDToTransferFunctionID() As String
		' A reference maps to one shared transfer-function symbol, while a disturbance's symbol
		' carries the element's ID.
		Dim str As String = getInnerTransformationID() & " -> "
		If InputType = RTInputType.REFERENCE Then
			str &= "\!\(W\+_\)"
		ElseIf InputType = RTInputType.DISTURBANCE Then
			str &= "\!\(Z\+_\_" & Me.ID & "\)"
		End If
		Return str
	End Function
	''' <summary>
	''' Returns the substition string of outer variables to inner variables.
	''' </summary>
	Public Function getSubstitutionFromVariableToInnerVariable() As String
		' Renames each positional placeholder to one carrying this element's transformation
		' number. With two variables and number 2, the result is \!\(v\_1\) -> \!\(v\_1\_2\),
		' \!\(v\_2\) -> \!\(v\_2\_2\). Formula must be set.
		Dim subStr As String = ""

		Dim newSubStr As String = ""
		Dim vars As ArrayList = Formula.VariablesToArray


		Dim i As Integer
		Dim var As RTVariable
		For Each var In vars
			' The 1-based position is found with IndexOf, which matches the loop position as long
			' as each variable object occurs once in the list.
			i = vars.IndexOf(var)
			i += 1
			newSubStr = "\!\(v\_" & i & "\) -> \!\(v\_" & i & "\_" & TransformationIDNumber & "\)"
			If subStr.Length = 0 Then
				subStr = newSubStr
			Else
				subStr &= ", " & newSubStr
			End If
		Next

		Return subStr
	End Function
	''' <summary>
	''' Returns the inner formula.
	''' </summary>
	''' <param name="mk">The mathkernel to calculate the formula.</param>
	Public Function getInnerFormula(mk As Wolfram.NETLink.MathKernel) As String
		' Applies the renaming rules to the formula's expression with the Mathematica /. operator
		' and evaluates the result on the kernel in OutputForm. When KeepVariable is False, a
		' second evaluation replaces the renamed placeholders with the current numeric values.
		' When it is True, the variables stay symbolic.
		Dim mma As String
		Dim subStr As String = getSubstitutionFromVariableToInnerVariable()
		mma = "" & Formula.Expression & " /. {" & subStr & "}"
		Dim result As String = ""
		With mk
			.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.OutputForm
			.Compute(mma)
			result = CStr(.Result)
		End With
		If Not KeepVariable Then
			subStr = getSubstitutionFromInnerVariablesToValues()
			mma = "" & result & " /. {" & subStr & "}"
			With mk
				.ResultFormat = Wolfram.NETLink.MathKernel.ResultFormatType.OutputForm
				.Compute(mma)
				result = CStr(.Result)
			End With
		End If
		Return result
	End Function
	''' <summary>
	''' Returns a list of v1,v2... separated by a comma.
	''' </summary>
	Public Function getListOfInnerVariables() As String
		' Lists the renamed placeholders without spaces, for example \!\(v\_1\_2\),\!\(v\_2\_2\)
		' for two variables and number 2. Formula must be set.
		Dim list As ArrayList = Formula.VariablesToArray
		Dim str As String = ""
		Dim i As Integer
		Dim var As RTVariableNumericValue
		For Each var In list
			i = list.IndexOf(var)
			i += 1
			If str.Length = 0 Then
				str = "\!\(v\_" & i & "\_" & TransformationIDNumber & "\)"
			Else
				str &= ",\!\(v\_" & i & "\_" & TransformationIDNumber & "\)"
			End If
		Next
		Return str
	End Function
	''' <summary>
	''' Creates a substitution of an inner transformation id to a formula in s.
	''' </summary>
	''' <param name="mk">The mathkernel to calculate the formula.</param>
	Public Function getSubstitutionFromInnerTransformationToFormulaInS(mk As Wolfram.NETLink.MathKernel) As String
		' Wraps the evaluated formula in parentheses after the inner symbol, for example w ->
		' (result).
		Dim str As String = getInnerTransformationID() & " -> ("
		str &= getInnerFormula(mk) & ")"
		Return str
	End Function

	''' <summary>
	''' Formats with 16 decimals and no grouping or leading zero, turns a comma separator into a
	''' dot, then trims trailing zeros and spaces. 2.5 becomes 2.5, 3 becomes 3. and then 3.0, and
	''' 0.5 becomes .5 and then 0.5. The output always uses a dot, whatever the culture.
	''' </summary>
	Public Function getDoubleString(d As Double) As String
		Dim str As String = FormatNumber(d, 16, TriState.False, TriState.False, TriState.False)
		str = str.Replace(",", ".")
		str = str.TrimEnd("0 ".ToCharArray)
		If str.EndsWith(".") Then str &= "0"
		If str.StartsWith(".") Then str = "0" & str
		Return str
	End Function
	''' <summary>
	''' Returns a the substitution of variables with values.
	''' </summary>
	Public Function getSubstitutionFromInnerVariablesToValues() As String
		' Rules from each renamed placeholder to its current value, for example \!\(v\_1\_2\) ->
		' 2.5. A variable whose name is not a, b, c, d or k gets a rule with nothing after the
		' arrow.
		Dim subStr As String = ""
		Dim newSubStr As String = ""

		Dim vars As ArrayList = Formula.VariablesToArray
		Dim i As Integer
		Dim var As RTVariableNumericValue
		For Each var In vars
			i = vars.IndexOf(var)
			i += 1
			newSubStr = "\!\(v\_" & i & "\_" & TransformationIDNumber & "\) -> "
			If var.Name.Equals("a") Then
				newSubStr &= getDoubleString(VariableA)
			ElseIf var.Name.Equals("b") Then
				newSubStr &= getDoubleString(VariableB)
			ElseIf var.Name.Equals("c") Then
				newSubStr &= getDoubleString(VariableC)
			ElseIf var.Name.Equals("d") Then
				newSubStr &= getDoubleString(VariableD)
			ElseIf var.Name.Equals("k") Then
				newSubStr &= getDoubleString(VariableK)
			End If
			If subStr.Length = 0 Then
				subStr = newSubStr
			Else
				subStr &= ", " & newSubStr
			End If
		Next
		Return subStr
	End Function

	''' <summary>
	''' Same pairing as getSubstitutionFromInnerVariablesToValues, but written as assignments ending
	''' in semicolons, one per line, for example \!\(v\_1\_2\) = 2.5;.
	''' </summary>
	Public Function getSettingsFromInnerVariablesToValues() As String
		Dim subStr As String = ""
		Dim newSubStr As String = ""

		Dim vars As ArrayList = Formula.VariablesToArray
		Dim i As Integer
		Dim var As RTVariableNumericValue
		For Each var In vars
			i = vars.IndexOf(var)
			i += 1
			newSubStr = "\!\(v\_" & i & "\_" & TransformationIDNumber & "\) = "
			If var.Name.Equals("a") Then
				newSubStr &= getDoubleString(VariableA)
			ElseIf var.Name.Equals("b") Then
				newSubStr &= getDoubleString(VariableB)
			ElseIf var.Name.Equals("c") Then
				newSubStr &= getDoubleString(VariableC)
			ElseIf var.Name.Equals("d") Then
				newSubStr &= getDoubleString(VariableD)
			ElseIf var.Name.Equals("k") Then
				newSubStr &= getDoubleString(VariableK)
			End If
			If subStr.Length = 0 Then
				subStr = newSubStr & ";"
			Else
				subStr &= vbCrLf & newSubStr & ";"
			End If
		Next
		Return subStr
	End Function

	Public Overrides Sub OnIDChanged(sender As GraphicElement, e As System.EventArgs)
		MyBase.OnIDChanged(sender, e)
		' The ID may appear in the cached text lines, so they are rebuilt after the base handling.
		updateInfoStrings()
	End Sub

	Public Overrides Sub OnNameChanged(sender As GraphicElement, e As System.EventArgs)
		MyBase.OnNameChanged(sender, e)
		' The name may appear in the cached text lines, so they are rebuilt after the base
		' handling.
		updateInfoStrings()
	End Sub

#End Region

End Class
