' Defines a diagram block for control-engineering transfer functions. The block is a box of
' 120x60, or 60x120 when vertical, that picks a formula by its element type, stores nine numeric
' parameters, and paints its type picture, a strip of parameter icons and optional ID, name and
' value text around itself. Two sets of property entries share the same backing fields: the
' editor's panel entries and the entries of the RT lexicon, which also notify an attached
' simulator. Changing the type runs setFormula, which decides which parameter entries appear, and
' setElementImage, which redraws every picture. The MathKernel helpers rename the formula's
' variables per block by TransformationIDNumber and, when KeepVariable is off, replace them with
' the stored numbers. XML loading goes through the property setters, and postLoadingXML must
' follow to rebind connection points and restore slider state.
Option Strict Off
Option Explicit On 
Imports GraphicEditorLibIII
Imports System.Drawing
Imports System.Drawing.Color
Imports Wolfram.NETLink
Imports C1.Win.C1Input
Imports C1.Win.C1Command
Imports C1.C1PrintDocument


''' <summary>
''' The overrides below extend the base element's property creation, painting, printing, region, XML
''' and cloning steps; the block-specific state lives in the fields of this class.
''' </summary>
Public Class RTElement
    Inherits GraphicEditorLibIII.BaseElementConnectable

    ''' <summary>
    ''' Raised by the ElementType setter only on a real change, after OnElementTypeChanged and
    ''' before the entries, formula and images are updated. The list handler
    ''' _entryType_PropertyChanged does not go through the setter and so does not raise it.
    ''' </summary>
    Public Event ElementTypeChanged(ByVal sender As RTElement, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised by the KeepVariable setter only when the value flips, right after
    ''' OnKeepVariableChanged and before the entries and the lexicon editability are updated.
    ''' </summary>
    Public Event KeepVariableChanged(ByVal sender As RTElement, ByVal e As EventArgs)

    ''' <summary>
    ''' Raised by the ElementPart setter only on a real change, before the panel list and the
    ''' lexicon text are synced to the new part.
    ''' </summary>
    Public Event ElementPartChanged(ByVal sender As RTElement, ByVal e As EventArgs)

    ''' <summary>
    ''' Serves as a one-shot delay for hiding connection points after a drag leaves or ends.
    ''' createAll sets its Interval to 1000 ms, and the Tick handler stops it first, so it fires
    ''' once per Start.
    ''' </summary>
    Protected WithEvents connectionPointTimer As New System.Windows.Forms.Timer

    ' connection points
    Friend topleftCP As RTConnectionPoint
    ''' <summary>
    ''' The eight named points are filled either by initializeComponents when they are first created
    ''' or by attachConnectionPoints, which reads them back by index 0 to 7 in the order top-left,
    ''' top, top-right, left, right, bottom-left, bottom, bottom-right.
    ''' </summary>
    Friend topCP As RTConnectionPoint
    Friend toprightCP As RTConnectionPoint
    Friend leftCP As RTConnectionPoint
    Friend rightCP As RTConnectionPoint
    Friend bottomleftCP As RTConnectionPoint
    Friend bottomCP As RTConnectionPoint
    Friend bottomrightCP As RTConnectionPoint

    ''' <summary>
    ''' Both constructors end in createAll, so the default type, colors, size and label placement
    ''' are the same whether or not a document is given.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        createAll()
    End Sub
    ''' <summary>
    ''' With a document, the image lookups in setElementImage and in the entry setters can find
    ''' their image lists; without one, those steps return early and the block has no pictures until
    ''' postCloning or a later type change.
    ''' </summary>
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

    ' initializes normal values 
    Public Sub createAll()
        ' set formula
        setFormula()

        ' Show Variables
        KeepVariable = True

        ' Orientation
        Me.Orientation = RTOrientation.RT_HORIZONTAL

        ' set Visible time to 1 second
        connectionPointTimer.Interval = 1000
        ' set fore- and backcolor
        Me.ForeColor = Color.Black
        ' The selected and hover foregrounds stay black like ForeColor; only the background
        ' changes, from white to yellow, which is what OnPaint uses to show the hover or selection
        ' state.
        Me.SelectedForeColor = Color.Black
        Me.HoverForeColor = Color.Black

        Me.BackColor = Color.White
        ' The yellow for selection and for hover is the same, so on screen the two states look
        ' alike; OnPaint still gives hover or dragging precedence when choosing colors.
        Me.SelectedBackColor = Color.Yellow
        Me.HoverBackColor = Color.Yellow

        ' set size
        Me.Size = New Size(120, 60)
        ' don't resize manually
        Me.Resizable = False

        ' Font
        Me.Font = New Font("Arial", 10)

        ' Show ID, Name, Values 
        _showID = TextAlignment.Bottom
        ' _showID and _showName both default to Bottom, so updateInfoStrings stacks the ID, then
        ' the name, under the block. The parameter values start hidden.
        _showName = TextAlignment.Bottom
        _showValues = TextAlignment.None

        ' These entries exist only after createProperties. Their items Nein, Oben, Unten, Links,
        ' Rechts are in TextAlignment order, so indexing Items by the stored alignment selects the
        ' matching text; for example, Bottom picks Unten. The checks skip this while the entries
        ' are not built yet.
        If Not PropertyListEntryShowID Is Nothing Then
            PropertyListEntryShowID.Value = PropertyListEntryShowID.ListProperty.Items(_showID)
        End If
        If Not PropertyListEntryShowName Is Nothing Then
            PropertyListEntryShowName.Value = PropertyListEntryShowName.ListProperty.Items(_showName)
        End If
        If Not PropertyListEntryShowValues Is Nothing Then
            PropertyListEntryShowValues.Value = PropertyListEntryShowValues.ListProperty.Items(_showValues)
        End If
    End Sub
    Public Sub initializeComponents()
        Dim cp As RTConnectionPoint

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(0, 0)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        topleftCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width / 2, 0)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        topCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width, 0)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        toprightCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(0, Height / 2)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        leftCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width, Height / 2)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        rightCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(0, Height)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        bottomleftCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width / 2, Height)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        bottomCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width, Height)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        bottomrightCP = cp

    End Sub
    ''' <summary>
    ''' Rebinds the eight named fields to points that already exist, after XML loading or cloning.
    ''' It relies on ConnectionPoints holding them in the order initializeComponents added them.
    ''' With fewer than eight points, the fields keep whatever they referenced before.
    ''' </summary>
    Friend Sub attachConnectionPoints()
        If ConnectionPoints.Count >= 8 Then
            topleftCP = ConnectionPoints.Item(0)
            topCP = ConnectionPoints.Item(1)
            toprightCP = ConnectionPoints.Item(2)
            leftCP = ConnectionPoints.Item(3)
            rightCP = ConnectionPoints.Item(4)
            bottomleftCP = ConnectionPoints.Item(5)
            bottomCP = ConnectionPoints.Item(6)
            bottomrightCP = ConnectionPoints.Item(7)
        End If
    End Sub
    ''' <summary>
    ''' Clears the eight connection point references before the base disposal, so this element no
    ''' longer reaches its child points through the named fields.
    ''' </summary>
    Public Overrides Sub Dispose()
        topleftCP = Nothing
        topCP = Nothing
        toprightCP = Nothing
        leftCP = Nothing
        rightCP = Nothing
        bottomleftCP = Nothing
        bottomCP = Nothing
        bottomrightCP = Nothing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' _simulator is the simulator window that the lexicon change handlers notify. While it is
    ''' Nothing, or while its isClosing is set, those handlers skip both the display update and the
    ''' dirty event.
    ''' </summary>
    Friend _simulator As SimulatorForm
    Public Property Simulator() As SimulatorForm
        Get
            Return _simulator
        End Get
        Set(ByVal Value As SimulatorForm)
            _simulator = Value
        End Set
    End Property

    ''' <summary>
    ''' The field defaults to False, so the KeepVariable = True in createAll counts as a change and
    ''' runs the whole setter, including enableRtVariables.
    ''' </summary>
    Friend _keepVariable As Boolean
    Public Property KeepVariable() As Boolean
        Get
            Return _keepVariable
        End Get
        Set(ByVal Value As Boolean)
            Dim oldValue As Boolean = _keepVariable
            _keepVariable = Value
            ' Only a real change has effects, in this order: the overridable hook, the event, the
            ' panel boolean entry, the lexicon text, and finally the editability of the lexicon
            ' parameter entries.
            If Not oldValue = Value Then
                Me.OnKeepVariableChanged(Me, New EventArgs)
                RaiseEvent KeepVariableChanged(Me, New EventArgs)
                If Not PropertyBooleanEntryKeepVariable Is Nothing Then
                    PropertyBooleanEntryKeepVariable.Value = KeepVariable
                End If
                ' Index 0 of the boolean entry's item list stands for True and index 1 for False.
                ' PropertyBooleanEntryKeepVariable is read here without a check, so the panel
                ' entry must exist whenever the lexicon entry does. createProperties ensures this
                ' by building the panel entry before it calls createRtProperties.
                If Not RtPropertyTextEntryKeepVariable Is Nothing Then
                    Dim index As Integer = 0
                    If Not KeepVariable Then
                        index = 1
                    End If
                    RtPropertyTextEntryKeepVariable.Value = CStr(PropertyBooleanEntryKeepVariable.ListProperty.Items.Item(index))
                End If
                ' True makes the nine lexicon parameter entries editable and False locks them.
                ' With False, getInnerFormula also substitutes the stored numbers for this block's
                ' variables.
                If KeepVariable Then
                    enableRtVariables()
                Else
                    disableRtVariables()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Empty hook for subclasses. It runs before KeepVariableChanged is raised, so an override sees
    ''' the new value first.
    ''' </summary>
    Public Overridable Sub OnKeepVariableChanged(ByVal sender As RTElement, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Turns on text editing for each lexicon parameter entry that exists; entries that
    ''' createRtProperties has not yet built are skipped. The panel entries are not touched.
    ''' </summary>
    Public Sub enableRtVariables()
        If Not RtPropertyVariableNumericValueKP Is Nothing Then
            RtPropertyVariableNumericValueKP.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueKI Is Nothing Then
            RtPropertyVariableNumericValueKI.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueKD Is Nothing Then
            RtPropertyVariableNumericValueKD.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueTN Is Nothing Then
            RtPropertyVariableNumericValueTN.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueTV Is Nothing Then
            RtPropertyVariableNumericValueTV.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueT1 Is Nothing Then
            RtPropertyVariableNumericValueT1.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueT2 Is Nothing Then
            RtPropertyVariableNumericValueT2.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueD Is Nothing Then
            RtPropertyVariableNumericValueD.TextPropertyEnabled = True
        End If
        If Not RtPropertyVariableNumericValueO0 Is Nothing Then
            RtPropertyVariableNumericValueO0.TextPropertyEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Counterpart of enableRtVariables. Only the lexicon parameter entries are locked; their
    ''' values stay as they are and are still used by the value substitutions.
    ''' </summary>
    Public Sub disableRtVariables()
        If Not RtPropertyVariableNumericValueKP Is Nothing Then
            RtPropertyVariableNumericValueKP.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueKI Is Nothing Then
            RtPropertyVariableNumericValueKI.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueKD Is Nothing Then
            RtPropertyVariableNumericValueKD.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueTN Is Nothing Then
            RtPropertyVariableNumericValueTN.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueTV Is Nothing Then
            RtPropertyVariableNumericValueTV.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueT1 Is Nothing Then
            RtPropertyVariableNumericValueT1.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueT2 Is Nothing Then
            RtPropertyVariableNumericValueT2.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueD Is Nothing Then
            RtPropertyVariableNumericValueD.TextPropertyEnabled = False
        End If
        If Not RtPropertyVariableNumericValueO0 Is Nothing Then
            RtPropertyVariableNumericValueO0.TextPropertyEnabled = False
        End If
    End Sub

    ' properties mainly used by the designer - don't change
    Friend _propertyCatElement As GraphicEditorLibIII.PropertyCategoryControl
    ' Properties for Variables
    Friend WithEvents _entryKeepVariable As GraphicEditorLibIII.PropertyBooleanEntry
    ''' <summary>
    ''' WithEvents binds each entry to its PropertyChanged handler below. Assigning a new instance
    ''' through the matching property moves the handler to that instance, which is how
    ''' createProperties and createRtProperties can rebuild the entries.
    ''' </summary>
    Friend WithEvents _entryType As GraphicEditorLibIII.PropertyListEntry
    Friend WithEvents _entryFormulaImage As GraphicEditorLibIII.PropertyImageEntry
    ''' <summary>
    ''' Panel editors for the nine parameters. setVariableProperties places in the Block category
    ''' only those that the current formula uses, in the formula's own order.
    ''' </summary>
    Friend WithEvents _entryVariableKP As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableKI As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableKD As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableTN As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableTV As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableT1 As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableT2 As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableD As PropertyVariableNumericValueEntry
    Friend WithEvents _entryVariableO0 As PropertyVariableNumericValueEntry
    ''' <summary>
    ''' The part list whose texts Regler, Strecke and Sonstiges are turned into RTElementPartType by
    ''' _entryPart_PropertyChanged.
    ''' </summary>
    Friend WithEvents _entryPart As GraphicEditorLibIII.PropertyListEntry
    ' Properties for Allgemein
    Friend WithEvents _entryShowID As GraphicEditorLibIII.PropertyListEntry
    ''' <summary>
    ''' The three show entries choose where the ID, the name and the parameter values are written
    ''' around the block; their handlers store a TextAlignment and rebuild the labels.
    ''' </summary>
    Friend WithEvents _entryShowName As GraphicEditorLibIII.PropertyListEntry
    Friend WithEvents _entryShowValues As GraphicEditorLibIII.PropertyListEntry

    ' Show ID, Name, Values
    Friend _showID As TextAlignment
    ''' <summary>
    ''' These hold the chosen TextAlignment. updateInfoStrings turns them into the four string
    ''' arrays painted around the block, and saveXMLAttributes writes them as integers.
    ''' </summary>
    Friend _showName As TextAlignment
    Friend _showValues As TextAlignment

    ''' <summary>
    ''' The Block category of the panel. It is Nothing until createProperties runs, and
    ''' setVariableProperties returns early while it is Nothing.
    ''' </summary>
    Public Property PropertyCategoryElement() As GraphicEditorLibIII.PropertyCategoryControl
        Get
            Return _propertyCatElement
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyCategoryControl)
            _propertyCatElement = Value
        End Set
    End Property
    Public Property PropertyBooleanEntryKeepVariable() As GraphicEditorLibIII.PropertyBooleanEntry
        Get
            Return _entryKeepVariable
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyBooleanEntry)
            _entryKeepVariable = Value
        End Set
    End Property
    ''' <summary>
    ''' Converts the panel value to Boolean and routes it through the KeepVariable setter, so the
    ''' events, the lexicon text and the editability all follow. The document is marked dirty only
    ''' on a real change and only when the block is attached to one.
    ''' </summary>
    Private Sub _entryKeepVariable_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryKeepVariable.PropertyChanged
        Dim oldValue As Boolean = KeepVariable
        If oldValue <> CType(e.newValue, Boolean) Then
            KeepVariable = CType(e.newValue, Boolean)
            If Document Is Nothing Then
                Exit Sub
            End If
            Document.fireDirtyChangePropertyChangedEvent("KeepVariable")
        End If
    End Sub

    Public Property PropertyListEntryType() As GraphicEditorLibIII.PropertyListEntry
        Get
            Return _entryType
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyListEntry)
            _entryType = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the list's SelectedIndex directly as the RTElementType value, which relies on
    ''' createProperties adding the type names in the same order as the cases in setFormula. An
    ''' index of -1, meaning nothing is selected, leaves the type unchanged.
    ''' </summary>
    Private Sub _entryType_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryType.PropertyChanged
        Dim newIdx As Integer = PropertyListEntryType.ListProperty.SelectedIndex
        ' not selected
        If newIdx < 0 Then
            Exit Sub
        End If
        Dim oldValue As RTElementType = _elementType
        ' Writes the backing field directly instead of going through ElementType. On this path
        ' OnElementTypeChanged and ElementTypeChanged are therefore not raised, and the formula
        ' and picture updates are called here instead.
        _elementType = newIdx
        ' if value changed
        If oldValue <> _elementType Then

            ' update Formula
            setFormula()
            ' The formula is set before the pictures because setVariableImage, called from
            ' setElementImage, lays out its icon strip from the new formula's variables.
            setElementImage()
            ' The repaint with the new pictures and the dirty event both need an attached
            ' document; a detached block only updates its own state.
            If Not Document Is Nothing Then
                Document.Refresh()
                Document.fireDirtyChangePropertyChangedEvent("ElementType")
            End If
        End If

        ' The read-only lexicon type text is refreshed even when the index did not change, so both
        ' views show the same name.
        If Not RtPropertyTextEntryType Is Nothing Then
            RtPropertyTextEntryType.Value = PropertyListEntryType.ListProperty.Items(_elementType)
        End If
        ' The info strings are rebuilt because the values text depends on the formula's variable
        ' list, which may have just changed.
        updateInfoStrings()
    End Sub
    Public Property PropertyImageEntryFormulaImage() As GraphicEditorLibIII.PropertyImageEntry
        Get
            Return _entryFormulaImage
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyImageEntry)
            _entryFormulaImage = Value
        End Set
    End Property
    Private Sub _entryFormulaImage_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryFormulaImage.PropertyChanged

    End Sub

    Public Property PropertyListEntryShowID() As GraphicEditorLibIII.PropertyListEntry
        Get
            Return _entryShowID
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyListEntry)
            _entryShowID = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps the German list text to TextAlignment: Nein to None, Oben to Top, Unten to Bottom,
    ''' Links to Left and Rechts to Right. Any other text falls back to None, which hides the ID.
    ''' </summary>
    Private Sub _entryShowID_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryShowID.PropertyChanged
        Dim value As String
        Dim txtAlignment As TextAlignment

        value = CType(e.newValue, String)
        txtAlignment = TextAlignment.None
        If value.Equals("Nein") Then
            txtAlignment = TextAlignment.None
        ElseIf value.Equals("Oben") Then
            txtAlignment = TextAlignment.Top
        ElseIf value.Equals("Unten") Then
            txtAlignment = TextAlignment.Bottom
        ElseIf value.Equals("Links") Then
            txtAlignment = TextAlignment.Left
        ElseIf value.Equals("Rechts") Then
            txtAlignment = TextAlignment.Right
        End If
        ' Only the field is stored here; updateInfoStrings then lays out the text and refreshes
        ' the document, so the ID moves on screen at once.
        _showID = txtAlignment
        updateInfoStrings()
    End Sub
    Public Property PropertyListEntryShowName() As GraphicEditorLibIII.PropertyListEntry
        Get
            Return _entryShowName
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyListEntry)
            _entryShowName = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text-to-alignment mapping as the ID handler, applied to _showName. For
    ''' example, choosing Links moves the name into the left-hand column beside the block.
    ''' </summary>
    Private Sub _entryShowName_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryShowName.PropertyChanged
        Dim value As String
        Dim txtAlignment As TextAlignment

        value = CType(e.newValue, String)
        txtAlignment = TextAlignment.None
        If value.Equals("Nein") Then
            txtAlignment = TextAlignment.None
        ElseIf value.Equals("Oben") Then
            txtAlignment = TextAlignment.Top
        ElseIf value.Equals("Unten") Then
            txtAlignment = TextAlignment.Bottom
        ElseIf value.Equals("Links") Then
            txtAlignment = TextAlignment.Left
        ElseIf value.Equals("Rechts") Then
            txtAlignment = TextAlignment.Right
        End If
        _showName = txtAlignment
        updateInfoStrings()
    End Sub
    Public Property PropertyListEntryShowValues() As GraphicEditorLibIII.PropertyListEntry
        Get
            Return _entryShowValues
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyListEntry)
            _entryShowValues = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same mapping for the parameter text from createValuesStr. For example, choosing
    ''' Oben with Kp at 2 puts the line "Kp = 2" above the block, stacked after any ID or name also
    ''' placed there.
    ''' </summary>
    Private Sub _entryShowValues_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryShowValues.PropertyChanged
        Dim value As String
        Dim txtAlignment As TextAlignment

        value = CType(e.newValue, String)
        txtAlignment = TextAlignment.None
        If value.Equals("Nein") Then
            txtAlignment = TextAlignment.None
        ElseIf value.Equals("Oben") Then
            txtAlignment = TextAlignment.Top
        ElseIf value.Equals("Unten") Then
            txtAlignment = TextAlignment.Bottom
        ElseIf value.Equals("Links") Then
            txtAlignment = TextAlignment.Left
        ElseIf value.Equals("Rechts") Then
            txtAlignment = TextAlignment.Right
        End If
        _showValues = txtAlignment
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Besides storing the entry, clears its description and shows icon 1 of the document's
    ''' VariableImages list instead, the same index setVariableImage uses for Kp. Without a document
    ''' or image list, the entry keeps its plain text label.
    ''' </summary>
    Public Property PropertyVariableNumericValueKP() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableKP
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableKP = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableKP
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(1)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Parses the typed text. Empty or non-string input becomes 0.0, and text that Double.Parse
    ''' rejects keeps the old Kp. The resulting number is written back to e.newValue so the entry
    ''' shows it; for example, typing "x" while Kp is 2.5 leaves 2.5 and displays "2.5".
    ''' </summary>
    Private Sub _entryVariableKP_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableKP.PropertyChanged
        Dim value As Double = _variableKp
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        ' The field is shared with the lexicon Kp entry, which is updated right after, so both
        ' editors show the same number.
        _variableKp = value
        If Not RtPropertyVariableNumericValueKP Is Nothing Then
            RtPropertyVariableNumericValueKP.Value = _variableKp
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        ' On this panel path the document is marked dirty even when the number did not change,
        ' unlike the lexicon handler, which checks for a change first.
        Document.fireDirtyChangePropertyChangedEvent("VariableKp")
    End Sub
    ''' <summary>
    ''' Shows icon 2 of VariableImages for Ki, the index setVariableImage also uses for Ki in the
    ''' parameter strip.
    ''' </summary>
    Public Property PropertyVariableNumericValueKI() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableKI
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableKI = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableKI
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(2)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Follows the same parse, fallback and write-back steps as for Kp, applied to _variableKi. An
    ''' empty box therefore sets Ki to 0 and shows "0".
    ''' </summary>
    Private Sub _entryVariableKI_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableKI.PropertyChanged
        Dim value As Double = _variableKi
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableKi = value
        ' Mirrors the parsed Ki into the lexicon entry, if createRtProperties has built it, before
        ' the labels are rebuilt.
        If Not RtPropertyVariableNumericValueKI Is Nothing Then
            RtPropertyVariableNumericValueKI.Value = _variableKi
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableKi")
    End Sub

    ''' <summary>
    ''' Shows icon 3 of VariableImages for Kd, matching the strip layout, where Kd is one of the
    ''' three icons packed from the left.
    ''' </summary>
    Public Property PropertyVariableNumericValueKD() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableKD
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableKD = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableKD
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(3)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Double.Parse uses the current culture. Under a culture with a comma decimal separator, "0,5"
    ''' is read as 0.5, while the point in "0.5" is taken as a group separator; a rejected text
    ''' keeps the old Kd.
    ''' </summary>
    Private Sub _entryVariableKD_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableKD.PropertyChanged
        Dim value As Double = _variableKd
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableKd = value
        If Not RtPropertyVariableNumericValueKD Is Nothing Then
            RtPropertyVariableNumericValueKD.Value = _variableKd
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableKd")
    End Sub
    ''' <summary>
    ''' Shows icon 4 of VariableImages for Tn; in the parameter strip, Tn is placed in the
    ''' right-hand group.
    ''' </summary>
    Public Property PropertyVariableNumericValueTN() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableTN
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableTN = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableTN
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(4)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Uses the same parse, fallback and write-back steps, applied to _variableTn, and fires the
    ''' dirty event under the name VariableTn when a document is attached.
    ''' </summary>
    Private Sub _entryVariableTN_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableTN.PropertyChanged
        Dim value As Double = _variableTn
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableTn = value
        If Not RtPropertyVariableNumericValueTN Is Nothing Then
            RtPropertyVariableNumericValueTN.Value = _variableTn
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableTn")
    End Sub
    ''' <summary>
    ''' Shows icon 5 of VariableImages for Tv, again the index setVariableImage draws in the
    ''' right-hand group.
    ''' </summary>
    Public Property PropertyVariableNumericValueTV() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableTV
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableTV = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableTV
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(5)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Uses the same rules for Tv: an empty entry gives 0.0, unparsable text keeps the previous
    ''' value, and the shown text is replaced by the number actually stored.
    ''' </summary>
    Private Sub _entryVariableTV_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableTV.PropertyChanged
        Dim value As Double = _variableTv
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableTv = value
        If Not RtPropertyVariableNumericValueTV Is Nothing Then
            RtPropertyVariableNumericValueTV.Value = _variableTv
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableTv")
    End Sub
    ''' <summary>
    ''' Shows icon 6 of VariableImages for T1.
    ''' </summary>
    Public Property PropertyVariableNumericValueT1() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableT1
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableT1 = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableT1
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(6)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Uses the same parse and fallback steps, applied to _variableT1; the lexicon T1 entry
    ''' receives the stored number before updateInfoStrings redraws the labels.
    ''' </summary>
    Private Sub _entryVariableT1_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableT1.PropertyChanged
        Dim value As Double = _variableT1
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableT1 = value
        If Not RtPropertyVariableNumericValueT1 Is Nothing Then
            RtPropertyVariableNumericValueT1.Value = _variableT1
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableT1")
    End Sub
    ''' <summary>
    ''' Shows icon 7 of VariableImages for T2.
    ''' </summary>
    Public Property PropertyVariableNumericValueT2() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableT2
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableT2 = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableT2
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(7)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Uses the same steps for T2. Because e.newValue is overwritten with the stored number, text
    ''' such as "3.50" comes back as "3.5".
    ''' </summary>
    Private Sub _entryVariableT2_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableT2.PropertyChanged
        Dim value As Double = _variableT2
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableT2 = value
        If Not RtPropertyVariableNumericValueT2 Is Nothing Then
            RtPropertyVariableNumericValueT2.Value = _variableT2
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableT2")
    End Sub
    ''' <summary>
    ''' Shows icon 8 of VariableImages for D.
    ''' </summary>
    Public Property PropertyVariableNumericValueD() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableD
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableD = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableD
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(8)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Uses the same steps for D; the dirty event name VariableD is fired only when the block
    ''' belongs to a document.
    ''' </summary>
    Private Sub _entryVariableD_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableD.PropertyChanged
        Dim value As Double = _variableD
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableD = value
        If Not RtPropertyVariableNumericValueD Is Nothing Then
            RtPropertyVariableNumericValueD.Value = _variableD
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableD")
    End Sub

    ''' <summary>
    ''' Shows icon 9 of VariableImages for omega0, the last of the nine parameter icons; index 0 of
    ''' that list is the separator drawn between icons.
    ''' </summary>
    Public Property PropertyVariableNumericValueO0() As PropertyVariableNumericValueEntry
        Get
            Return _entryVariableO0
        End Get
        Set(ByVal Value As PropertyVariableNumericValueEntry)
            _entryVariableO0 = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _entryVariableO0
                .Description = ""
                .DescriptionLabel.ImageAlign = Drawing.ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(9)
            End With
        End Set
    End Property
    ''' <summary>
    ''' The omega0 entries are named O0, while the field, property, dirty event and XML attribute
    ''' use Omega0. Otherwise the parse and fallback rules match the other parameters.
    ''' </summary>
    Private Sub _entryVariableO0_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryVariableO0.PropertyChanged
        Dim value As Double = _variableOmega0
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        _variableOmega0 = value
        If Not RtPropertyVariableNumericValueO0 Is Nothing Then
            RtPropertyVariableNumericValueO0.Value = _variableOmega0
        End If
        updateInfoStrings()
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("VariableOmega0")
    End Sub
    Public Property PropertyListEntryPart() As GraphicEditorLibIII.PropertyListEntry
        Get
            Return _entryPart
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyListEntry)
            _entryPart = Value
        End Set
    End Property
    ''' <summary>
    ''' Ignores empty or non-string values. "Regler" gives CONTROLLER, "Strecke" gives CONTROLLED,
    ''' and any other text, including "Sonstiges", gives OTHER. Going through ElementPart raises its
    ''' events and syncs both entries, but the document is marked dirty even when the part was
    ''' already set.
    ''' </summary>
    Private Sub _entryPart_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryPart.PropertyChanged
        If Not TypeOf (e.newValue) Is String OrElse CType((e.newValue), String).Length = 0 Then
            Exit Sub
        End If
        Dim value As String = CType(e.newValue, String)
        If value.Equals("Regler") Then
            ElementPart = RTElementPartType.CONTROLLER
        ElseIf value.Equals("Strecke") Then
            ElementPart = RTElementPartType.CONTROLLED
        Else
            ElementPart = RTElementPartType.OTHER
        End If
        If Document Is Nothing Then
            Exit Sub
        End If
        Document.fireDirtyChangePropertyChangedEvent("ElementPart")
    End Sub

    Friend _showPTtPTa As Boolean = False
    Public Property ShowPTtPTa() As Boolean
        Get
            Return _showPTtPTa
        End Get
        Set(ByVal Value As Boolean)
            _showPTtPTa = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds the panel entries after the base ones and ends with createRtProperties, which reads
    ''' item texts from the type, part and keep-variable entries built here. If that order is
    ''' changed, the lexicon setup meets Nothing references.
    ''' </summary>
    Public Overrides Sub createProperties()
        MyBase.createProperties()

        PropertyCategoryElement = New GraphicEditorLibIII.PropertyCategoryControl(Nothing, "Block")
        ' The boolean entry starts from the current KeepVariable, which createAll has already set
        ' to True.
        PropertyBooleanEntryKeepVariable = New GraphicEditorLibIII.PropertyBooleanEntry(Nothing, "Variabel", KeepVariable)
        PropertyImageEntryFormulaImage = New GraphicEditorLibIII.PropertyImageEntry(Nothing, "Formel", Nothing)

        ' The nine parameter editors are created with 0.0, not with the stored values. Apart from
        ' Kp, added further down, they join the Block category only through setVariableProperties.
        PropertyVariableNumericValueKP = New PropertyVariableNumericValueEntry(Nothing, "Kp", 0.0)
        PropertyVariableNumericValueKI = New PropertyVariableNumericValueEntry(Nothing, "Ki", 0.0)
        PropertyVariableNumericValueKD = New PropertyVariableNumericValueEntry(Nothing, "Kd", 0.0)
        PropertyVariableNumericValueTN = New PropertyVariableNumericValueEntry(Nothing, "Tn", 0.0)
        PropertyVariableNumericValueTV = New PropertyVariableNumericValueEntry(Nothing, "Tv", 0.0)
        PropertyVariableNumericValueT1 = New PropertyVariableNumericValueEntry(Nothing, "T1", 0.0)
        PropertyVariableNumericValueT2 = New PropertyVariableNumericValueEntry(Nothing, "T2", 0.0)
        PropertyVariableNumericValueD = New PropertyVariableNumericValueEntry(Nothing, "D", 0.0)
        PropertyVariableNumericValueO0 = New PropertyVariableNumericValueEntry(Nothing, "omega0", 0.0)

        ' Inserts the Block category at index 1 of the base class's property list; the type, part
        ' and variable entries are then added into it.
        Me.insertProperty(1, PropertyCategoryElement)

        ' The 19 type names are added in the same order as the cases in setFormula. The selected
        ' index is later used as the RTElementType value, and ElementType is used as an index into
        ' Items elsewhere, so the list and the enum must stay aligned.
        PropertyListEntryType = New GraphicEditorLibIII.PropertyListEntry(Nothing, "Typ", "P")
        With PropertyListEntryType
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("P")
            .addEntry("I")
            .addEntry("D")
            .addEntry("PI")
            .addEntry("PD")
            .addEntry("PID")
            .addEntry("PT1")
            .addEntry("PT2")
            .addEntry("I (2)")
            .addEntry("PI (2)")
            .addEntry("PD (2)")
            .addEntry("PID (2) ideal, additiv")
            .addEntry("PID (2) ideal, multip.")
            .addEntry("PID (2) real, additiv")
            .addEntry("PID (2) real, multip.")
            .addEntry("PT2 (2)")
            .addEntry("DT1")
            .addEntry("PDT1")
            .addEntry("PPT1")
            ' The shown text is read back by the current ElementType. setElementImage runs here so
            ' that the just-created formula image entry receives its picture through
            ' setFormulaImage.
            Dim typ As String = CType(.ListProperty.Items(ElementType), String)
            .Value = typ
            setElementImage()
        End With
        PropertyCategoryElement.addElement(PropertyListEntryType)

        ' The part texts sit at indexes 0, 1 and 2 and are read with ElementPart as the index, so
        ' RTElementPartType's CONTROLLER, CONTROLLED and OTHER values must follow that order.
        PropertyListEntryPart = New GraphicEditorLibIII.PropertyListEntry(Nothing, "Ist Teil von", "Regler")
        With PropertyListEntryPart
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Regler")
            .addEntry("Strecke")
            .addEntry("Sonstiges")
            Dim part As String
            part = CType(.ListProperty.Items(ElementPart), String)
            .Value = part
        End With
        PropertyCategoryElement.addElement(PropertyListEntryPart)

        PropertyCategoryElement.addElement(PropertyBooleanEntryKeepVariable)
        PropertyCategoryElement.addElement(PropertyImageEntryFormulaImage)

        ' Kp is placed in Block here; setVariableProperties later removes and re-adds the
        ' parameter entries to match the formula.
        PropertyCategoryElement.addElement(PropertyVariableNumericValueKP)

        ' Allgemein
        ' Show ID, Name, Values 
        Dim strText() As String
        ' ReDim strText(4) gives five slots indexed by TextAlignment, turning each stored
        ' alignment into its list text; for example, the default Bottom selects "Unten".
        ReDim strText(4)
        strText(TextAlignment.None) = "Nein"
        strText(TextAlignment.Top) = "Oben"
        strText(TextAlignment.Bottom) = "Unten"
        strText(TextAlignment.Left) = "Links"
        strText(TextAlignment.Right) = "Rechts"

        ' Created with no initial value; .Value is set from strText once the five items exist, so
        ' the combo box shows the stored alignment.
        PropertyListEntryShowID = New GraphicEditorLibIII.PropertyListEntry(Nothing, "Zeige ID", Nothing)
        With PropertyListEntryShowID
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")
            Dim str As String = strText(_showID)
            .Value = str

        End With
        ' These three entries go into the base class's Allgemein category, not into Block.
        PropertyCategoryAllgemein.addElement(PropertyListEntryShowID)

        PropertyListEntryShowName = New GraphicEditorLibIII.PropertyListEntry(Nothing, "Zeige Name", Nothing)
        With PropertyListEntryShowName
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")
            Dim str As String = strText(_showName)
            .Value = str
        End With
        PropertyCategoryAllgemein.addElement(PropertyListEntryShowName)

        PropertyListEntryShowValues = New GraphicEditorLibIII.PropertyListEntry(Nothing, "Zeige Werte", Nothing)
        With PropertyListEntryShowValues
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")
            Dim str As String = strText(_showValues)
            .Value = str
        End With
        PropertyCategoryAllgemein.addElement(PropertyListEntryShowValues)


        ' Must stay last, because it reads PropertyListEntryType, PropertyListEntryPart and
        ' PropertyBooleanEntryKeepVariable, which are all created above.
        createRtProperties()
    End Sub


    ' Properties for regeltechnisches Lexikons
    Friend WithEvents _rtEntryID As GraphicEditorLibIII.PropertyTextEntry
    ''' <summary>
    ''' Lexicon counterparts of the panel entries. ID, name, type, part and keep-variable are shown
    ''' as disabled text, and the formula as an image.
    ''' </summary>
    Friend WithEvents _rtEntryName As GraphicEditorLibIII.PropertyTextEntry
    Friend WithEvents _rtEntryType As GraphicEditorLibIII.PropertyTextEntry
    Friend WithEvents _rtEntryPart As GraphicEditorLibIII.PropertyTextEntry
    Friend WithEvents _rtEntryKeepVariable As GraphicEditorLibIII.PropertyTextEntry
    Friend WithEvents _rtEntryFormulaImage As GraphicEditorLibIII.PropertyImageEntry
    ''' <summary>
    ''' Lexicon parameter editors, each with a Dimension and a slider. WithEvents ties each one to
    ''' its _rtEntry PropertyChanged handler, which caches both alongside the value.
    ''' </summary>
    Friend WithEvents _rtEntryVariableKP As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableKI As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableKD As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableTN As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableTV As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableT1 As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableT2 As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableD As RTPropertyNumericVariableEntry
    Friend WithEvents _rtEntryVariableO0 As RTPropertyNumericVariableEntry


    ' Sammlung mit den Eigenschaften für das regeltechnische Lexikon
    Friend _rtProperties As System.Collections.ArrayList
    ''' <summary>
    ''' Holds the two lexicon categories. A Count of 0 means createRtProperties has not filled it
    ''' yet, which clearVariableProperies and setVariableProperties check before touching the
    ''' lexicon's Block category.
    ''' </summary>
    Public Property RtPropertyList() As System.Collections.ArrayList
        Get
            Return _rtProperties
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _rtProperties = Value
        End Set
    End Property

    Friend _rtCatAllgemein As GraphicEditorLibIII.PropertyCategoryControl
    Public Property RTPropertyCategoryAllgemein() As GraphicEditorLibIII.PropertyCategoryControl
        Get
            Return _rtCatAllgemein
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyCategoryControl)
            _rtCatAllgemein = Value
        End Set
    End Property

    Friend _rtCatElement As GraphicEditorLibIII.PropertyCategoryControl
    Public Property RTPropertyCategoryElement() As GraphicEditorLibIII.PropertyCategoryControl
        Get
            Return _rtCatElement
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyCategoryControl)
            _rtCatElement = Value
        End Set
    End Property

    ''' <summary>
    ''' Cached Dimension of each lexicon parameter entry. saveXMLAttributes writes these values,
    ''' loadXMLAttributes and cloning restore them, and updateRTPropertyNumericValues pushes them
    ''' back into the entries.
    ''' </summary>
    Friend _rtEntryDimensionVariableKp As Integer = 0
    Friend _rtEntryDimensionVariableKi As Integer = 0
    Friend _rtEntryDimensionVariableKd As Integer = 0
    Friend _rtEntryDimensionVariableTn As Integer = 0
    Friend _rtEntryDimensionVariableTv As Integer = 0
    Friend _rtEntryDimensionVariableT1 As Integer = 0
    Friend _rtEntryDimensionVariableT2 As Integer = 0
    Friend _rtEntryDimensionVariableD As Integer = 0
    Friend _rtEntryDimensionVariableO0 As Integer = 0
    ''' <summary>
    ''' Cached slider position of each lexicon parameter entry, starting at 0. Each lexicon change
    ''' handler and updateRTEntryPropertyVariables refresh it from the entry.
    ''' </summary>
    Friend _rtEntrySliderValueVariableKp As Integer = 0
    Friend _rtEntrySliderValueVariableKi As Integer = 0
    Friend _rtEntrySliderValueVariableKd As Integer = 0
    Friend _rtEntrySliderValueVariableTn As Integer = 0
    Friend _rtEntrySliderValueVariableTv As Integer = 0
    Friend _rtEntrySliderValueVariableT1 As Integer = 0
    Friend _rtEntrySliderValueVariableT2 As Integer = 0
    Friend _rtEntrySliderValueVariableD As Integer = 0
    Friend _rtEntrySliderValueVariableO0 As Integer = 0

    Public Property RtPropertyTextEntryID() As GraphicEditorLibIII.PropertyTextEntry
        Get
            Return _rtEntryID
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyTextEntry)
            _rtEntryID = Value
        End Set
    End Property
    ''' <summary>
    ''' Keeps the read-only ID text of the lexicon in step with the element's ID; before
    ''' createRtProperties runs there is nothing to update.
    ''' </summary>
    Private Sub RTElement_IDChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs) Handles MyBase.IDChanged
        If Not _rtEntryID Is Nothing Then
            _rtEntryID.Value = ID
        End If
    End Sub
    ''' <summary>
    ''' Keeps the read-only name text of the lexicon in step with the element's name.
    ''' </summary>
    Private Sub RTElement_NameChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs) Handles MyBase.NameChanged
        If Not _rtEntryName Is Nothing Then
            _rtEntryName.Value = Name
        End If
    End Sub

    Public Property RtPropertyTextEntryName() As GraphicEditorLibIII.PropertyTextEntry
        Get
            Return _rtEntryName
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyTextEntry)
            _rtEntryName = Value
        End Set
    End Property

    Public Property RtPropertyTextEntryType() As GraphicEditorLibIII.PropertyTextEntry
        Get
            Return _rtEntryType
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyTextEntry)
            _rtEntryType = Value
        End Set
    End Property

    Public Property RtPropertyTextEntryPart() As GraphicEditorLibIII.PropertyTextEntry
        Get
            Return _rtEntryPart
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyTextEntry)
            _rtEntryPart = Value
        End Set
    End Property

    Public Property RtPropertyTextEntryKeepVariable() As GraphicEditorLibIII.PropertyTextEntry
        Get
            Return _rtEntryKeepVariable
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyTextEntry)
            _rtEntryKeepVariable = Value
        End Set
    End Property

    Public Property RtPropertyImageEntryFormulaImage() As GraphicEditorLibIII.PropertyImageEntry
        Get
            Return _rtEntryFormulaImage
        End Get
        Set(ByVal Value As GraphicEditorLibIII.PropertyImageEntry)
            _rtEntryFormulaImage = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same icon setup as the panel Kp entry, icon index 1 of VariableImages, here applied
    ''' to the lexicon entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueKP() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableKP
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableKP = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableKP
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(1)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Applies the panel's parsing rules, then records the entry's Dimension and slider position
    ''' for saving. The simulator display is updated and the document marked dirty only when Kp
    ''' actually changed and a simulator is attached and not closing; otherwise only the panel entry
    ''' and the labels follow.
    ''' </summary>
    Private Sub _rtentryVariableKP_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableKP.PropertyChanged
        Dim value As Double = _variableKp
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        ' oldValue is read after parsing but before the assignment, so it still holds the previous
        ' Kp for the change test below.
        Dim oldValue As Double = _variableKp
        _variableKp = value
        _rtEntryDimensionVariableKp = _rtEntryVariableKP.Dimension
        _rtEntrySliderValueVariableKp = _rtEntryVariableKP.SliderProperty.Value
        If Not PropertyVariableNumericValueKP Is Nothing Then
            PropertyVariableNumericValueKP.Value = _variableKp
        End If
        updateInfoStrings()

        ' For example, moving Kp from 1.0 to 1.5 with an open simulator calls
        ' updateDisplayValuesChanged(False, False) and fires VariableKp. The same move with no
        ' simulator changes the value and labels but fires no dirty event.
        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableKp")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 2 of VariableImages for the lexicon Ki entry, the same image as its panel
    ''' counterpart.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueKI() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableKI
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableKI = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableKI
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(2)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Same flow for Ki. The Dimension and slider are cached into _rtEntryDimensionVariableKi and
    ''' _rtEntrySliderValueVariableKi even when the number itself is unchanged.
    ''' </summary>
    Private Sub _rtEntryVariableKI_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableKI.PropertyChanged
        Dim value As Double = _variableKi
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableKi
        _variableKi = value
        _rtEntryDimensionVariableKi = _rtEntryVariableKI.Dimension
        _rtEntrySliderValueVariableKi = _rtEntryVariableKI.SliderProperty.Value
        If Not PropertyVariableNumericValueKI Is Nothing Then
            PropertyVariableNumericValueKI.Value = _variableKi
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableKi")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 3 of VariableImages for the lexicon Kd entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueKD() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableKD
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableKD = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableKD
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(3)
            End With
        End Set
    End Property
    ''' <summary>
    ''' If the text fails to parse, value keeps the current Kd, oldValue then equals value, and
    ''' neither the simulator nor the document is notified.
    ''' </summary>
    Private Sub _rtEntryVariableKD_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableKD.PropertyChanged
        Dim value As Double = _variableKd
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableKd
        _variableKd = value
        _rtEntryDimensionVariableKd = _rtEntryVariableKD.Dimension
        _rtEntrySliderValueVariableKd = _rtEntryVariableKD.SliderProperty.Value
        If Not PropertyVariableNumericValueKD Is Nothing Then
            PropertyVariableNumericValueKD.Value = _variableKd
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableKd")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 4 of VariableImages for the lexicon Tn entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueTN() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableTN
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableTN = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableTN
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(4)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Same flow for Tn. The panel Tn entry is updated before updateInfoStrings, so the values
    ''' label and both editors agree when the simulator is told.
    ''' </summary>
    Private Sub _rtEntryVariableTN_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableTN.PropertyChanged
        Dim value As Double = _variableTn
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableTn
        _variableTn = value
        _rtEntryDimensionVariableTn = _rtEntryVariableTN.Dimension
        _rtEntrySliderValueVariableTn = _rtEntryVariableTN.SliderProperty.Value
        If Not PropertyVariableNumericValueTN Is Nothing Then
            PropertyVariableNumericValueTN.Value = _variableTn
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableTn")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 5 of VariableImages for the lexicon Tv entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueTV() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableTV
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableTV = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableTV
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(5)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Same flow for Tv. An empty entry sets Tv to 0.0, which counts as a change if Tv was non-zero
    ''' and then reaches an open simulator.
    ''' </summary>
    Private Sub _rtEntryVariableTV_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableTV.PropertyChanged
        Dim value As Double = _variableTv
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableTv
        _variableTv = value
        _rtEntryDimensionVariableTv = _rtEntryVariableTV.Dimension
        _rtEntrySliderValueVariableTv = _rtEntryVariableTV.SliderProperty.Value
        If Not PropertyVariableNumericValueTV Is Nothing Then
            PropertyVariableNumericValueTV.Value = _variableTv
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableTv")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 6 of VariableImages for the lexicon T1 entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueT1() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableT1
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableT1 = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableT1
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(6)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Same flow for T1; the cached Dimension and slider position are what the next save writes for
    ''' variableT1Dim and variableT1Slider.
    ''' </summary>
    Private Sub _rtEntryVariableT1_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableT1.PropertyChanged
        Dim value As Double = _variableT1
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableT1
        _variableT1 = value
        _rtEntryDimensionVariableT1 = _rtEntryVariableT1.Dimension
        _rtEntrySliderValueVariableT1 = _rtEntryVariableT1.SliderProperty.Value
        If Not PropertyVariableNumericValueT1 Is Nothing Then
            PropertyVariableNumericValueT1.Value = _variableT1
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableT1")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 7 of VariableImages for the lexicon T2 entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueT2() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableT2
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableT2 = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableT2
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(7)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Same flow for T2. The simulator test uses exact Double inequality, so typing the same number
    ''' again sends nothing.
    ''' </summary>
    Private Sub _rtEntryVariableT2_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableT2.PropertyChanged
        Dim value As Double = _variableT2
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableT2
        _variableT2 = value
        _rtEntryDimensionVariableT2 = _rtEntryVariableT2.Dimension
        _rtEntrySliderValueVariableT2 = _rtEntryVariableT2.SliderProperty.Value
        If Not PropertyVariableNumericValueT2 Is Nothing Then
            PropertyVariableNumericValueT2.Value = _variableT2
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableT2")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 8 of VariableImages for the lexicon D entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueD() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableD
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableD = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableD
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(8)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Same flow for D; the dirty event VariableD is fired only inside the simulator branch and
    ''' only with a document.
    ''' </summary>
    Private Sub _rtEntryVariableD_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableD.PropertyChanged
        Dim value As Double = _variableD
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableD
        _variableD = value
        _rtEntryDimensionVariableD = _rtEntryVariableD.Dimension
        _rtEntrySliderValueVariableD = _rtEntryVariableD.SliderProperty.Value
        If Not PropertyVariableNumericValueD Is Nothing Then
            PropertyVariableNumericValueD.Value = _variableD
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableD")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows icon 9 of VariableImages for the lexicon omega0 entry.
    ''' </summary>
    Public Property RtPropertyVariableNumericValueO0() As RTPropertyNumericVariableEntry
        Get
            Return _rtEntryVariableO0
        End Get
        Set(ByVal Value As RTPropertyNumericVariableEntry)
            _rtEntryVariableO0 = Value
            If Document Is Nothing Then
                Exit Property
            End If
            Dim imglist As System.Windows.Forms.ImageList = Document.getObject("VariableImages")
            If imglist Is Nothing Then
                Exit Property
            End If
            With _rtEntryVariableO0
                .Description = ""
                .DescriptionLabel.ImageAlign = ContentAlignment.MiddleLeft
                .DescriptionLabel.Image = imglist.Images.Item(9)
            End With
        End Set
    End Property
    ''' <summary>
    ''' Same flow for omega0, stored in _variableOmega0, with its caches kept in the O0-named
    ''' dimension and slider fields.
    ''' </summary>
    Private Sub _rtEntryVariableO0_PropertyChanged(ByVal sender As GraphicEditorLibIII.PropertyEntryControl, ByVal e As GraphicEditorLibIII.PropertyChangedEvent) Handles _rtEntryVariableO0.PropertyChanged
        Dim value As Double = _variableOmega0
        Try
            If TypeOf e.newValue Is String AndAlso CType(e.newValue, String).Length > 0 Then
                value = Double.Parse(CType(e.newValue, String))
            Else
                value = 0.0
            End If
            e.newValue = value.ToString
        Catch ex As Exception
            ' ignore exception
            e.newValue = value.ToString
        End Try
        Dim oldValue As Double = _variableOmega0
        _variableOmega0 = value
        _rtEntryDimensionVariableO0 = _rtEntryVariableO0.Dimension
        _rtEntrySliderValueVariableO0 = _rtEntryVariableO0.SliderProperty.Value
        If Not PropertyVariableNumericValueO0 Is Nothing Then
            PropertyVariableNumericValueO0.Value = _variableOmega0
        End If
        updateInfoStrings()

        If oldValue <> value AndAlso Not Simulator Is Nothing AndAlso Not Simulator.isClosing Then
            Simulator.updateDisplayValuesChanged(False, False)
            If Not Document Is Nothing Then
                Document.fireDirtyChangePropertyChangedEvent("VariableOmega0")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts at the front, so later additions come first. createRtProperties adds Allgemein and
    ''' then Block, which leaves Block at index 0 and Allgemein at index 1.
    ''' </summary>
    Public Overridable Sub addRtProperty(ByVal elem As GraphicEditorLibIII.IPropertyElement)
        RtPropertyList.Insert(0, elem)
    End Sub

    ''' <summary>
    ''' idx counts from the end of the list. With three items, idx 0 inserts at position 3, which
    ''' appends, and idx 1 inserts at position 2, just before the last item.
    ''' </summary>
    Public Overridable Sub insertRtProperty(ByVal idx As Integer, ByVal elem As GraphicEditorLibIII.IPropertyElement)
        RtPropertyList.Insert(RtPropertyList.Count - idx, elem)
    End Sub

    Public Overridable Sub removeRtProperty(ByVal elem As GraphicEditorLibIII.IPropertyElement)
        RtPropertyList.Remove(elem)
    End Sub

    ''' <summary>
    ''' Rebuilds the lexicon from scratch. The list is created on first use and cleared otherwise,
    ''' then new categories and entries replace the old ones, and WithEvents moves each handler to
    ''' the new instance.
    ''' </summary>
    Public Overridable Sub createRtProperties()

        If RtPropertyList Is Nothing Then
            RtPropertyList = New System.Collections.ArrayList
        End If
        RtPropertyList.Clear()

        RTPropertyCategoryAllgemein = New GraphicEditorLibIII.PropertyCategoryControl(Nothing, "Allgemein")
        RTPropertyCategoryElement = New GraphicEditorLibIII.PropertyCategoryControl(Nothing, "Block")
        addRtProperty(RTPropertyCategoryAllgemein)
        addRtProperty(RTPropertyCategoryElement)

        ' rechts stehend erscheinen dann die Parameter
        ' reihenfolge der Parameter kann frei geändert werden

        RtPropertyTextEntryID = New GraphicEditorLibIII.PropertyTextEntry(Nothing, "ID", ID)
        ' ID and name are display-only here; the IDChanged and NameChanged handlers keep their
        ' texts current.
        With RtPropertyTextEntryID
            .TextPropertyEnabled = False
        End With

        RtPropertyTextEntryName = New GraphicEditorLibIII.PropertyTextEntry(Nothing, "Name", Name)
        With RtPropertyTextEntryName
            .TextPropertyEnabled = False
        End With

        RtPropertyTextEntryType = New GraphicEditorLibIII.PropertyTextEntry(Nothing, "Typ", "P")
        With RtPropertyTextEntryType
            .TextPropertyEnabled = False
            ' The type and part texts are taken from the panel list entries by enum index, so
            ' those panel entries must already exist when this runs.
            .Value = PropertyListEntryType.ListProperty.Items(ElementType)
        End With
        RtPropertyTextEntryPart = New GraphicEditorLibIII.PropertyTextEntry(Nothing, "Ist Teil von", "Regler")
        With RtPropertyTextEntryPart
            .TextPropertyEnabled = False
            .Value = PropertyListEntryPart.ListProperty.Items(ElementPart)
        End With

        RtPropertyTextEntryKeepVariable = New GraphicEditorLibIII.PropertyTextEntry(Nothing, "Variabel", "")
        With RtPropertyTextEntryKeepVariable
            .TextPropertyEnabled = False
            Dim index As Integer = 0
            If Not KeepVariable Then
                index = 1
            End If
            ' Uses index 0 for True and 1 for False, as the KeepVariable setter does when it later
            ' updates this text.
            .Value = PropertyBooleanEntryKeepVariable.ListProperty.Items.Item(index)
        End With


        RtPropertyImageEntryFormulaImage = New GraphicEditorLibIII.PropertyImageEntry(Nothing, "Formel", Nothing)
        With RtPropertyImageEntryFormulaImage
            ' Without a document the image stays empty until setFormulaImage fills it once the
            ' block has a document.
            If Not Document Is Nothing Then
                Dim imglist As System.Windows.Forms.ImageList
                imglist = CType(Document.getObject("ElementFormulaImages"), System.Windows.Forms.ImageList)
                .Value = imglist.Images.Item(ElementType)
            End If
        End With


        ' Created with 0.0 and not added to Block here. setVariableProperties adds those the
        ' formula uses once RtPropertyList is non-empty, and updateRTPropertyNumericValues
        ' restores their sliders.
        RtPropertyVariableNumericValueKP = New RTPropertyNumericVariableEntry(Nothing, "Kp", 0.0)
        RtPropertyVariableNumericValueKI = New RTPropertyNumericVariableEntry(Nothing, "Ki", 0.0)
        RtPropertyVariableNumericValueKD = New RTPropertyNumericVariableEntry(Nothing, "Kd", 0.0)
        RtPropertyVariableNumericValueTN = New RTPropertyNumericVariableEntry(Nothing, "Tn", 0.0)
        RtPropertyVariableNumericValueTV = New RTPropertyNumericVariableEntry(Nothing, "Tv", 0.0)
        RtPropertyVariableNumericValueT1 = New RTPropertyNumericVariableEntry(Nothing, "T1", 0.0)
        RtPropertyVariableNumericValueT2 = New RTPropertyNumericVariableEntry(Nothing, "T2", 0.0)
        RtPropertyVariableNumericValueD = New RTPropertyNumericVariableEntry(Nothing, "D", 0.0)
        RtPropertyVariableNumericValueO0 = New RTPropertyNumericVariableEntry(Nothing, "omega0", 0.0)

        With RTPropertyCategoryAllgemein
            .addElement(RtPropertyTextEntryID)
            .addElement(RtPropertyTextEntryName)
        End With

        ' Only the fixed descriptive entries go in here; the parameter entries are added after
        ' them by setVariableProperties, so they appear below the formula image.
        With RTPropertyCategoryElement
            .addElement(RtPropertyTextEntryType)
            .addElement(RtPropertyTextEntryPart)
            .addElement(RtPropertyTextEntryKeepVariable)
            .addElement(RtPropertyImageEntryFormulaImage)
        End With
    End Sub

    Friend _orientation As RTOrientation = RTOrientation.RT_HORIZONTAL
    ''' <summary>
    ''' Setting Orientation, even to the same value, refits Bounds around the current midpoint,
    ''' redraws the rotated pictures and rebuilds the labels. The Resize handler places the
    ''' connection points relative to the new size.
    ''' </summary>
    Public Property Orientation() As RTOrientation
        Get
            Return _orientation
        End Get
        Set(ByVal Value As RTOrientation)
            _orientation = Value
            updateBounds()
            setElementImage()
            updateInfoStrings()
        End Set
    End Property
    ''' <summary>
    ''' Keeps the midpoint and swaps width and height. With MidPoint (200, 100), horizontal gives a
    ''' 120x60 rectangle at (140, 70), and vertical gives a 60x120 rectangle at (170, 40).
    ''' </summary>
    Public Sub updateBounds()
        Dim center As Point = MidPoint
        If Orientation = RTOrientation.RT_HORIZONTAL Then
            Bounds = New Rectangle(center.X - 60, center.Y - 30, 120, 60)
        Else
            Bounds = New Rectangle(center.X - 30, center.Y - 60, 60, 120)
        End If
    End Sub

    Friend _elementType As RTElementType = RTElementType.P
    ''' <summary>
    ''' Used by XML loading and cloning. Unlike the list handler, it raises OnElementTypeChanged and
    ''' ElementTypeChanged, updates both entries, then calls setFormula and setElementImage, all
    ''' only when the value differs.
    ''' </summary>
    Public Property ElementType() As RTElementType
        Get
            Return _elementType
        End Get
        Set(ByVal Value As RTElementType)
            Dim oldValue As RTElementType = _elementType
            _elementType = Value
            If oldValue <> Value Then
                Me.OnElementTypeChanged(Me, New EventArgs)
                RaiseEvent ElementTypeChanged(Me, New EventArgs)
                If Not PropertyListEntryType Is Nothing Then
                    Dim index As Integer = ElementType
                    Dim typeText As String = CType(PropertyListEntryType.ListProperty.Items(index), String)
                    PropertyListEntryType.Value = typeText
                End If
                If Not RtPropertyTextEntryType Is Nothing Then
                    Dim index As Integer = ElementType
                    RtPropertyTextEntryType.Value = CStr(PropertyListEntryType.ListProperty.Items(index))
                End If
                setFormula()
                setElementImage()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Empty hook for subclasses, run before ElementTypeChanged is raised and before the formula is
    ''' switched.
    ''' </summary>
    Public Overridable Sub OnElementTypeChanged(ByVal sender As RTElement, ByVal e As EventArgs)
    End Sub

    Friend _elementPart As RTElementPartType = RTElementPartType.CONTROLLER
    ''' <summary>
    ''' On a change, syncs the panel list and the lexicon text by using ElementPart as an index into
    ''' the part list's items.
    ''' </summary>
    Public Property ElementPart() As RTElementPartType
        Get
            Return _elementPart
        End Get
        Set(ByVal Value As RTElementPartType)
            Dim oldValue As RTElementPartType = _elementPart
            _elementPart = Value
            If oldValue <> Value Then
                Me.OnElementPartChanged(Me, New EventArgs)
                RaiseEvent ElementPartChanged(Me, New EventArgs)
                If Not PropertyListEntryPart Is Nothing Then
                    Dim index As Integer = ElementPart
                    Dim partText As String = CType(PropertyListEntryPart.ListProperty.Items(index), String)
                    PropertyListEntryPart.Value = partText
                End If
                If Not RtPropertyTextEntryPart Is Nothing Then
                    Dim index As Integer = ElementPart
                    RtPropertyTextEntryPart.Value = CStr(PropertyListEntryPart.ListProperty.Items(index))
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Empty hook for subclasses, run before ElementPartChanged is raised.
    ''' </summary>
    Public Overridable Sub OnElementPartChanged(ByVal sender As RTElement, ByVal e As EventArgs)
    End Sub

    Friend _formula As RTFormula
    ''' <summary>
    ''' Replaced by setFormula whenever the type changes. The variable list of this formula decides
    ''' which parameter entries, icons, value lines and substitution rules appear.
    ''' </summary>
    Public Property Formula() As RTFormula
        Get
            Return _formula
        End Get
        Set(ByVal Value As RTFormula)
            _formula = Value
        End Set
    End Property

    ' values of the variables
    Friend _variableKp As Double = 0.0
    ''' <summary>
    ''' The nine parameter fields are shared by both entry sets, the labels and the formula
    ''' substitutions; all start at 0.0.
    ''' </summary>
    Friend _variableKi As Double = 0.0
    Friend _variableKd As Double = 0.0
    Friend _variableTn As Double = 0.0
    Friend _variableTv As Double = 0.0
    Friend _variableT1 As Double = 0.0
    Friend _variableT2 As Double = 0.0
    Friend _variableD As Double = 0.0
    Friend _variableOmega0 As Double = 0.0

    ''' <summary>
    ''' Builds a Mathematica rule list, in its linear box syntax, that renames the formula's
    ''' positional variables to display symbols. For variables Kp then Tn, the result reads
    ''' \!\(v\_1\)-&gt;\!\(K\_p\), \!\(v\_2\)-&gt;\!\(T\_n\), with the rules separated by a comma
    ''' and a space.
    ''' </summary>
    Public Function createSubstitutionFromInnerVariableIDsToVariables() As String
        Dim idx As Integer
        Dim res As String = ""
        Dim variables As System.Collections.ArrayList = Formula.VariablesToArray
        For idx = 0 To variables.Count - 1
            If res.Length > 0 Then
                res &= ", "
            End If
            ' Positions are 1-based, so idx 0 yields v_1.
            res &= "\!\(v\_" & idx + 1 & "\)->"

            Dim rtvariable As RTVariable = variables.Item(idx)
            ' suche passende Variable
            If rtvariable.Name.Equals("Kp") Then
                res &= "\!\(K\_p\)"
            End If
            If rtvariable.Name.Equals("Ki") Then
                res &= "\!\(K\_i\)"
            End If
            If rtvariable.Name.Equals("Kd") Then
                res &= "\!\(K\_d\)"
            End If
            If rtvariable.Name.Equals("Tn") Then
                res &= "\!\(T\_n\)"
            End If
            If rtvariable.Name.Equals("Tv") Then
                res &= "\!\(T\_v\)"
            End If
            If rtvariable.Name.Equals("T1") Then
                res &= "\!\(T\_1\)"
            End If
            If rtvariable.Name.Equals("T2") Then
                res &= "\!\(T\_2\)"
            End If
            If rtvariable.Name.Equals("D") Then
                res &= "\!\(D\)"
            End If
            If rtvariable.Name.Equals("omega0") Then
                res &= "\!\(\[Omega]\_0\)"
            End If

            ' Besides the nine parameter names, the generic names k, a, b, c and d map to
            ' themselves as plain symbols.
            If rtvariable.Name.Equals("k") Then
                res &= "\!\(k\)"
            End If
            If rtvariable.Name.Equals("a") Then
                res &= "\!\(a\)"
            End If
            If rtvariable.Name.Equals("b") Then
                res &= "\!\(b\)"
            End If
            If rtvariable.Name.Equals("c") Then
                res &= "\!\(c\)"
            End If
            If rtvariable.Name.Equals("d") Then
                res &= "\!\(d\)"
            End If
        Next idx
        Return res
    End Function

    ''' <summary>
    ''' Maps each RTElementType to its transfer-function template from RTFormulaBase; with no
    ''' matching case, Formula keeps its previous value. setVariableProperties runs afterwards in
    ''' every case, so the visible parameter entries follow the formula.
    ''' </summary>
    Public Sub setFormula()
        Select Case ElementType
            Case RTElementType.P
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_P
            Case RTElementType.I
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_I
            Case RTElementType.D
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_D
            Case RTElementType.PI
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PI
            Case RTElementType.PD
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PD
            Case RTElementType.PID
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PID
            Case RTElementType.PT1
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PT1
            Case RTElementType.PT2
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PT2
            Case RTElementType.I_2
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_I_2
            Case RTElementType.PI_2
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PI_2
            Case RTElementType.PD_2
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PD_2
            Case RTElementType.PID_2IDEAL_ADD
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PID_2IDEAL_ADD
            Case RTElementType.PID_2IDEAL_MUL
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PID_2IDEAL_MUL
            Case RTElementType.PID_2REAL_ADD
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PID_2REAL_ADD
            Case RTElementType.PID_2REAL_MUL
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PID_2REAL_MUL
            Case RTElementType.PT2_2
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PT2_2
            Case RTElementType.DT1
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_DT1
            Case RTElementType.PDT1
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PDT1
            Case RTElementType.PPT1
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PPT1
            Case RTElementType.PTt
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PTt
            Case RTElementType.PTa
                Formula = RegelungstechnikEditor.RTFormulaBase.TransferFunction_PTa
        End Select
        setVariableProperties()
    End Sub
    ''' <summary>
    ''' Removes whichever of the nine parameter entries are present in the panel's Block category
    ''' and, once the lexicon exists, in its Block category too. The Contains checks let this run
    ''' repeatedly without removing anything twice.
    ''' </summary>
    Friend Sub clearVariableProperies()
        ' Allgemein
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueKP) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueKP)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueKI) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueKI)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueKD) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueKD)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueTN) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueTN)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueTV) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueTV)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueT1) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueT1)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueT2) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueT2)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueD) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueD)
        End If
        If PropertyCategoryElement.Contains(PropertyVariableNumericValueO0) Then
            PropertyCategoryElement.removeElement(PropertyVariableNumericValueO0)
        End If

        ' A non-empty RtPropertyList means createRtProperties has run and
        ' RTPropertyCategoryElement exists.
        If RtPropertyList.Count > 0 Then
            ' Werte zu RT-Lexikon entfernen
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueKP) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueKP)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueKI) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueKI)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueKD) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueKD)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueTN) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueTN)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueTV) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueTV)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueT1) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueT1)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueT2) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueT2)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueD) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueD)
            End If
            If RTPropertyCategoryElement.Contains(RtPropertyVariableNumericValueO0) Then
                RTPropertyCategoryElement.removeElement(RtPropertyVariableNumericValueO0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exits while the panel is not built. Otherwise it clears all parameter entries and re-adds
    ''' one per RTVariableNumericValue of the formula, in formula order, to both Block categories; a
    ''' formula with Kp and Tn shows exactly those two editors. It then reports the change through
    ''' propertiesChangedOn.
    ''' </summary>
    Public Sub setVariableProperties()
        If PropertyCategoryElement Is Nothing Then
            Exit Sub
        End If

        clearVariableProperies()
        ' Clearing happens before this check, so a Nothing formula leaves no parameter entries at
        ' all.
        If Formula Is Nothing Then
            Exit Sub
        End If

        Dim variables As System.Collections.ArrayList
        variables = Formula.VariablesToArray

        Dim v As Object
        Dim rtvariable As RTVariableNumericValue
        For Each v In variables
            ' Variables of other RTVariable kinds get no entry, and a name outside the nine
            ' parameters adds nothing.
            If TypeOf v Is RTVariableNumericValue Then
                rtvariable = CType(v, RTVariableNumericValue)
                ' Allgemein
                If rtvariable.Name.Equals("Kp") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueKP)
                ElseIf rtvariable.Name.Equals("Ki") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueKI)
                ElseIf rtvariable.Name.Equals("Kd") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueKD)
                ElseIf rtvariable.Name.Equals("Tn") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueTN)
                ElseIf rtvariable.Name.Equals("Tv") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueTV)
                ElseIf rtvariable.Name.Equals("T1") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueT1)
                ElseIf rtvariable.Name.Equals("T2") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueT2)
                ElseIf rtvariable.Name.Equals("D") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueD)
                ElseIf rtvariable.Name.Equals("omega0") Then
                    PropertyCategoryElement.addElement(PropertyVariableNumericValueO0)
                End If
                If RtPropertyList.Count > 0 Then
                    If rtvariable.Name.Equals("Kp") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueKP)
                    ElseIf rtvariable.Name.Equals("Ki") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueKI)
                    ElseIf rtvariable.Name.Equals("Kd") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueKD)
                    ElseIf rtvariable.Name.Equals("Tn") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueTN)
                    ElseIf rtvariable.Name.Equals("Tv") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueTV)
                    ElseIf rtvariable.Name.Equals("T1") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueT1)
                    ElseIf rtvariable.Name.Equals("T2") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueT2)
                    ElseIf rtvariable.Name.Equals("D") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueD)
                    ElseIf rtvariable.Name.Equals("omega0") Then
                        RTPropertyCategoryElement.addElement(RtPropertyVariableNumericValueO0)
                    End If
                End If
            End If
        Next v

        If Document Is Nothing Then
            Exit Sub
        End If
        Document.propertiesChangedOn(Me)
    End Sub

    ''' <summary>
    ''' Programmatic setter used by loading and cloning. On a change it pushes the number into both
    ''' entries, but it neither rebuilds the labels nor marks the document dirty itself.
    ''' </summary>
    Public Property VariableKp() As Double
        Get
            Return _variableKp
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableKp
            _variableKp = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueKP Is Nothing Then
                    PropertyVariableNumericValueKP.Value = Value
                End If
                If Not RtPropertyVariableNumericValueKP Is Nothing Then
                    RtPropertyVariableNumericValueKP.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for Ki. Assigning the current value does nothing, so loading a file with Ki
    ''' equal to the default 0.0 leaves the entries untouched.
    ''' </summary>
    Public Property VariableKi() As Double
        Get
            Return _variableKi
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableKi
            _variableKi = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueKI Is Nothing Then
                    PropertyVariableNumericValueKI.Value = Value
                End If
                If Not RtPropertyVariableNumericValueKI Is Nothing Then
                    RtPropertyVariableNumericValueKI.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for Kd: the field is written first, then both entries receive the new number
    ''' only when it differs from the old one.
    ''' </summary>
    Public Property VariableKd() As Double
        Get
            Return _variableKd
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableKd
            _variableKd = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueKD Is Nothing Then
                    PropertyVariableNumericValueKD.Value = Value
                End If
                If Not RtPropertyVariableNumericValueKD Is Nothing Then
                    RtPropertyVariableNumericValueKD.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for Tn; the labels show the new value only after the next updateInfoStrings,
    ''' which postLoadingXML and CloneDataImpl both call.
    ''' </summary>
    Public Property VariableTn() As Double
        Get
            Return _variableTn
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableTn
            _variableTn = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueTN Is Nothing Then
                    PropertyVariableNumericValueTN.Value = Value
                End If
                If Not RtPropertyVariableNumericValueTN Is Nothing Then
                    RtPropertyVariableNumericValueTN.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for Tv, feeding both editors when the stored number changes.
    ''' </summary>
    Public Property VariableTv() As Double
        Get
            Return _variableTv
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableTv
            _variableTv = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueTV Is Nothing Then
                    PropertyVariableNumericValueTV.Value = Value
                End If
                If Not RtPropertyVariableNumericValueTV Is Nothing Then
                    RtPropertyVariableNumericValueTV.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for T1.
    ''' </summary>
    Public Property VariableT1() As Double
        Get
            Return _variableT1
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableT1
            _variableT1 = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueT1 Is Nothing Then
                    PropertyVariableNumericValueT1.Value = Value
                End If
                If Not RtPropertyVariableNumericValueT1 Is Nothing Then
                    RtPropertyVariableNumericValueT1.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for T2.
    ''' </summary>
    Public Property VariableT2() As Double
        Get
            Return _variableT2
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableT2
            _variableT2 = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueT2 Is Nothing Then
                    PropertyVariableNumericValueT2.Value = Value
                End If
                If Not RtPropertyVariableNumericValueT2 Is Nothing Then
                    RtPropertyVariableNumericValueT2.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for D.
    ''' </summary>
    Public Property VariableD() As Double
        Get
            Return _variableD
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableD
            _variableD = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueD Is Nothing Then
                    PropertyVariableNumericValueD.Value = Value
                End If
                If Not RtPropertyVariableNumericValueD Is Nothing Then
                    RtPropertyVariableNumericValueD.Value = Value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern for omega0; its entries are the O0 editors in the panel and in the lexicon.
    ''' </summary>
    Public Property VariableOmega0() As Double
        Get
            Return _variableOmega0
        End Get
        Set(ByVal Value As Double)
            Dim oldValue As Double = _variableOmega0
            _variableOmega0 = Value
            If oldValue <> Value Then
                If Not PropertyVariableNumericValueO0 Is Nothing Then
                    PropertyVariableNumericValueO0.Value = Value
                End If
                If Not RtPropertyVariableNumericValueO0 Is Nothing Then
                    RtPropertyVariableNumericValueO0.Value = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The type picture drawn at the block's origin; for a vertical block it holds a rotated copy.
    ''' </summary>
    Friend _elementImage As System.Drawing.Image
    Public Property ElementImage() As System.Drawing.Image
        Get
            Return _elementImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            _elementImage = Value
        End Set
    End Property
    ''' <summary>
    ''' Looks up the picture for the current type by index in ElementTypeImages. A vertical block
    ''' gets a clone rotated by 270 degrees, so the shared list image stays unrotated. A missing or
    ''' too-short list keeps the previous picture; the parameter strip and formula image are
    ''' refreshed afterwards in either case.
    ''' </summary>
    Friend Sub setElementImage()
        If Document Is Nothing Then
            Exit Sub
        End If
        Dim imglist As System.Windows.Forms.ImageList
        imglist = CType(Document.getObject("ElementTypeImages"), System.Windows.Forms.ImageList)
        Dim img As Image
        Dim idx As Integer
        idx = ElementType
        ' Count > idx guards the index; for example, with 19 pictures, a type value of 19 or above
        ' keeps whatever picture was set before.
        If Not imglist Is Nothing AndAlso imglist.Images.Count > idx Then
            img = imglist.Images.Item(idx)
            If Orientation = RTOrientation.RT_HORIZONTAL Then
                ElementImage = img
            Else
                img = CType(img.Clone, Image)
                img.RotateFlip(RotateFlipType.Rotate270FlipNone)
                ElementImage = img
            End If
        End If

        setVariableImage()
        setFormulaImage()

    End Sub
    ''' <summary>
    ''' Uses the same type index into ElementFormulaImages and hands the picture, unrotated, to both
    ''' formula image entries that exist.
    ''' </summary>
    Friend Sub setFormulaImage()
        If Document Is Nothing Then
            Exit Sub
        End If
        Dim imglist As System.Windows.Forms.ImageList
        imglist = CType(Document.getObject("ElementFormulaImages"), System.Windows.Forms.ImageList)
        Dim img As Image
        Dim idx As Integer
        idx = ElementType
        If Not imglist Is Nothing AndAlso imglist.Images.Count > idx Then
            img = imglist.Images.Item(idx)
            If Not PropertyImageEntryFormulaImage Is Nothing Then
                PropertyImageEntryFormulaImage.Value = img
            End If
            If Not RtPropertyImageEntryFormulaImage Is Nothing Then
                RtPropertyImageEntryFormulaImage.Value = img
            End If
        End If
    End Sub

    Friend _variableImage As Image
    ''' <summary>
    ''' The composed parameter icon strip from setVariableImage, 120x15, or 15x120 when vertical.
    ''' </summary>
    Public Property VariableImage() As System.Drawing.Image
        Get
            Return _variableImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            _variableImage = Value
        End Set
    End Property
    ''' <summary>
    ''' Composes a 120x15 strip of parameter icons. Kp, Ki and Kd, marked by isSpec, are packed from
    ''' the left edge, and the other six parameters from the right edge. A 5-pixel separator, icon
    ''' 0, sits between neighbours within a group.
    ''' </summary>
    Public Sub setVariableImage()
        If Formula Is Nothing Then
            Exit Sub
        End If
        Dim images1 As System.Collections.ArrayList = New System.Collections.ArrayList()
        Dim images2 As System.Collections.ArrayList = New System.Collections.ArrayList()
        If Document Is Nothing Then
            Exit Sub
        End If
        Dim imglist As System.Windows.Forms.ImageList
        imglist = CType(Document.getObject("VariableImages"), System.Windows.Forms.ImageList)
        If imglist Is Nothing Then
            Exit Sub
        End If

        ' Abstand der aussenliegensden Bilder zueinander
        Dim locX1 As Integer = 0
        ' The right group's positions start at 120 and grow past it; they are shifted back by the
        ' group's total width when drawn.
        Dim locX2 As Integer = 120
        Dim idx As Integer = 0
        Dim isSpec As Boolean = True
        Dim imgWidth As Integer = 0
        Dim idx1 As Integer
        ' Bilder hinzufuegen
        Dim variables As System.Collections.ArrayList
        variables = Formula.VariablesToArray
        Dim v As Object
        Dim rtvariable As RTVariableNumericValue
        For Each v In variables
            If TypeOf v Is RTVariableNumericValue Then
                rtvariable = CType(v, RTVariableNumericValue)
                ' Allgemein
                If rtvariable.Name.Equals("Kp") Then
                    idx = 1
                    isSpec = True
                    ' Every parameter icon is 15 pixels wide, and idx picks the icon at the same
                    ' index the entry setters use.
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("Ki") Then
                    idx = 2
                    isSpec = True
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("Kd") Then
                    idx = 3
                    isSpec = True
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("Tn") Then
                    idx = 4
                    isSpec = False
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("Tv") Then
                    idx = 5
                    isSpec = False
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("T1") Then
                    idx = 6
                    isSpec = False
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("T2") Then
                    idx = 7
                    isSpec = False
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("D") Then
                    idx = 8
                    isSpec = False
                    imgWidth = 15
                ElseIf rtvariable.Name.Equals("omega0") Then
                    idx = 9
                    isSpec = False
                    imgWidth = 15
                End If
                ' eine der Variablen enthalten
                If isSpec Then
                    ' add grenzbild
                    If images1.Count > 0 Then
                        ' A separator precedes every icon except the first of its group: for Kp
                        ' then Ki, Kp is drawn at 0, the separator at 15 and Ki at 20.
                        Dim borderImg As New VariableImage()
                        With borderImg
                            .img = imglist.Images.Item(0)
                            .locX = locX1
                            .width = 5
                            locX1 += .width
                        End With
                        images1.Add(borderImg)
                    End If
                    ' add wert
                    Dim varimg As New VariableImage()
                    With varimg
                        .img = imglist.Images.Item(idx)
                        .locX = locX1
                        .width = imgWidth
                        locX1 += .width
                    End With
                    images1.Add(varimg)
                Else
                    ' add grenzbild
                    If images2.Count > 0 Then
                        ' The right group uses the same rule, starting from 120, so its widths
                        ' accumulate in locX2.
                        Dim borderImg As New VariableImage()
                        With borderImg
                            .img = imglist.Images.Item(0)
                            .locX = locX2
                            .width = 5
                            locX2 += .width
                        End With
                        images2.Add(borderImg)
                    End If
                    ' add wert
                    Dim varimg As New VariableImage()
                    With varimg
                        .img = imglist.Images.Item(idx)
                        .locX = locX2
                        .width = imgWidth
                        locX2 += .width
                    End With
                    images2.Add(varimg)
                End If
            End If
        Next v

        ' create the Bitmap
        Dim bmp As New Bitmap(120, 15, Imaging.PixelFormat.Format32bppArgb)
        ' A new 32-bit ARGB bitmap starts fully transparent, so only the icons cover the block's
        ' fill where the strip is drawn.
        Dim gr As Graphics = Graphics.FromImage(bmp)
        Dim img As VariableImage
        For Each img In images1
            gr.DrawImage(img.img, img.locX, 0)
        Next img
        ' idx1 sums the right group's widths. With Tn, a separator and Tv it is 15 + 5 + 15 = 35,
        ' so icons at 120, 135 and 140 are drawn at 85, 100 and 105, and the group ends flush at
        ' 120.
        idx1 = 0
        For Each img In images2
            idx1 += img.width
        Next img
        For Each img In images2
            gr.DrawImage(img.img, img.locX - idx1, 0)
        Next img
        gr.Dispose()

        ' A vertical block gets the strip rotated by 270 degrees to 15x120, which OnPaint draws 15
        ' pixels left of the block; the unrotated original is disposed once it has been cloned.
        If Orientation = RTOrientation.RT_HORIZONTAL Then
            Me.VariableImage = bmp
        Else
            Dim original As Bitmap = bmp
            bmp = CType(bmp.Clone, Bitmap)
            original.Dispose()
            bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
            Me.VariableImage = bmp
        End If
    End Sub
    ''' <summary>
    ''' Hover or dragging takes precedence over selection when choosing colors. The order is fill,
    ''' type picture, parameter strip, border on top, then labels. The strip lies 15 pixels above
    ''' the block when horizontal, or to its left when vertical, outside the 0 to Width, 0 to Height
    ''' area.
    ''' </summary>
    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' get foreground, backgound and textcolor
        Dim txtColor As Color
        Dim penColor, fillColor As System.Drawing.Color
        If isMouseInside OrElse isDragging Then
            penColor = HoverForeColor
            fillColor = HoverBackColor
            txtColor = HoverTextColor
        ElseIf Selected Then
            penColor = SelectedForeColor
            fillColor = SelectedBackColor
            txtColor = SelectedTextColor
        Else
            penColor = ForeColor
            fillColor = BackColor
            txtColor = TextColor
        End If

        ' get graphics handle
        Dim g As Graphics = e.Graphics

        ' draw rectangle
        Dim myPen As New Pen(penColor, 2)
        Dim fillBrush As New SolidBrush(fillColor)
        g.FillRectangle(fillBrush, New Rectangle(0, 0, Width, Height))
        fillBrush.Dispose()

        If Not ElementImage Is Nothing Then
            g.DrawImage(ElementImage, 0, 0)
        End If
        If Not VariableImage Is Nothing Then
            If Orientation = RTOrientation.RT_HORIZONTAL Then
                ' The negative offsets place the strip in the margin that the label rectangle
                ' below leaves free.
                g.DrawImage(VariableImage, 0, -15)
            Else
                g.DrawImage(VariableImage, -15, 0)
            End If
        End If
        g.DrawRectangle(myPen, New Rectangle(0, 0, Width, Height))
        myPen.Dispose()

        ' zeichne Information
        If Orientation = RTOrientation.RT_HORIZONTAL Then
            ' The label rectangle reaches 10 pixels sideways and 25 above the block in horizontal
            ' mode, so top text clears the 15-pixel parameter strip; vertical mode swaps the axes.
            paintID_Name_Values(g, New Rectangle(-10, -25, Width + 20, Height + 35), Font, txtColor)
        Else
            paintID_Name_Values(g, New Rectangle(-25, -10, Width + 35, Height + 20), Font, txtColor)
        End If
    End Sub

    ' info strings around the element
    Friend _topStrings() As String = {""}
    ''' <summary>
    ''' Each side starts as one empty line, so painting before updateInfoStrings draws nothing
    ''' visible.
    ''' </summary>
    Friend _bottomStrings() As String = {""}
    Friend _leftStrings() As String = {""}
    Friend _rightStrings() As String = {""}

    ''' <summary>
    ''' Collects the ID, name and parameter values into four per-side texts. When several go to the
    ''' same side they are appended in that order with line breaks, then each text is split into
    ''' lines. With ID and name on Bottom and values on Right, the bottom holds the ID then the
    ''' name, and the right holds one line per parameter.
    ''' </summary>
    Public Sub updateInfoStrings()
        Dim info1 As String = ""
        Dim info2 As String = ""
        Dim info3 As String = ""
        Dim info4 As String = ""
        Select Case _showID
            Case TextAlignment.None
            Case TextAlignment.Top
                If info1.Length = 0 Then
                    info1 = ID
                Else
                    info1 &= vbNewLine & ID
                End If
            Case TextAlignment.Bottom
                If info2.Length = 0 Then
                    info2 = ID
                Else
                    info2 &= vbNewLine & ID
                End If
            Case TextAlignment.Left
                If info3.Length = 0 Then
                    info3 = ID
                Else
                    info3 &= vbNewLine & ID
                End If
            Case TextAlignment.Right
                If info4.Length = 0 Then
                    info4 = ID
                Else
                    info4 &= vbNewLine & ID
                End If
        End Select
        Select Case _showName
            Case TextAlignment.None
            Case TextAlignment.Top
                If info1.Length = 0 Then
                    info1 = Name
                Else
                    info1 &= vbNewLine & Name
                End If
            Case TextAlignment.Bottom
                If info2.Length = 0 Then
                    info2 = Name
                Else
                    info2 &= vbNewLine & Name
                End If
            Case TextAlignment.Left
                If info3.Length = 0 Then
                    info3 = Name
                Else
                    info3 &= vbNewLine & Name
                End If
            Case TextAlignment.Right
                If info4.Length = 0 Then
                    info4 = Name
                Else
                    info4 &= vbNewLine & Name
                End If
        End Select

        Select Case _showValues
            Case TextAlignment.None
            Case TextAlignment.Top
                If info1.Length = 0 Then
                    info1 = createValuesStr()
                Else
                    info1 &= vbNewLine & createValuesStr()
                End If
            Case TextAlignment.Bottom
                If info2.Length = 0 Then
                    info2 = createValuesStr()
                Else
                    info2 &= vbNewLine & createValuesStr()
                End If
            Case TextAlignment.Left
                If info3.Length = 0 Then
                    info3 = createValuesStr()
                Else
                    info3 &= vbNewLine & createValuesStr()
                End If
            Case TextAlignment.Right
                If info4.Length = 0 Then
                    info4 = createValuesStr()
                Else
                    info4 &= vbNewLine & createValuesStr()
                End If
        End Select

        ' Splitting on line feed turns each vbNewLine-joined text into its lines; a side with
        ' nothing yields a one-element array holding an empty string.
        Dim seps() As Char = vbLf.ToCharArray
        _topStrings = info1.Split(seps)
        _bottomStrings = info2.Split(seps)
        _leftStrings = info3.Split(seps)
        _rightStrings = info4.Split(seps)

        ' Every caller of this method also triggers an immediate repaint when the block is
        ' attached to a document.
        If Not Document Is Nothing Then
            Document.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Draws the four string arrays around rect in element coordinates. Top lines end at rect's top
    ''' edge and bottom lines start at its bottom edge, both centered on the element's width. Left
    ''' lines share one x, set by the widest line, so that line ends at rect's left edge; right
    ''' lines start at rect's right edge. Left and right blocks are centered vertically on rect.
    ''' </summary>
    Public Sub paintID_Name_Values(ByVal g As System.Drawing.Graphics, ByVal rect As Rectangle, ByVal f As System.Drawing.Font, ByVal col As System.Drawing.Color)
        Dim textBrush As Brush = New SolidBrush(col)

        ' top strings
        Dim idx As Integer
        Dim heightStr As Integer
        Dim stringsLength As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim sz As System.Drawing.SizeF
        If _topStrings.Length > 0 Then
            heightStr = Font.Height
            ' For example, with two top lines, a font height of 16 and rect.Y at -25, the first
            ' line starts at -57 and the second at -41.
            y1 = rect.Y - heightStr * _topStrings.Length
            For idx = 0 To _topStrings.Length - 1
                sz = g.MeasureString(_topStrings(idx), Font)
                stringsLength = CInt(sz.Width)
                g.DrawString(_topStrings(idx), Font, textBrush, CInt((Me.Width - stringsLength) / 2), y1 + heightStr * idx)
            Next idx
        End If

        ' bottom strings
        If _bottomStrings.Length > 0 Then
            heightStr = Font.Height
            ' Bottom lines start at rect's lower edge; for a horizontal block, -25 + 95 = 70,
            ' which is 10 pixels below the 60-pixel box.
            y2 = rect.Y + rect.Height
            For idx = 0 To _bottomStrings.Length - 1
                sz = g.MeasureString(_bottomStrings(idx), Font)
                stringsLength = CInt(sz.Width)
                g.DrawString(_bottomStrings(idx), Font, textBrush, CInt((Me.Width - stringsLength) / 2), y2 + heightStr * idx)
            Next idx
        End If

        ' left strings
        Dim idx1 As Integer
        Dim x2 As Integer
        Dim y3 As Integer
        If _leftStrings.Length > 0 Then
            heightStr = Font.Height
            ' Vertical centering takes rect.Y plus half of rect.Height minus half the height of
            ' the lines. For the horizontal rect (-10, -25, 140, 95) with two 16-pixel lines this
            ' gives -25 + 48 - 16 = 7, since CInt rounds 47.5 to 48.
            y3 = rect.Y + CInt(rect.Height / 2) - CInt(heightStr * _leftStrings.Length / 2)
            x2 = rect.X
            For idx1 = 0 To _leftStrings.Length - 1
                sz = g.MeasureString(_leftStrings(idx1), Font)
                stringsLength = CInt(sz.Width)
                ' x2 ends at the leftmost start, so the widest line touches rect's left edge; for
                ' example, a 40-pixel line with rect.X at -10 starts at -50.
                If rect.X - stringsLength < x2 Then
                    x2 = rect.X - stringsLength
                End If
            Next idx1
            For idx1 = 0 To _leftStrings.Length - 1
                g.DrawString(_leftStrings(idx1), Font, textBrush, x2, y3 + heightStr * idx1)
            Next idx1
        End If

        ' right strings
        Dim x3 As Integer
        Dim y4 As Integer
        If _rightStrings.Length > 0 Then
            heightStr = Font.Height
            y4 = rect.Y + CInt(rect.Height / 2) - CInt(heightStr * _rightStrings.Length / 2)
            ' Right lines start at rect.X + rect.Width, which is Width + 10 for both orientations,
            ' because the vertical rect is 35 wider but starts 25 to the left.
            x3 = rect.X + rect.Width
            For idx1 = 0 To _rightStrings.Length - 1
                g.DrawString(_rightStrings(idx1), Font, textBrush, x3, y4 + heightStr * idx1)
            Next idx1
        End If
        textBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one "Name = value" line per numeric variable of the formula, joined by vbNewLine,
    ''' with omega0 labeled Omega0. With Kp 2 and Tn 0.5 the text is "Kp = 2" followed by "Tn =
    ''' 0.5", with numbers formatted by the current culture.
    ''' </summary>
    Public Function createValuesStr() As String
        Dim result As String = ""
        If Formula Is Nothing Then
            Return result
        End If

        Dim variables As System.Collections.ArrayList = Formula.VariablesToArray
        Dim v As Object
        Dim rtvariable As RTVariableNumericValue
        Dim txt As String = ""
        For Each v In variables
            If TypeOf v Is RTVariableNumericValue Then
                rtvariable = CType(v, RTVariableNumericValue)
                If rtvariable.Name.Equals("Kp") Then
                    txt = "Kp = " & VariableKp.ToString
                ElseIf rtvariable.Name.Equals("Ki") Then
                    txt = "Ki = " & VariableKi.ToString
                ElseIf rtvariable.Name.Equals("Kd") Then
                    txt = "Kd = " & VariableKd.ToString
                ElseIf rtvariable.Name.Equals("Tn") Then
                    txt = "Tn = " & VariableTn.ToString
                ElseIf rtvariable.Name.Equals("Tv") Then
                    txt = "Tv = " & VariableTv.ToString
                ElseIf rtvariable.Name.Equals("T1") Then
                    txt = "T1 = " & VariableT1.ToString
                ElseIf rtvariable.Name.Equals("T2") Then
                    txt = "T2 = " & VariableT2.ToString
                ElseIf rtvariable.Name.Equals("D") Then
                    txt = "D = " & VariableD.ToString
                ElseIf rtvariable.Name.Equals("omega0") Then
                    txt = "Omega0 = " & VariableOmega0.ToString
                End If
                If result.Length = 0 Then
                    result = txt
                Else
                    result &= vbNewLine & txt
                End If
            End If
        Next v

        Return result
    End Function

    ''' <summary>
    ''' Only the block rectangle is added, so the parameter strip and the labels painted outside it
    ''' are not part of the region built here.
    ''' </summary>
    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        grPath.AddRectangle(New Rectangle(0, 0, Width, Height))
    End Sub
    ''' <summary>
    ''' Uses the same color choice and drawing order as OnPaint, but in page coordinates shifted by
    ''' the offsets. For example, a horizontal element at (300, 200) with offsets (100, 50) passes
    ''' corners (200, 150) and (320, 210) for its box.
    ''' </summary>
    Public Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        ' what´s the current  status ?
        Dim txtColor As Color
        Dim penColor, fillColor As System.Drawing.Color
        If isMouseInside OrElse isDragging Then
            penColor = HoverForeColor
            fillColor = HoverBackColor
            txtColor = HoverTextColor
        ElseIf Selected Then
            penColor = SelectedForeColor
            fillColor = SelectedBackColor
            txtColor = SelectedTextColor
        Else
            penColor = ForeColor
            fillColor = BackColor
            txtColor = TextColor
        End If
        doc.RenderDirectRectangle(X - offsetX, Y - offsetY, X - offsetX + Width, Y - offsetY + Height, penColor, 2, fillColor)
        If Not ElementImage Is Nothing Then
            doc.RenderDirectImage(X - offsetX, Y - offsetY, ElementImage)
        End If
        If Not VariableImage Is Nothing Then
            If Orientation = RTOrientation.RT_HORIZONTAL Then
                doc.RenderDirectImage(X - offsetX, Y - offsetY - 15, VariableImage)
            Else
                doc.RenderDirectImage(X - offsetX - 15, Y - offsetY, VariableImage)
            End If
        End If

        ' print information
        If Orientation = RTOrientation.RT_HORIZONTAL Then
            printID_Name_Values(doc, New Rectangle(X - offsetX - 10, Y - offsetY - 25, Width + 20, Height + 35), Font, txtColor)
        Else
            printID_Name_Values(doc, New Rectangle(X - offsetX - 25, Y - offsetY - 10, Width + 35, Height + 20), Font, txtColor)
        End If

    End Sub

    ''' <summary>
    ''' Print counterpart of paintID_Name_Values, measured through C1PrintDocument. Because rect is
    ''' already in page coordinates, top and bottom lines are centered within rect rather than on
    ''' the element width.
    ''' </summary>
    Public Sub printID_Name_Values(ByVal doc As C1.C1PrintDocument.C1PrintDocument, ByVal rect As Rectangle, ByVal f As System.Drawing.Font, ByVal col As System.Drawing.Color)

        ' top strings
        Dim idx As Integer
        Dim heightStr As Integer
        Dim stringsLength As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        If _topStrings.Length > 0 Then
            heightStr = f.Height
            y1 = rect.Y - heightStr * _topStrings.Length
            For idx = 0 To _topStrings.Length - 1
                ' The measured width is passed to RenderDirectText as the box width, so each
                ' centered line gets exactly the space it needs.
                stringsLength = doc.MeasureDirectText(_topStrings(idx), Nothing, f).Width
                doc.RenderDirectText(rect.X + CInt((rect.Width - stringsLength) / 2), y1 + heightStr * idx, _topStrings(idx), stringsLength, f, col, AlignHorzEnum.Center)
            Next idx
        End If

        ' bottom strings
        If _bottomStrings.Length > 0 Then
            heightStr = f.Height
            y2 = rect.Y + rect.Height
            For idx = 0 To _bottomStrings.Length - 1
                stringsLength = doc.MeasureDirectText(_bottomStrings(idx), Nothing, f).Width
                doc.RenderDirectText(rect.X + CInt((rect.Width - stringsLength) / 2), y2 + heightStr * idx, _bottomStrings(idx), stringsLength, f, col, AlignHorzEnum.Center)
            Next idx
        End If

        ' left strings
        Dim idx1 As Integer
        Dim x2 As Integer
        Dim y3 As Integer
        If _leftStrings.Length > 0 Then
            heightStr = Font.Height
            y3 = rect.Y + CInt(rect.Height / 2) - CInt(heightStr * _leftStrings.Length / 2)
            x2 = rect.X
            For idx1 = 0 To _leftStrings.Length - 1
                stringsLength = doc.MeasureDirectText(_leftStrings(idx1), Nothing, f).Width
                If rect.X - stringsLength < x2 Then
                    x2 = rect.X - stringsLength
                End If
            Next idx1
            For idx1 = 0 To _leftStrings.Length - 1
                stringsLength = doc.MeasureDirectText(_leftStrings(idx1), Nothing, f).Width
                doc.RenderDirectText(x2, y3 + heightStr * idx1, _leftStrings(idx1), stringsLength, f, col, AlignHorzEnum.Left)
            Next idx1
        End If

        ' right strings
        Dim x3 As Integer
        Dim y4 As Integer
        If _rightStrings.Length > 0 Then
            heightStr = Font.Height
            y4 = rect.Y + CInt(rect.Height / 2) - CInt(heightStr * _rightStrings.Length / 2)
            x3 = rect.X + rect.Width
            For idx1 = 0 To _rightStrings.Length - 1
                stringsLength = doc.MeasureDirectText(_rightStrings(idx1), Nothing, f).Width
                doc.RenderDirectText(x3, y4 + heightStr * idx1, _rightStrings(idx1), stringsLength, f, col, AlignHorzEnum.Left)
            Next idx1
        End If

    End Sub

    ''' <summary>
    ''' Selecting shows every child graphic element, connection points included, and brings the
    ''' block to the front; deselecting hides them again. Document is used here without a check, so
    ''' an attached document is expected.
    ''' </summary>
    Private Sub RTElement_SelectedChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs) Handles MyBase.SelectedChanged
        If Selected Then
            Dim g As GraphicElement
            For Each g In GraphicElements
                g.Visible = True
            Next g
            ' Element (und Anschluesse) ganz nach vorn holen
            Document.ToFront(Me)
        Else
            Dim g As GraphicElement
            For Each g In GraphicElements
                g.Visible = False
            Next g
        End If
    End Sub
    ''' <summary>
    ''' While the block is not selected, hovering shows its connection points; a selected block
    ''' already shows them through the selection handler.
    ''' </summary>
    Private Sub RTElement_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseEnter
        If Not Selected Then
            Dim cp As GraphicEditorLibIII.ConnectionPoint
            For Each cp In ConnectionPoints
                cp.Visible = True
            Next
            Document.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Hides the points again on leave, unless the block is selected, in which case they stay
    ''' visible until deselection.
    ''' </summary>
    Private Sub RTElement_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseLeave
        If Not Selected Then
            Dim cp As GraphicEditorLibIII.ConnectionPoint
            For Each cp In ConnectionPoints
                cp.Visible = False
            Next
            Document.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Casts the path point's parent to PathElement; any other parent type makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    Private Sub RTElement_Connecting(ByVal sender As Object, ByVal e As GraphicEditorLibIII.ConnectionEventArgs) Handles MyBase.Connecting
        Dim pe As PathElement = CType(CType(e.pp, GraphicElement).Parent, PathElement)
    End Sub

    ''' <summary>
    ''' Stops any pending hide first, so points shown while a drag passes over the block do not
    ''' disappear while the drag is still over it.
    ''' </summary>
    Private Sub RTElement_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.DragEnter
        connectionPointTimer.Stop()
        If Not Selected Then
            Dim cp As GraphicEditorLibIII.ConnectionPoint
            For Each cp In ConnectionPoints
                cp.Visible = True
            Next
            Document.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Starts the one-second delay instead of hiding at once, which leaves the points briefly
    ''' visible after the drag moves away.
    ''' </summary>
    Private Sub RTElement_DragLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.DragLeave
        If Not Selected Then
            connectionPointTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' After a drag ends over an unselected block, the points are hidden by the timer one second
    ''' later.
    ''' </summary>
    Private Sub RTElement_DragEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal exclude As GraphicEditorLibIII.GraphicElement) Handles MyBase.DragEnd
        If Not Selected Then
            connectionPointTimer.Start()
        End If
    End Sub
    ''' <summary>
    ''' Stops the timer before anything else, so it fires only once per Start; a block that became
    ''' selected in the meantime keeps its points visible.
    ''' </summary>
    Private Sub connectionPointTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles connectionPointTimer.Tick
        connectionPointTimer.Stop()
        If Not Selected Then
            Dim cp As GraphicEditorLibIII.ConnectionPoint
            For Each cp In ConnectionPoints
                cp.Visible = False
            Next
            Document.Refresh()
        End If
    End Sub

    Private Sub RTElement_OpeningContextMenu(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal cm As C1.Win.C1Command.C1ContextMenu, ByVal menuX As Integer, ByVal menuY As Integer) Handles MyBase.OpeningContextMenu
        Dim title As String
        title = "RTElement - " & sender.ID
    End Sub

    ''' <summary>
    ''' Enums are written as integers, and parameters only for variables the current formula
    ''' contains, each with its cached Dimension and slider position. Numbers use the current
    ''' culture's ToString, and loadXMLAttributes reads them back with Double.Parse in the current
    ''' culture.
    ''' </summary>
    Public Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)

        ' write part specific attributes
        writer.WriteAttributeString("showID", CInt(_showID).ToString)
        writer.WriteAttributeString("showName", CInt(_showName).ToString)
        writer.WriteAttributeString("showValues", CInt(_showValues).ToString)

        writer.WriteAttributeString("elementType", "" & CInt(ElementType).ToString)
        writer.WriteAttributeString("orientation", CInt(Orientation).ToString)
        If Not Formula Is Nothing Then
            ' Refreshes the caches from all nine lexicon entries so the saved slider state matches
            ' the UI; createRtProperties must therefore have run before saving.
            updateRTEntryPropertyVariables()
            If Formula.existVariable("Kp") Then
                writer.WriteAttributeString("variableKp", VariableKp.ToString)
                writer.WriteAttributeString("variableKpDim", _rtEntryDimensionVariableKp.ToString)
                writer.WriteAttributeString("variableKpSlider", _rtEntrySliderValueVariableKp.ToString)
            End If
            If Formula.existVariable("Ki") Then
                writer.WriteAttributeString("variableKi", VariableKi.ToString)
                writer.WriteAttributeString("variableKiDim", _rtEntryDimensionVariableKi.ToString)
                writer.WriteAttributeString("variableKiSlider", _rtEntrySliderValueVariableKi.ToString)
            End If
            If Formula.existVariable("Kd") Then
                writer.WriteAttributeString("variableKd", VariableKd.ToString)
                writer.WriteAttributeString("variableKdDim", _rtEntryDimensionVariableKd.ToString)
                writer.WriteAttributeString("variableKdSlider", _rtEntrySliderValueVariableKd.ToString)
            End If
            If Formula.existVariable("Tn") Then
                writer.WriteAttributeString("variableTn", VariableTn.ToString)
                writer.WriteAttributeString("variableTnDim", _rtEntryDimensionVariableTn.ToString)
                writer.WriteAttributeString("variableTnSlider", _rtEntrySliderValueVariableTn.ToString)
            End If
            If Formula.existVariable("Tv") Then
                writer.WriteAttributeString("variableTv", VariableTv.ToString)
                writer.WriteAttributeString("variableTvDim", _rtEntryDimensionVariableTv.ToString)
                writer.WriteAttributeString("variableTvSlider", _rtEntrySliderValueVariableTv.ToString)
            End If
            If Formula.existVariable("T1") Then
                writer.WriteAttributeString("variableT1", VariableT1.ToString)
                writer.WriteAttributeString("variableT1Dim", _rtEntryDimensionVariableT1.ToString)
                writer.WriteAttributeString("variableT1Slider", _rtEntrySliderValueVariableT1.ToString)
            End If
            If Formula.existVariable("T2") Then
                writer.WriteAttributeString("variableT2", VariableT2.ToString)
                writer.WriteAttributeString("variableT2Dim", _rtEntryDimensionVariableT2.ToString)
                writer.WriteAttributeString("variableT2Slider", _rtEntrySliderValueVariableT2.ToString)
            End If
            If Formula.existVariable("D") Then
                writer.WriteAttributeString("variableD", VariableD.ToString)
                writer.WriteAttributeString("variableDDim", _rtEntryDimensionVariableD.ToString)
                writer.WriteAttributeString("variableDSlider", _rtEntrySliderValueVariableD.ToString)
            End If
            If Formula.existVariable("omega0") Then
                writer.WriteAttributeString("variableOmega0", VariableOmega0.ToString)
                writer.WriteAttributeString("variableOmega0Dim", _rtEntryDimensionVariableO0.ToString)
                writer.WriteAttributeString("variableOmega0Slider", _rtEntrySliderValueVariableO0.ToString)
            End If
        End If
        writer.WriteAttributeString("elementPart", "" & CInt(ElementPart).ToString)
        ' Boolean.ToString writes True or False, which Boolean.Parse accepts when loading.
        writer.WriteAttributeString("keepVariable", "" & KeepVariable.ToString)

        ' The transformation number is saved so the renamed variables v_i_N stay the same after
        ' reloading.
        writer.WriteAttributeString("transformationIDNum", "" & TransformationIDNumber)

    End Sub
    ''' <summary>
    ''' Every attribute is optional, and a missing one keeps the current value. The show fields are
    ''' set directly without updating their list entries; the Orientation setter and postLoadingXML
    ''' rebuild the labels from them. Malformed numbers make Integer.Parse or Double.Parse throw,
    ''' except for keepVariable, whose parse error is swallowed.
    ''' </summary>
    Public Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)

        If Not reader.GetAttribute("showID") Is Nothing Then
            _showID = Integer.Parse(reader.GetAttribute("showID"))
        End If
        If Not reader.GetAttribute("showName") Is Nothing Then
            _showName = Integer.Parse(reader.GetAttribute("showName"))
        End If
        If Not reader.GetAttribute("showValues") Is Nothing Then
            _showValues = Integer.Parse(reader.GetAttribute("showValues"))
        End If

        If Not reader.GetAttribute("elementType") Is Nothing Then
            ' The type is read before the parameters: its setter switches the formula and the
            ' visible entries, and the parameter setters then fill them.
            ElementType = Integer.Parse(reader.GetAttribute("elementType"))
        End If
        If Not reader.GetAttribute("orientation") Is Nothing Then
            ' The Orientation setter refits Bounds around the loaded midpoint and redraws the
            ' rotated pictures for the type just loaded.
            Orientation = Integer.Parse(reader.GetAttribute("orientation"))
        End If

        If Not reader.GetAttribute("variableKp") Is Nothing Then
            VariableKp = Double.Parse(reader.GetAttribute("variableKp"))
            ' Dimension and slider are read only inside the value's block, matching how
            ' saveXMLAttributes writes the three attributes together.
            If Not reader.GetAttribute("variableKpDim") Is Nothing Then
                _rtEntryDimensionVariableKp = Integer.Parse(reader.GetAttribute("variableKpDim"))
            End If
            If Not reader.GetAttribute("variableKpSlider") Is Nothing Then
                _rtEntrySliderValueVariableKp = Integer.Parse(reader.GetAttribute("variableKpSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableKi") Is Nothing Then
            VariableKi = Double.Parse(reader.GetAttribute("variableKi"))
            If Not reader.GetAttribute("variableKiDim") Is Nothing Then
                _rtEntryDimensionVariableKi = Integer.Parse(reader.GetAttribute("variableKiDim"))
            End If
            If Not reader.GetAttribute("variableKiSlider") Is Nothing Then
                _rtEntrySliderValueVariableKi = Integer.Parse(reader.GetAttribute("variableKiSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableKd") Is Nothing Then
            VariableKd = Double.Parse(reader.GetAttribute("variableKd"))
            If Not reader.GetAttribute("variableKdDim") Is Nothing Then
                _rtEntryDimensionVariableKd = Integer.Parse(reader.GetAttribute("variableKdDim"))
            End If
            If Not reader.GetAttribute("variableKdSlider") Is Nothing Then
                _rtEntrySliderValueVariableKd = Integer.Parse(reader.GetAttribute("variableKdSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableTn") Is Nothing Then
            VariableTn = Double.Parse(reader.GetAttribute("variableTn"))
            If Not reader.GetAttribute("variableTnDim") Is Nothing Then
                _rtEntryDimensionVariableTn = Integer.Parse(reader.GetAttribute("variableTnDim"))
            End If
            If Not reader.GetAttribute("variableTnSlider") Is Nothing Then
                _rtEntrySliderValueVariableTn = Integer.Parse(reader.GetAttribute("variableTnSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableTv") Is Nothing Then
            VariableTv = Double.Parse(reader.GetAttribute("variableTv"))
            If Not reader.GetAttribute("variableTvDim") Is Nothing Then
                _rtEntryDimensionVariableTv = Integer.Parse(reader.GetAttribute("variableTvDim"))
            End If
            If Not reader.GetAttribute("variableTvSlider") Is Nothing Then
                _rtEntrySliderValueVariableTv = Integer.Parse(reader.GetAttribute("variableTvSlider"))
            End If
        End If
        If Not reader.GetAttribute("variableT1") Is Nothing Then
            VariableT1 = Double.Parse(reader.GetAttribute("variableT1"))
            If Not reader.GetAttribute("variableT1Dim") Is Nothing Then
                _rtEntryDimensionVariableT1 = Integer.Parse(reader.GetAttribute("variableT1Dim"))
            End If
            If Not reader.GetAttribute("variableT1Slider") Is Nothing Then
                _rtEntrySliderValueVariableT1 = Integer.Parse(reader.GetAttribute("variableT1Slider"))
            End If
        End If
        If Not reader.GetAttribute("variableT2") Is Nothing Then
            VariableT2 = Double.Parse(reader.GetAttribute("variableT2"))
            If Not reader.GetAttribute("variableT2Dim") Is Nothing Then
                _rtEntryDimensionVariableT2 = Integer.Parse(reader.GetAttribute("variableT2Dim"))
            End If
            If Not reader.GetAttribute("variableT2Slider") Is Nothing Then
                _rtEntrySliderValueVariableT2 = Integer.Parse(reader.GetAttribute("variableT2Slider"))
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
        If Not reader.GetAttribute("variableOmega0") Is Nothing Then
            VariableOmega0 = Double.Parse(reader.GetAttribute("variableOmega0"))
            If Not reader.GetAttribute("variableOmega0Dim") Is Nothing Then
                _rtEntryDimensionVariableO0 = Integer.Parse(reader.GetAttribute("variableOmega0Dim"))
            End If
            If Not reader.GetAttribute("variableOmega0Slider") Is Nothing Then
                _rtEntrySliderValueVariableO0 = Integer.Parse(reader.GetAttribute("variableOmega0Slider"))
            End If
        End If

        If Not reader.GetAttribute("elementPart") Is Nothing Then
            ElementPart = Integer.Parse(reader.GetAttribute("elementPart"))
        End If
        If Not reader.GetAttribute("keepVariable") Is Nothing Then
            ' Text that Boolean.Parse rejects leaves KeepVariable unchanged instead of aborting
            ' the load.
            Try
                KeepVariable = Boolean.Parse(reader.GetAttribute("keepVariable"))
            Catch ex As Exception

            End Try
        End If

        If Not reader.GetAttribute("transformationIDNum") Is Nothing Then
            TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))
        End If

    End Sub
    ''' <summary>
    ''' Pushes the cached Dimension and slider position into all nine lexicon entries, raising
    ''' _suppressSliderValueChanged on each entry before its slider is moved. All nine entries must
    ''' exist when this is called.
    ''' </summary>
    Public Sub updateRTPropertyNumericValues()
        With RtPropertyVariableNumericValueKP
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableKp
            .SliderProperty.Value = _rtEntrySliderValueVariableKp
        End With
        With RtPropertyVariableNumericValueKI
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableKi
            .SliderProperty.Value = _rtEntrySliderValueVariableKi
        End With
        With RtPropertyVariableNumericValueKD
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableKd
            .SliderProperty.Value = _rtEntrySliderValueVariableKd
        End With
        With RtPropertyVariableNumericValueTN
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableTn
            .SliderProperty.Value = _rtEntrySliderValueVariableTn
        End With
        With RtPropertyVariableNumericValueTV
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableTv
            .SliderProperty.Value = _rtEntrySliderValueVariableTv
        End With
        With RtPropertyVariableNumericValueT1
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableT1
            .SliderProperty.Value = _rtEntrySliderValueVariableT1
        End With
        With RtPropertyVariableNumericValueT2
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableT2
            .SliderProperty.Value = _rtEntrySliderValueVariableT2
        End With
        With RtPropertyVariableNumericValueD
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableD
            .SliderProperty.Value = _rtEntrySliderValueVariableD
        End With
        With RtPropertyVariableNumericValueO0
            ._suppressSliderValueChanged = True
            .Dimension = _rtEntryDimensionVariableO0
            .SliderProperty.Value = _rtEntrySliderValueVariableO0
        End With
    End Sub
    ''' <summary>
    ''' Reverse of updateRTPropertyNumericValues: reads each lexicon entry's Dimension and slider
    ''' position into the cache fields that saveXMLAttributes writes.
    ''' </summary>
    Public Sub updateRTEntryPropertyVariables()
        With RtPropertyVariableNumericValueKP
            _rtEntryDimensionVariableKp = .Dimension
            _rtEntrySliderValueVariableKp = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueKI
            _rtEntryDimensionVariableKi = .Dimension
            _rtEntrySliderValueVariableKi = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueKD
            _rtEntryDimensionVariableKd = .Dimension
            _rtEntrySliderValueVariableKd = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueTN
            _rtEntryDimensionVariableTn = .Dimension
            _rtEntrySliderValueVariableTn = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueTV
            _rtEntryDimensionVariableTv = .Dimension
            _rtEntrySliderValueVariableTv = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueT1
            _rtEntryDimensionVariableT1 = .Dimension
            _rtEntrySliderValueVariableT1 = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueT2
            _rtEntryDimensionVariableT2 = .Dimension
            _rtEntrySliderValueVariableT2 = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueD
            _rtEntryDimensionVariableD = .Dimension
            _rtEntrySliderValueVariableD = .SliderProperty.Value
        End With
        With RtPropertyVariableNumericValueO0
            _rtEntryDimensionVariableO0 = .Dimension
            _rtEntrySliderValueVariableO0 = .SliderProperty.Value
        End With
    End Sub
    ''' <summary>
    ''' Rebinds the connection points to the loaded children, then restores the lexicon sliders from
    ''' the loaded caches, then rebuilds the labels from the loaded show settings.
    ''' </summary>
    Public Overrides Sub postLoadingXML()
        attachConnectionPoints()
        updateRTPropertyNumericValues()
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Clone passes the new copy in as master, so rtelem is the target and Me is the source. The
    ''' copy receives show settings, orientation, type, parameters and slider caches. ElementType is
    ''' set before the parameters, so the copy's formula is chosen before its values and labels are
    ''' built.
    ''' </summary>
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicEditorLibIII.GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim rtelem As RTElement = CType(master, RTElement)
        With rtelem

            ' Verbindungspunkte der neuen Instanz übernehmen
            .attachConnectionPoints()

            ' Show ID, Name, Values
            ._showID = _showID
            ._showName = _showName
            ._showValues = _showValues
            ' The list texts come from the copy's own entries, indexed by the source's alignment
            ' values.
            If Not .PropertyListEntryShowID Is Nothing Then
                .PropertyListEntryShowID.Value = .PropertyListEntryShowID.ListProperty.Items(_showID)
            End If
            If Not .PropertyListEntryShowName Is Nothing Then
                .PropertyListEntryShowName.Value = .PropertyListEntryShowName.ListProperty.Items(_showName)
            End If
            If Not .PropertyListEntryShowValues Is Nothing Then
                .PropertyListEntryShowValues.Value = .PropertyListEntryShowValues.ListProperty.Items(_showValues)
            End If

            .KeepVariable = KeepVariable
            .Orientation = Orientation
            .ElementType = ElementType
            .VariableKp = VariableKp
            .VariableKi = VariableKi
            .VariableKd = VariableKd
            .VariableTn = VariableTn
            .VariableTv = VariableTv
            .VariableT1 = VariableT1
            .VariableT2 = VariableT2
            .VariableD = VariableD
            .VariableOmega0 = VariableOmega0
            ._rtEntryDimensionVariableKp = _rtEntryDimensionVariableKp
            ._rtEntryDimensionVariableKi = _rtEntryDimensionVariableKi
            ._rtEntryDimensionVariableKd = _rtEntryDimensionVariableKd
            ._rtEntryDimensionVariableTn = _rtEntryDimensionVariableTn
            ._rtEntryDimensionVariableTv = _rtEntryDimensionVariableTv
            ._rtEntryDimensionVariableT1 = _rtEntryDimensionVariableT1
            ._rtEntryDimensionVariableT2 = _rtEntryDimensionVariableT2
            ._rtEntryDimensionVariableD = _rtEntryDimensionVariableD
            ._rtEntryDimensionVariableO0 = _rtEntryDimensionVariableO0
            ._rtEntrySliderValueVariableKp = _rtEntrySliderValueVariableKp
            ._rtEntrySliderValueVariableKi = _rtEntrySliderValueVariableKi
            ._rtEntrySliderValueVariableKd = _rtEntrySliderValueVariableKd
            ._rtEntrySliderValueVariableTn = _rtEntrySliderValueVariableTn
            ._rtEntrySliderValueVariableTv = _rtEntrySliderValueVariableTv
            ._rtEntrySliderValueVariableT1 = _rtEntrySliderValueVariableT1
            ._rtEntrySliderValueVariableT2 = _rtEntrySliderValueVariableT2
            ._rtEntrySliderValueVariableD = _rtEntrySliderValueVariableD
            ._rtEntrySliderValueVariableO0 = _rtEntrySliderValueVariableO0
            ' The slider caches are copied first, then pushed into the copy's lexicon entries, and
            ' the copy's labels are rebuilt from the copied show settings.
            .updateRTPropertyNumericValues()
            .updateInfoStrings()
            .ElementPart = ElementPart
            .TransformationIDNumber = TransformationIDNumber

        End With
    End Sub

    ''' <summary>
    ''' Creates the copy in the same document and assigns it to CloneHolder before copying the data
    ''' into it.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim newElem As New RTElement(Document)
        CloneHolder = newElem
        CloneDataImpl(newElem)
        Return newElem
    End Function

    ''' <summary>
    ''' Pictures need the document's image lists, so they are rebuilt only when a document is given;
    ''' labels are rebuilt either way.
    ''' </summary>
    Public Overrides Sub postCloning(ByVal doc As GraphicEditorLibIII.GraphicDocument)
        If Not doc Is Nothing Then
            setElementImage()
        End If
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Puts the eight connection points at the corners and edge midpoints of the current size. At
    ''' 120x60, rightCP is at (120, 30) and bottomCP at (60, 60); after switching to 60x120 they
    ''' move to (60, 60) and (30, 120). Width / 2 is a Double that Option Strict Off converts back
    ''' with rounding, so 121 would give 60.
    ''' </summary>
    Private Sub RTElement_Resize(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' set ConnectionPoint positions
        If Orientation = RTOrientation.RT_HORIZONTAL Then
            If Not topleftCP Is Nothing Then
                topleftCP.MidPoint = New Point(0, 0)
            End If
            If Not topCP Is Nothing Then
                topCP.MidPoint = New Point(Width / 2, 0)
            End If
            If Not toprightCP Is Nothing Then
                toprightCP.MidPoint = New Point(Width, 0)
            End If
            If Not leftCP Is Nothing Then
                leftCP.MidPoint = New Point(0, Height / 2)
            End If
            If Not rightCP Is Nothing Then
                rightCP.MidPoint = New Point(Width, Height / 2)
            End If
            If Not bottomleftCP Is Nothing Then
                bottomleftCP.MidPoint = New Point(0, Height)
            End If
            If Not bottomCP Is Nothing Then
                bottomCP.MidPoint = New Point(Width / 2, Height)
            End If
            If Not bottomrightCP Is Nothing Then
                bottomrightCP.MidPoint = New Point(Width, Height)
            End If
        Else ' oder senkrecht dann hier die CPs in der anderen Reihenfolge setzen
            If Not topleftCP Is Nothing Then
                topleftCP.MidPoint = New Point(0, 0)
            End If
            If Not topCP Is Nothing Then
                topCP.MidPoint = New Point(Width / 2, 0)
            End If
            If Not toprightCP Is Nothing Then
                toprightCP.MidPoint = New Point(Width, 0)
            End If
            If Not leftCP Is Nothing Then
                leftCP.MidPoint = New Point(0, Height / 2)
            End If
            If Not rightCP Is Nothing Then
                rightCP.MidPoint = New Point(Width, Height / 2)
            End If
            If Not bottomleftCP Is Nothing Then
                bottomleftCP.MidPoint = New Point(0, Height)
            End If
            If Not bottomCP Is Nothing Then
                bottomCP.MidPoint = New Point(Width / 2, Height)
            End If
            If Not bottomrightCP Is Nothing Then
                bottomrightCP.MidPoint = New Point(Width, Height)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking toggles between horizontal and vertical through the Orientation setter,
    ''' which refits the bounds, rotates the pictures and rebuilds the labels.
    ''' </summary>
    Private Sub RTElement_DoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.DoubleClick
        If Orientation = RTOrientation.RT_HORIZONTAL Then
            Orientation = RTOrientation.RT_VERTICAL
        Else
            Orientation = RTOrientation.RT_HORIZONTAL
        End If
    End Sub

    ''' <summary>
    ''' Makes this block's inner names unique within a combined expression: it becomes the subscript
    ''' of F in getInnerTransformationID and the second subscript of each v_i. It is saved and
    ''' cloned with the element and defaults to 0.
    ''' </summary>
    Friend _transformationIDNumber As Integer = 0
    Public Property TransformationIDNumber() As Integer
        Get
            Return _transformationIDNumber
        End Get
        Set(ByVal Value As Integer)
            _transformationIDNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' For number 7 the result is \!\(F\_7\), Mathematica linear syntax for F with subscript 7.
    ''' </summary>
    Public Function getInnerTransformationID() As String
        Dim result As String
        result = "\!\(F\_" & TransformationIDNumber & "\)"
        Return result
    End Function
    ''' <summary>
    ''' Builds a rule from the inner symbol to the element's ID; for ID B3 and number 7 it reads
    ''' \!\(F\_7\) -&gt; B3.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToID() As String
        Dim result As String
        result = getInnerTransformationID() & " -> " & Me.ID
        Return result
    End Function
    ''' <summary>
    ''' Falls back to F subscripted by the ID when the element has no name, so the rule always has a
    ''' right-hand side.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToName() As String
        Dim result As String
        result = getInnerTransformationID() & " -> "
        If Not Me.Name Is Nothing AndAlso Me.Name.Length > 0 Then
            result &= Me.Name
        Else
            result &= "\!\(F\_" & Me.ID & "\)"
        End If
        Return result
    End Function
    ''' <summary>
    ''' The right side is an F symbol marked with an extra \+_ box and subscripted by the ID,
    ''' distinct from the plain F_ID used by the name rule.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToTransferFunctionID() As String
        Dim result As String
        result = getInnerTransformationID() & " -> "
        result &= "\!\(F\+_\_" & Me.ID & "\)"
        Return result
    End Function

    ''' <summary>
    ''' Builds rules that add the transformation number as a second subscript to each positional
    ''' variable. With two variables and number 7: \!\(v\_1\) -&gt; \!\(v\_1\_7\), \!\(v\_2\) -&gt;
    ''' \!\(v\_2\_7\). Positions come from IndexOf and are 1-based.
    ''' </summary>
    Public Function getSubstitutionFromVariableToInnerVariable() As String
        Dim idx As Integer
        Dim res As String = ""
        Dim substitution As String = ""
        Dim variables As System.Collections.ArrayList = Formula.VariablesToArray
        For Each v As RTVariable In variables
            idx = variables.IndexOf(v)
            idx += 1
            substitution = "\!\(v\_" & idx & "\) -> \!\(v\_" & idx & "\_" & TransformationIDNumber & "\)"
            If res.Length = 0 Then
                res = substitution
            Else
                res &= ", " & substitution
            End If
        Next v
        Return res
    End Function

    ''' <summary>
    ''' Makes two kernel round trips. The first applies the renaming rules to Formula.Expression
    ''' with Mathematica's /. operator and returns OutputForm text. If KeepVariable is False, a
    ''' second applies the value rules to that text, leaving numbers in place of this block's
    ''' variables.
    ''' </summary>
    Public Function getInnerFormula(ByVal mk As MathKernel) As String
        Dim substitution As String = getSubstitutionFromVariableToInnerVariable()
        Dim expr As String = "" & Formula.Expression & " /. {" & substitution & "}"
        Dim res As String = ""
        With mk
            .ResultFormat = MathKernel.ResultFormatType.OutputForm
            .Compute(expr)
            res = CType(.Result, String)
        End With

        ' With KeepVariable True the result keeps the renamed symbols v_i_N, which
        ' getSettingsFromInnerVariablesToValues can assign separately.
        If Not KeepVariable Then
            substitution = getSubstitutionFromInnerVariablesToValues()
            expr = "" & res & " /. {" & substitution & "}"
            With mk
                .ResultFormat = MathKernel.ResultFormatType.OutputForm
                .Compute(expr)
                res = CType(.Result, String)
            End With
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns the renamed variables joined by commas without spaces, for example
    ''' \!\(v\_1\_7\),\!\(v\_2\_7\). The For Each casts every item of the formula's list to
    ''' RTVariableNumericValue.
    ''' </summary>
    Public Function getListOfInnerVariables() As String
        Dim idx As Integer
        Dim res As String = ""
        Dim variables As System.Collections.ArrayList = Formula.VariablesToArray
        For Each v As RTVariableNumericValue In variables
            idx = variables.IndexOf(v)
            idx += 1
            If res.Length = 0 Then
                res = "\!\(v\_" & idx & "\_" & TransformationIDNumber & "\)"
            Else
                res &= ",\!\(v\_" & idx & "\_" & TransformationIDNumber & "\)"
            End If
        Next v
        Return res
    End Function

    ''' <summary>
    ''' Wraps the inner formula in parentheses as the right side of a rule from this block's F
    ''' symbol, giving \!\(F\_7\) -&gt; (formula) for number 7.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationToFormulaInS(ByVal mk As MathKernel) As String
        Dim result As String
        result = getInnerTransformationID() & " -> ("
        result &= getInnerFormula(mk) & ")"
        Return result
    End Function

    ''' <summary>
    ''' Produces a decimal literal that does not depend on the culture. FormatNumber gives 16
    ''' decimals without grouping, parentheses or a leading zero; a comma becomes a point, trailing
    ''' zeros and spaces are trimmed, and a zero is restored beside a bare point. So 1.5 gives 1.5,
    ''' 2 gives 2.0, and 0.25 gives .25 before the leading 0 is added back.
    ''' </summary>
    Public Function getDoubleString(ByVal d As Double) As String
        Dim txt As String = FormatNumber(d, 16, TriState.False, TriState.False, TriState.False)
        txt = txt.Replace(",", ".")
        txt = txt.TrimEnd("0 ".ToCharArray())
        ' A whole number trims down to "2." and becomes "2.0" here, so the kernel still receives a
        ' real number.
        If txt.EndsWith(".") Then
            txt &= "0"
        End If
        If txt.StartsWith(".") Then
            txt = "0" & txt
        End If
        Return txt
    End Function

    ''' <summary>
    ''' Pairs each renamed variable with its stored value in getDoubleString form. With Kp 2 and Tn
    ''' 0.5 at positions 1 and 2 and number 7: \!\(v\_1\_7\) -&gt; 2.0, \!\(v\_2\_7\) -&gt; 0.5.
    ''' </summary>
    Public Function getSubstitutionFromInnerVariablesToValues() As String
        Dim idx As Integer
        Dim res As String = ""
        Dim substitution As String = ""
        Dim variables As System.Collections.ArrayList = Formula.VariablesToArray
        For Each v As RTVariableNumericValue In variables
            idx = variables.IndexOf(v)
            idx += 1

            substitution = "\!\(v\_" & idx & "\_" & TransformationIDNumber & "\) -> "
            If v.Name.Equals("Kp") Then
                substitution &= getDoubleString(VariableKp)
            ElseIf v.Name.Equals("Ki") Then
                substitution &= getDoubleString(VariableKi)
            ElseIf v.Name.Equals("Kd") Then
                substitution &= getDoubleString(VariableKd)
            ElseIf v.Name.Equals("Tn") Then
                substitution &= getDoubleString(VariableTn)
            ElseIf v.Name.Equals("Tv") Then
                substitution &= getDoubleString(VariableTv)
            ElseIf v.Name.Equals("T1") Then
                substitution &= getDoubleString(VariableT1)
            ElseIf v.Name.Equals("T2") Then
                substitution &= getDoubleString(VariableT2)
            ElseIf v.Name.Equals("D") Then
                substitution &= getDoubleString(VariableD)
            ElseIf v.Name.Equals("omega0") Then
                substitution &= getDoubleString(VariableOmega0)
            End If
            If res.Length = 0 Then
                res = substitution
            Else
                res &= ", " & substitution
            End If
        Next v
        Return res
    End Function
    ''' <summary>
    ''' Writes the same pairs as Mathematica assignments, one per line and each ending in a
    ''' semicolon, for example \!\(v\_1\_7\) = 2.0; followed by \!\(v\_2\_7\) = 0.5;.
    ''' </summary>
    Public Function getSettingsFromInnerVariablesToValues() As String
        Dim idx As Integer
        Dim res As String = ""
        Dim substitution As String = ""
        Dim variables As System.Collections.ArrayList = Formula.VariablesToArray
        For Each v As RTVariableNumericValue In variables
            idx = variables.IndexOf(v)
            idx += 1
            substitution = "\!\(v\_" & idx & "\_" & TransformationIDNumber & "\) = "
            If v.Name.Equals("Kp") Then
                substitution &= getDoubleString(VariableKp)
            ElseIf v.Name.Equals("Ki") Then
                substitution &= getDoubleString(VariableKi)
            ElseIf v.Name.Equals("Kd") Then
                substitution &= getDoubleString(VariableKd)
            ElseIf v.Name.Equals("Tn") Then
                substitution &= getDoubleString(VariableTn)
            ElseIf v.Name.Equals("Tv") Then
                substitution &= getDoubleString(VariableTv)
            ElseIf v.Name.Equals("T1") Then
                substitution &= getDoubleString(VariableT1)
            ElseIf v.Name.Equals("T2") Then
                substitution &= getDoubleString(VariableT2)
            ElseIf v.Name.Equals("D") Then
                substitution &= getDoubleString(VariableD)
            ElseIf v.Name.Equals("omega0") Then
                substitution &= getDoubleString(VariableOmega0)
            End If
            If res.Length = 0 Then
                res = substitution & ";"
            Else
                res &= vbNewLine & substitution & ";"
            End If
        Next v
        Return res
    End Function

    ''' <summary>
    ''' Runs the base handling first, then rebuilds the labels, since the name may be shown on any
    ''' side.
    ''' </summary>
    Public Overrides Sub OnNameChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs)
        MyBase.OnNameChanged(sender, e)
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Runs the base handling first, then rebuilds the labels so a shown ID reflects the new value.
    ''' </summary>
    Public Overrides Sub OnIDChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs)
        MyBase.OnIDChanged(sender, e)
        updateInfoStrings()
    End Sub


End Class
