' Holds a snapshot of the simulator window's layout and of its four plot panels (response,
' Nyquist, Bode, root locus) plus the formula panel, and moves that snapshot between the live
' SimulatorForm and XML. evaluateData copies the form's plot ranges, display choices, status
' flags, function histories and rendered pictures into the public fields. saveXML writes those
' fields as one <simulator> element with one child per section. loadXML reads such an element back
' into the same fields, and applyData then pushes them into the form's controls and repaints, so a
' restore needs loadXML before applyData. evaluateImages and applyImages move only the pictures
' and formula entries, leaving ranges, flags and histories untouched.
Imports math
Imports System.Xml
Imports System.Math
Imports GraphicEditorLibIII

''' <summary>
''' Every field starts at the value a fresh simulator would get from this class. An attribute that
''' is missing from the XML, or that fails to parse inside one of loadXML's Try blocks, therefore
''' leaves the default or the last loaded value in place. Nothing here reads the form on its own:
''' fields change only through evaluateData, evaluateImages, loadXML or direct assignment from
''' outside.
''' </summary>
Public Class SimulatorGeomData
    Implements XMLDataStorage
    ''' <summary>
    ''' Window position and size in pixels. evaluateData and applyData copy Location and Size as two
    ''' separate steps, and loadXML can overwrite X, Y, Width and Height one by one.
    ''' </summary>
    Public simulatorBounds As New Rectangle(10, 10, 800, 750)
    ''' <summary>
    ''' Height of the form's ControlPanel. It is saved in the bottomBar element together with
    ''' previewWidth, the width of RtPreviewControl1.
    ''' </summary>
    Public bottomBarHeight As Integer = 250
    Public previewWidth As Integer = 250


    '-----------------------response---------------------
    Public responseFromX As Double = 0 ' _plotRangeFromX
    ''' <summary>
    ''' The X range, together with the Y range below, is copied one to one from the control's
    ''' _plotRange fields and written back to its min and max text boxes by applyData. Nothing here
    ''' checks that the From value lies below the To value.
    ''' </summary>
    Public responseToX As Double = 100 ' _plotRangeToX
    Public responseFromY As Double = -2 ' _plotRangeFromY
    Public responseToY As Double = 2 ' _plotRangeToY
    Public responseAutomaticY As Boolean = False '_plotRangeYAutomatic
    ''' <summary>
    ''' Stored as Double but restored through CInt, which rounds halves to even: a stored 2.5 comes
    ''' back as 2, and 3.5 as 4.
    ''' </summary>
    Public responseScale As Double = 0 ' _totalScaleValue
    ''' <summary>
    ''' Mirrors simulator._displayResponseFunction. The default "y" lasts only until evaluateData or
    ''' a loaded function attribute replaces it.
    ''' </summary>
    Public responseFunction As String = "y"
    ''' <summary>
    ''' Picture captured by getImageFrom. saveXML writes it as PNG text in the image attribute, and
    ''' Nothing is written as an empty attribute, which reads back as Nothing.
    ''' </summary>
    Public responseImage As System.Drawing.Image = Nothing ' Image in MathPictureBox1
    ''' <summary>
    ''' The IsUpToDate and IsValid values are copied verbatim to and from the control. This class
    ''' never computes them itself.
    ''' </summary>
    Public responseIsUpToDate As Boolean = False ' Dirty flag indikator
    Public responseIsValid As Boolean = True ' Fehler
    ''' <summary>
    ''' Holds FunctionHistory objects only. evaluateData fills it with the result of clone on each
    ''' entry of the control's _functions, and applyData refills _functions the same way from this
    ''' list, so the list object itself is never handed to the control.
    ''' </summary>
    Public responseHistory As New ArrayList ' normaler History-Stack
    Public responseFunctionString As String = "" ' _funcStr
    ''' <summary>
    ''' Assigned by reference in both evaluateData and applyData, so field and control share one
    ''' FunctionStyle object. loadXML always replaces it with a new FunctionStyle built from the
    ''' funcStyle attributes, even when none of them is present.
    ''' </summary>
    Public responseFunctionStyle As FunctionStyle = Nothing ' _funcStyle
    ''' <summary>
    ''' The three newHistory colour components and historyDelta are plain integers passed straight
    ''' through to the control. loadXML parses them without a Try, so a malformed value throws out
    ''' of loadXML.
    ''' </summary>
    Public responseNewHistoryRed As Integer = 205 ' _newHistoryRed
    Public responseNewHistoryGreen As Integer = 205 ' _newHistoryGreen
    Public responseNewHistoryBlue As Integer = 205 ' _newHistoryBlue
    Public responseHistoryDelta As Integer = 50 ' _historyDelta
    ''' <summary>
    ''' Saved as the enum's integer value. applyData turns it into a check mark on one of four
    ''' display-resolution commands, and any other integer loaded from XML leaves all four
    ''' unchecked.
    ''' </summary>
    Public responseResolution As ResolutionEnum = ResolutionEnum.NORMAL '  _resolution
    '---------------------------------------------------

    '-----------------------nyquist---------------------
    Public nyquistFromX As Double = -4 ' _plotRangeFromX
    ''' <summary>
    ''' Same layout as the response group except that no displayed-function choice is kept, so
    ''' evaluateData and applyData read and write no function setting on the form for this panel.
    ''' </summary>
    Public nyquistToX As Double = 4 ' _plotRangeToX
    Public nyquistFromY As Double = -2 ' _plotRangeFromY
    Public nyquistToY As Double = 2 ' _plotRangeToY
    Public nyquistAutomaticY As Boolean = False '_plotRangeYAutomatic
    ''' <summary>
    ''' Like responseScale, kept as Double but restored with CInt.
    ''' </summary>
    Public nyquistScale As Double = 0 ' _totalScaleValue
    Public nyquistImage As System.Drawing.Image = Nothing ' Image in MathPictureBox1
    Public nyquistIsUpToDate As Boolean = False ' Dirty flag indikator
    Public nyquistIsValid As Boolean = True ' Fehler
    Public nyquistHistory As New ArrayList ' normaler History-Stack
    Public nyquistFunctionString As String = "" ' _funcStr
    ''' <summary>
    ''' Shared by reference with the Nyquist control after evaluateData or applyData, as for the
    ''' response style.
    ''' </summary>
    Public nyquistFunctionStyle As FunctionStyle = Nothing ' _funcStyle
    Public nyquistNewHistoryRed As Integer = 205 ' _newHistoryRed
    Public nyquistNewHistoryGreen As Integer = 205 ' _newHistoryGreen
    Public nyquistNewHistoryBlue As Integer = 205 ' _newHistoryBlue
    Public nyquistHistoryDelta As Integer = 50 ' _historyDelta
    Public nyquistResolution As ResolutionEnum = ResolutionEnum.NORMAL '  _resolution
    '---------------------------------------------------


    '-----------------------bode------------------------
    Public bodeFromX As Double = 0.001
    ''' <summary>
    ''' Defaults span 0.001 to 10000 on X and -200 to 200 on Y. The Bode group has no scale field,
    ''' so _totalScaleValue of that control is neither read by evaluateData nor set by applyData.
    ''' </summary>
    Public bodeToX As Double = 10000
    Public bodeFromY As Double = -200
    Public bodeToY As Double = 200
    Public bodeAutomaticY As Boolean = False
    ''' <summary>
    ''' Mirrors simulator._displayBodeFunction; the default is "both".
    ''' </summary>
    Public bodeFunction As String = "both"
    Public bodeImage As System.Drawing.Image = Nothing ' Image in MathPictureBox1
    Public bodeIsUpToDate As Boolean = False ' Dirty flag indikator
    Public bodeIsValid As Boolean = True ' Fehler
    Public bodeHistory As New ArrayList ' normaler History-Stack
    Public bodeFunctionString As String = "" ' _funcStr
    Public bodeFunctionStyle As FunctionStyle = Nothing ' _funcStyle

    ''' <summary>
    ''' History colour components and delta for the Bode panel, passed through unchanged and parsed
    ''' without a Try in loadXML.
    ''' </summary>
    Public bodeNewHistoryRed As Integer = 205 ' _newHistoryRed
    Public bodeNewHistoryGreen As Integer = 205 ' _newHistoryGreen
    Public bodeNewHistoryBlue As Integer = 205 ' _newHistoryBlue
    Public bodeHistoryDelta As Integer = 50 ' _historyDelta
    Public bodeResolution As ResolutionEnum = ResolutionEnum.NORMAL '  _resolution
    '---------------------------------------------------

    '-----------------------rootLocus-------------------
    Public rootLocusIsRational As Boolean = False
    ''' <summary>
    ''' rootLocusIsRational, declared just above, gates the picture. evaluateData sets it from
    ''' simulator.Equations.isValidRootLocus. When it is False, evaluateImages stores no picture,
    ''' and applyData and applyImages clear the box instead of showing rootLocusImage.
    ''' </summary>
    Public rootLocusFromX As Double = -10
    Public rootLocusToX As Double = 10
    Public rootLocusFromY As Double = -10
    Public rootLocusToY As Double = 10
    Public rootLocusAutomaticY As Boolean = False
    ''' <summary>
    ''' Besides X and Y, the root locus panel keeps a Z range (default -7 to 7). It is copied to
    ''' _plotRangeFromZ and _plotRangeToZ and shown in TextBoxMinZ and TextBoxMaxZ.
    ''' </summary>
    Public rootLocusFromZ As Double = -7
    Public rootLocusToZ As Double = 7
    ''' <summary>
    ''' Mirrors simulator._displayRootLocusFunction. This panel keeps no history, function string,
    ''' style or scale.
    ''' </summary>
    Public rootLocusFunction As String = "normal"
    Public rootLocusImage As System.Drawing.Image = Nothing ' Image in MathPictureBox1
    Public rootLocusIsUpToDate As Boolean = False ' Dirty flag indikator
    Public rootLocusIsValid As Boolean = True ' Fehler
    Public rootLocusResolution As ResolutionEnum = ResolutionEnum.NORMAL '  _resolution
    '---------------------------------------------------

    '--------------------------------formulare------------
    Public formulaIsUpToDate As Boolean = False ' Dirty flag indikator
    ''' <summary>
    ''' Status flags of FormulaControl1, copied verbatim like those of the plot panels.
    ''' </summary>
    Public formulaIsValid As Boolean = True ' Fehler
    ''' <summary>
    ''' Filled from FormulaControl1.evaluateSimulatorFormulaEntries and handed back through
    ''' applySimulatorFormulaEntries. saveXML and loadXML treat every element as a
    ''' SimulatorGeomFormulaEntry.
    ''' </summary>
    Public formulaImages As New ArrayList
    '-----------------------------------------------------

    Public Sub evaluateData(ByVal simulator As SimulatorForm)
        ' Copies the whole visible state of the form into this object and assigns every field.
        ' Each With block reads one panel control. The history lists are cleared before refilling,
        ' so repeated calls do not accumulate entries. Pictures are new bitmaps from getImageFrom,
        ' so each call allocates fresh images for the four plot boxes.
        simulatorBounds.Location = simulator.Location
        simulatorBounds.Size = simulator.Size
        ' Layout values that applyData writes back to the same two controls.
        bottomBarHeight = simulator.ControlPanel.Height
        previewWidth = simulator.RtPreviewControl1.Width

        With simulator.FunctionControlResponse ' Response
            responseFromX = ._plotRangeFromX
            responseToX = ._plotRangeToX
            responseFromY = ._plotRangeFromY
            responseToY = ._plotRangeToY
            responseAutomaticY = ._plotRangeYAutomatic
            responseScale = ._totalScaleValue
            responseFunction = simulator._displayResponseFunction
            ' getImageFrom renders a new bitmap the size of MathPictureBox1. A box of zero width
            ' or height makes the Bitmap constructor throw here.
            responseImage = getImageFrom(.MathPictureBox1)
            responseIsUpToDate = .IsUpToDate
            responseIsValid = .IsValid
            Dim b As FunctionHistory
            Dim i As Integer
            ' Cleared first so that calling evaluateData twice does not double the history.
            responseHistory.Clear()
            For i = 0 To ._functions.Count - 1
                ' DirectCast throws InvalidCastException if _functions holds anything other than
                ' FunctionHistory.
                b = DirectCast(._functions.Item(i), FunctionHistory).clone
                responseHistory.Add(b)
            Next i
            responseFunctionString = ._funcStr
            ' The style object is not cloned: the field and the control refer to the same
            ' FunctionStyle.
            responseFunctionStyle = ._funcStyle
            responseNewHistoryRed = ._newHistoryRed
            responseNewHistoryGreen = ._newHistoryGreen
            responseNewHistoryBlue = ._newHistoryBlue
            responseHistoryDelta = ._historyDelta
            responseResolution = .Resolution
        End With

        With simulator.FunctionControlNyquist ' nyquist
            nyquistFromX = ._plotRangeFromX
            nyquistToX = ._plotRangeToX
            nyquistFromY = ._plotRangeFromY
            nyquistToY = ._plotRangeToY
            nyquistAutomaticY = ._plotRangeYAutomatic
            nyquistScale = ._totalScaleValue
            nyquistImage = getImageFrom(.MathPictureBox1)
            nyquistIsUpToDate = .IsUpToDate
            nyquistIsValid = .IsValid
            Dim b As FunctionHistory
            Dim i As Integer
            nyquistHistory.Clear()
            For i = 0 To ._functions.Count - 1
                b = DirectCast(._functions.Item(i), FunctionHistory).clone
                nyquistHistory.Add(b)
            Next i
            nyquistFunctionString = ._funcStr
            nyquistFunctionStyle = ._funcStyle
            nyquistNewHistoryRed = ._newHistoryRed
            nyquistNewHistoryGreen = ._newHistoryGreen
            nyquistNewHistoryBlue = ._newHistoryBlue
            nyquistHistoryDelta = ._historyDelta
            nyquistResolution = .Resolution
        End With

        With simulator.FunctionControlBode ' Bode
            bodeFromX = ._plotRangeFromX
            bodeToX = ._plotRangeToX
            bodeFromY = ._plotRangeFromY
            bodeToY = ._plotRangeToY
            bodeAutomaticY = ._plotRangeYAutomatic
            bodeFunction = simulator._displayBodeFunction
            bodeImage = getImageFrom(.MathPictureBox1)
            bodeIsUpToDate = .IsUpToDate
            bodeIsValid = .IsValid
            Dim b As FunctionHistory
            Dim i As Integer
            bodeHistory.Clear()
            For i = 0 To ._functions.Count - 1
                b = DirectCast(._functions.Item(i), FunctionHistory).clone
                bodeHistory.Add(b)
            Next i
            bodeFunctionString = ._funcStr
            bodeFunctionStyle = ._funcStyle
            bodeNewHistoryRed = ._newHistoryRed
            bodeNewHistoryGreen = ._newHistoryGreen
            bodeNewHistoryBlue = ._newHistoryBlue
            bodeHistoryDelta = ._historyDelta
            bodeResolution = .Resolution

        End With

        With simulator.FunctionControlRootLocus ' RootLocus
            ' The rational flag comes from the equations object, not from the plot control.
            ' evaluateData captures the root locus picture whatever this flag says, while
            ' evaluateImages and the apply methods honour it.
            rootLocusIsRational = simulator.Equations.isValidRootLocus
            rootLocusFromX = ._plotRangeFromX
            rootLocusToX = ._plotRangeToX
            rootLocusFromY = ._plotRangeFromY
            rootLocusToY = ._plotRangeToY
            rootLocusAutomaticY = ._plotRangeYAutomatic
            rootLocusFromZ = ._plotRangeFromZ
            rootLocusToZ = ._plotRangeToZ
            rootLocusFunction = simulator._displayRootLocusFunction
            rootLocusImage = getImageFrom(.MathPictureBox1)
            rootLocusIsUpToDate = .IsUpToDate
            rootLocusIsValid = .IsValid
            rootLocusResolution = .Resolution

        End With

        With simulator.FormulaControl1
            formulaIsUpToDate = .IsUpToDate
            formulaIsValid = .IsValid
            ' Replaces the list object rather than clearing it, so any reference still held to the
            ' previous formulaImages keeps the old entries.
            formulaImages = .evaluateSimulatorFormulaEntries
        End With

    End Sub

    ''' <summary>
    ''' Re-renders only the plot pictures and the formula entries, leaving ranges, flags and
    ''' histories as they were. rootLocusIsRational is used as last set by evaluateData or loadXML
    ''' and is not re-read from simulator.Equations.
    ''' </summary>
    Public Sub evaluateImages(ByVal simulator As SimulatorForm)
        With simulator.FunctionControlResponse ' Response
            responseImage = getImageFrom(.MathPictureBox1)
        End With

        With simulator.FunctionControlNyquist ' nyquist
            nyquistImage = getImageFrom(.MathPictureBox1)
        End With

        With simulator.FunctionControlBode ' Bode
            bodeImage = getImageFrom(.MathPictureBox1)
        End With

        With simulator.FunctionControlRootLocus ' RootLocus
            ' With the flag False the stored root locus picture is dropped, so saveXML then writes
            ' an empty image attribute for it.
            If rootLocusIsRational = True Then
                rootLocusImage = getImageFrom(.MathPictureBox1)
            Else
                rootLocusImage = Nothing
            End If
        End With

        With simulator.FormulaControl1

            ' As in evaluateData, the formula list is replaced by whatever the control returns.
            formulaImages = .evaluateSimulatorFormulaEntries
        End With

    End Sub

    ''' <summary>
    ''' Pushes every stored value into the form. For each panel it sets the plot-range fields first,
    ''' then the text boxes and the automatic-Y toggle so the controls show the restored numbers,
    ''' then the display choice, picture, flags, history, style and resolution. It ends with Refresh
    ''' and setTabPageTitel, so the fields must be filled by loadXML or evaluateData before this
    ''' call.
    ''' </summary>
    Public Sub applyData(ByVal simulator As SimulatorForm)
        ' Location and Size come from the same Rectangle but are assigned as two steps.
        simulator.Location = simulatorBounds.Location
        simulator.Size = simulatorBounds.Size
        simulator.ControlPanel.Height = bottomBarHeight
        simulator.RtPreviewControl1.Width = previewWidth

        With simulator.FunctionControlResponse ' Response
            ._plotRangeFromX = responseFromX
            ._plotRangeToX = responseToX
            ._plotRangeFromY = responseFromY
            ._plotRangeToY = responseToY
            ._plotRangeYAutomatic = responseAutomaticY
            ' CInt rounds halves to even: a stored 2.5 becomes 2, and 2.6 becomes 3.
            ._totalScaleValue = CInt(responseScale)

            ' The text boxes are filled through "" & value, which formats with the current
            ' culture: 0.5 shows as "0,5" under a comma-decimal culture.
            .TextBoxMinX.Text = "" & ._plotRangeFromX
            .TextBoxMaxX.Text = "" & ._plotRangeToX
            .TextBoxMinY.Text = "" & ._plotRangeFromY
            .TextBoxMaxY.Text = "" & ._plotRangeToY
            .C1CommandYAxisAutomatic.Pressed = ._plotRangeYAutomatic

            simulator._displayResponseFunction = responseFunction
            ' The stored image object itself is assigned, so field and picture box share it.
            .MathPictureBox1.Image = responseImage
            .IsUpToDate = responseIsUpToDate
            .IsValid = responseIsValid
            Dim b As FunctionHistory
            Dim i As Integer
            ' _functions is cleared and refilled with clones of the stored entries. The stored
            ' responseHistory list is not modified, so later applies or saves still see the same
            ' entries.
            ._functions.Clear()
            For i = 0 To responseHistory.Count - 1
                b = DirectCast(responseHistory.Item(i), FunctionHistory).clone
                ._functions.Add(b)
            Next i
            ._funcStr = responseFunctionString
            ._funcStyle = responseFunctionStyle
            ._newHistoryRed = responseNewHistoryRed
            ._newHistoryGreen = responseNewHistoryGreen
            ._newHistoryBlue = responseNewHistoryBlue
            ._historyDelta = responseHistoryDelta
            ' Written to the _resolution field directly, not through the Resolution property that
            ' evaluateData reads.
            ._resolution = responseResolution

            ' All four commands are unchecked first, so at most one is checked afterwards. A
            ' resolution outside VERYLOW, LOW, NORMAL and HIGH leaves none checked.
            .C1CommandDisplayResolution0.Checked = False
            .C1CommandDisplayResolution1.Checked = False
            .C1CommandDisplayResolution2.Checked = False
            .C1CommandDisplayResolution3.Checked = False
            Select Case ._resolution
                Case ResolutionEnum.VERYLOW
                    .C1CommandDisplayResolution0.Checked = True
                Case ResolutionEnum.LOW
                    .C1CommandDisplayResolution1.Checked = True
                Case ResolutionEnum.NORMAL
                    .C1CommandDisplayResolution2.Checked = True
                Case ResolutionEnum.HIGH
                    .C1CommandDisplayResolution3.Checked = True
            End Select

        End With

        ' Same sequence as the response block, without the displayed-function choice.
        With simulator.FunctionControlNyquist ' nyquist
            ._plotRangeFromX = nyquistFromX
            ._plotRangeToX = nyquistToX
            ._plotRangeFromY = nyquistFromY
            ._plotRangeToY = nyquistToY
            ._plotRangeYAutomatic = nyquistAutomaticY
            ' CInt rounds halves to even, as for responseScale.
            ._totalScaleValue = CInt(nyquistScale)

            .TextBoxMinX.Text = "" & ._plotRangeFromX
            .TextBoxMaxX.Text = "" & ._plotRangeToX
            .TextBoxMinY.Text = "" & ._plotRangeFromY
            .TextBoxMaxY.Text = "" & ._plotRangeToY
            .C1CommandYAxisAutomatic.Pressed = ._plotRangeYAutomatic

            .MathPictureBox1.Image = nyquistImage
            .IsUpToDate = nyquistIsUpToDate
            .IsValid = nyquistIsValid
            Dim b As FunctionHistory
            Dim i As Integer
            ' Refilled from clones, leaving nyquistHistory itself unchanged.
            ._functions.Clear()
            For i = 0 To nyquistHistory.Count - 1
                b = DirectCast(nyquistHistory.Item(i), FunctionHistory).clone
                ._functions.Add(b)
            Next i
            ._funcStr = nyquistFunctionString
            ._funcStyle = nyquistFunctionStyle
            ._newHistoryRed = nyquistNewHistoryRed
            ._newHistoryGreen = nyquistNewHistoryGreen
            ._newHistoryBlue = nyquistNewHistoryBlue
            ._historyDelta = nyquistHistoryDelta
            ._resolution = nyquistResolution

            .C1CommandDisplayResolution0.Checked = False
            .C1CommandDisplayResolution1.Checked = False
            .C1CommandDisplayResolution2.Checked = False
            .C1CommandDisplayResolution3.Checked = False
            Select Case ._resolution
                Case ResolutionEnum.VERYLOW
                    .C1CommandDisplayResolution0.Checked = True
                Case ResolutionEnum.LOW
                    .C1CommandDisplayResolution1.Checked = True
                Case ResolutionEnum.NORMAL
                    .C1CommandDisplayResolution2.Checked = True
                Case ResolutionEnum.HIGH
                    .C1CommandDisplayResolution3.Checked = True
            End Select
        End With

        ' Same sequence again, but no _totalScaleValue is restored because the Bode group stores
        ' none.
        With simulator.FunctionControlBode ' Bode
            ._plotRangeFromX = bodeFromX
            ._plotRangeToX = bodeToX
            ._plotRangeFromY = bodeFromY
            ._plotRangeToY = bodeToY
            ._plotRangeYAutomatic = bodeAutomaticY

            .TextBoxMinX.Text = "" & ._plotRangeFromX
            .TextBoxMaxX.Text = "" & ._plotRangeToX
            .TextBoxMinY.Text = "" & ._plotRangeFromY
            .TextBoxMaxY.Text = "" & ._plotRangeToY
            .C1CommandYAxisAutomatic.Pressed = ._plotRangeYAutomatic

            ' The displayed Bode function goes to the form, not to the panel control.
            simulator._displayBodeFunction = bodeFunction
            .MathPictureBox1.Image = bodeImage
            .IsUpToDate = bodeIsUpToDate
            .IsValid = bodeIsValid

            Dim b As FunctionHistory
            Dim i As Integer
            ' Refilled from clones, leaving bodeHistory itself unchanged.
            ._functions.Clear()
            For i = 0 To bodeHistory.Count - 1
                b = DirectCast(bodeHistory.Item(i), FunctionHistory).clone
                ._functions.Add(b)
            Next i
            ._funcStr = bodeFunctionString
            ._funcStyle = bodeFunctionStyle
            ._newHistoryRed = bodeNewHistoryRed
            ._newHistoryGreen = bodeNewHistoryGreen
            ._newHistoryBlue = bodeNewHistoryBlue
            ._historyDelta = bodeHistoryDelta
            ._resolution = bodeResolution

            .C1CommandDisplayResolution0.Checked = False
            .C1CommandDisplayResolution1.Checked = False
            .C1CommandDisplayResolution2.Checked = False
            .C1CommandDisplayResolution3.Checked = False
            Select Case ._resolution
                Case ResolutionEnum.VERYLOW
                    .C1CommandDisplayResolution0.Checked = True
                Case ResolutionEnum.LOW
                    .C1CommandDisplayResolution1.Checked = True
                Case ResolutionEnum.NORMAL
                    .C1CommandDisplayResolution2.Checked = True
                Case ResolutionEnum.HIGH
                    .C1CommandDisplayResolution3.Checked = True
            End Select
        End With

        ' Root locus block: adds the Z range and its two text boxes, and has no history, function
        ' string or style to restore.
        With simulator.FunctionControlRootLocus ' RootLocus
            ._plotRangeFromX = rootLocusFromX
            ._plotRangeToX = rootLocusToX
            ._plotRangeFromY = rootLocusFromY
            ._plotRangeToY = rootLocusToY
            ._plotRangeYAutomatic = rootLocusAutomaticY
            ._plotRangeFromZ = rootLocusFromZ
            ._plotRangeToZ = rootLocusToZ

            .TextBoxMinX.Text = "" & ._plotRangeFromX
            .TextBoxMaxX.Text = "" & ._plotRangeToX
            .TextBoxMinY.Text = "" & ._plotRangeFromY
            .TextBoxMaxY.Text = "" & ._plotRangeToY
            .TextBoxMinZ.Text = "" & ._plotRangeFromZ
            .TextBoxMaxZ.Text = "" & ._plotRangeToZ
            .C1CommandYAxisAutomatic.Pressed = ._plotRangeYAutomatic

            simulator._displayRootLocusFunction = rootLocusFunction
            ' The stored image is shown only when rootLocusIsRational is True. Otherwise the box
            ' is cleared, even if rootLocusImage holds a picture loaded from XML.
            If rootLocusIsRational = True Then
                .MathPictureBox1.Image = rootLocusImage
            Else
                .MathPictureBox1.Image = Nothing
            End If
            .IsUpToDate = rootLocusIsUpToDate
            .IsValid = rootLocusIsValid

            ' Only the resolution and its check mark follow the flags here.
            ._resolution = rootLocusResolution
            .C1CommandDisplayResolution0.Checked = False
            .C1CommandDisplayResolution1.Checked = False
            .C1CommandDisplayResolution2.Checked = False
            .C1CommandDisplayResolution3.Checked = False
            Select Case ._resolution
                Case ResolutionEnum.VERYLOW
                    .C1CommandDisplayResolution0.Checked = True
                Case ResolutionEnum.LOW
                    .C1CommandDisplayResolution1.Checked = True
                Case ResolutionEnum.NORMAL
                    .C1CommandDisplayResolution2.Checked = True
                Case ResolutionEnum.HIGH
                    .C1CommandDisplayResolution3.Checked = True
            End Select
        End With

        ' The formula control receives its flags and the entry list; what it does with the entries
        ' is up to applySimulatorFormulaEntries.
        With simulator.FormulaControl1 '' Formulare
            .IsUpToDate = formulaIsUpToDate
            .IsValid = formulaIsValid
            .applySimulatorFormulaEntries(formulaImages)
        End With
        ' Refresh runs after every panel is set, so one repaint covers all of them before
        ' setTabPageTitel is called.
        simulator.Refresh()
        simulator.setTabPageTitel()
    End Sub

    ''' <summary>
    ''' Counterpart of evaluateImages. It assigns the stored pictures back to the four picture
    ''' boxes, passes formulaImages to the formula control and repaints. Unlike applyData, it
    ''' touches no ranges, flags or histories and does not call setTabPageTitel.
    ''' </summary>
    Public Sub applyImages(ByVal simulator As SimulatorForm)
        With simulator.FunctionControlResponse ' Response
            .MathPictureBox1.Image = responseImage
        End With

        With simulator.FunctionControlNyquist ' nyquist
            .MathPictureBox1.Image = nyquistImage
        End With

        With simulator.FunctionControlBode ' Bode
            .MathPictureBox1.Image = bodeImage
        End With

        With simulator.FunctionControlRootLocus ' RootLocus
            ' Same gate as in applyData: without the rational flag the root locus box is cleared.
            If rootLocusIsRational = True Then
                .MathPictureBox1.Image = rootLocusImage
            Else
                .MathPictureBox1.Image = Nothing
            End If
        End With

        With simulator.FormulaControl1
            .applySimulatorFormulaEntries(formulaImages)
        End With
        ' One repaint after all pictures are assigned.
        simulator.Refresh()
    End Sub

    ''' <summary>
    ''' Reverses convertImageToString: the characters are turned back into bytes with code page
    ''' 1252, and Image.FromStream decodes them. Data that is not a readable image makes FromStream
    ''' throw; loadXML makes this call inside a Try, so the previous image is kept. The stream is
    ''' not disposed, and GDI+ needs the source stream to stay open while an image created from it
    ''' is in use.
    ''' </summary>
    Public Function convertStringToImage(ByVal inp As String) As System.Drawing.Image
        ' An empty string means no image and is not passed to the decoder.
        If inp.Length = 0 Then Return Nothing
        Dim bytes As Byte() = System.Text.Encoding.GetEncoding(1252).GetBytes(inp)
        Dim memStream As System.IO.MemoryStream = New System.IO.MemoryStream(bytes)
        Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(memStream)
        Return img
    End Function

    ''' <summary>
    ''' Saves the image as PNG bytes and turns them into text with code page 1252, so
    ''' convertStringToImage must decode with that same encoding. Nothing gives "", which reads back
    ''' as no image.
    ''' </summary>
    Public Function convertImageToString(ByVal img As System.Drawing.Image) As String
        If img Is Nothing Then Return ""
        ' 10000 is only the initial capacity; the stream grows as the PNG is written.
        Dim memStream As System.IO.MemoryStream = New System.IO.MemoryStream(10000)
        img.Save(memStream, System.Drawing.Imaging.ImageFormat.Png)
        Dim bytes As Byte()
        ' GetBuffer returns the stream's internal array. Its Length is the array's capacity rather
        ' than the number of bytes written, so the text also covers any unused tail of that array.
        bytes = memStream.GetBuffer()
        Dim res As String
        res = System.Text.Encoding.GetEncoding(1252).GetString(bytes)
        Return res
    End Function

    ''' <summary>
    ''' Renders the current look of a picture box into a new bitmap and returns it, or returns
    ''' Nothing for a Nothing box. The returned bitmap is not disposed here and belongs to the
    ''' caller; the methods above keep it in the image fields.
    ''' </summary>
    Public Function getImageFrom(ByVal mpb As RTMathPictureBox) As System.Drawing.Image
        If mpb Is Nothing Then Return Nothing
        ' The bitmap matches the box's current Width and Height in 32-bit ARGB. A zero width or
        ' height makes this constructor throw ArgumentException.
        Dim bmp As System.Drawing.Bitmap = New System.Drawing.Bitmap(mpb.Width, mpb.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim gr As System.Drawing.Graphics
        gr = Graphics.FromImage(bmp)
        ' SnapShotTo draws the box into the Graphics, which is disposed right after, before the
        ' bitmap is returned.
        mpb.SnapShotTo(gr)
        gr.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' Parses "r,g,b" or "r,g,b,a", as written by convertColorToString. Missing parts default to 0
    ''' for colour and 255 for alpha, so "255,0,0" gives opaque red and "255,0,0,128"
    ''' half-transparent red. Parts after the fourth are ignored.
    ''' </summary>
    Public Function convertStringToColor(ByVal str As String) As System.Drawing.Color
        Dim tok As String = ","
        Dim strparts As String() = str.Split(tok.ToCharArray())

        Dim r As Integer = 0
        Dim g As Integer = 0
        Dim b As Integer = 0
        Dim a As Integer = 255
        ' Integer.Parse throws on an empty or non-numeric part, for example on an empty input,
        ' which Split turns into one empty part. The loadXML calls to this method are not wrapped
        ' in Try.
        If strparts.Length > 0 Then r = Integer.Parse(strparts(0))
        If strparts.Length > 1 Then g = Integer.Parse(strparts(1))
        If strparts.Length > 2 Then b = Integer.Parse(strparts(2))
        If strparts.Length > 3 Then a = Integer.Parse(strparts(3))

        ' FromArgb throws ArgumentException for any component outside 0 to 255.
        Dim res As Color = Color.FromArgb(a, r, g, b)
        Return res
    End Function

    ''' <summary>
    ''' Always writes all four components, red, green, blue and then alpha, so the result has four
    ''' parts: a colour with R, G and B at 205 and full alpha gives "205,205,205,255".
    ''' </summary>
    Public Function convertColorToString(ByVal col As System.Drawing.Color) As String
        Dim sep As String = ","
        Dim res As String = ""

        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        Dim a As Integer

        r = col.R
        g = col.G
        b = col.B
        a = col.A

        res += "" & r & sep & g & sep & b & sep & a

        Return res
    End Function

    ''' <summary>
    ''' Parses a comma-separated list of dash lengths into a Double array, as written by
    ''' convertDashingToString: "4,2.5" gives {4, 2.5}.
    ''' </summary>
    Public Function convertStringToDashing(ByVal str As String) As Double()
        Dim tok As String = ","
        Dim strparts As String() = str.Split(tok.ToCharArray())

        Dim al As New ArrayList
        Dim i As Integer
        For i = 0 To strparts.Length - 1
            ' Empty parts are skipped, so "" gives an empty array and "2,,1" gives {2, 1}. Parsing
            ' is invariant, which matches the period that convertDashingToString writes.
            If strparts(i).Length > 0 Then al.Add(Double.Parse(strparts(i), System.Globalization.CultureInfo.InvariantCulture))
        Next i

        ' ToArray with GetType(Double) builds a real Double() that DirectCast can accept.
        Return DirectCast(al.ToArray(GetType(Double)), Double())
    End Function

    ''' <summary>
    ''' Joins dash lengths with commas and no trailing separator, so {4, 2.5} gives "4,2.5" and an
    ''' empty array gives "". A Nothing array throws on Length.
    ''' </summary>
    Public Function convertDashingToString(ByVal dashing As Double()) As String
        Dim sep As String = ","
        Dim res As String = ""

        Dim i As Integer
        For i = 0 To dashing.Length - 1
            If res.Length > 0 Then res += sep
            ' ToString uses the current culture; replacing "," with "." keeps each value from
            ' being split apart by the list separator. Under a comma-decimal culture 2.5 first
            ' formats as "2,5" and is written as "2.5".
            res += dashing(i).ToString().Replace(",", ".")
        Next i

        Return res
    End Function

    ''' <summary>
    ''' Expects the reader on the &lt;simulator&gt; start element and does nothing otherwise. It
    ''' then reads node by node, choosing a branch by element name, until it reaches the
    ''' &lt;/simulator&gt; end tag, and leaves the reader there. Sections may appear in any order or
    ''' be missing; a repeated section overwrites the earlier one.
    ''' </summary>
    Public Sub loadXML(ByVal reader As XmlTextReader) Implements XMLDataStorage.loadXML
        If reader.Name.Equals("simulator") Then
            ' IsStartElement first moves the reader past whitespace and comments to the next
            ' content node, then tests whether that node is a start or empty element.
            While Not (reader.Name.Equals("simulator") AndAlso Not reader.IsStartElement)
                ' Each bounds attribute is parsed in its own Try, so one bad value does not stop
                ' the others from loading.
                If reader.Name.Equals("bounds") Then
                    If reader.GetAttribute("x") IsNot Nothing Then
                        Try
                            simulatorBounds.X = Integer.Parse(reader.GetAttribute("x"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("y") IsNot Nothing Then
                        Try
                            simulatorBounds.Y = Integer.Parse(reader.GetAttribute("y"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("width") IsNot Nothing Then
                        Try
                            simulatorBounds.Width = Integer.Parse(reader.GetAttribute("width"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("height") IsNot Nothing Then
                        Try
                            simulatorBounds.Height = Integer.Parse(reader.GetAttribute("height"))
                        Catch ex As Exception
                        End Try
                    End If
                ElseIf reader.Name.Equals("bottomBar") Then
                    ' Layout sizes: a missing or bad attribute keeps the current value.
                    If reader.GetAttribute("height") IsNot Nothing Then
                        Try
                            bottomBarHeight = Integer.Parse(reader.GetAttribute("height"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("previewWidth") IsNot Nothing Then
                        Try
                            previewWidth = Integer.Parse(reader.GetAttribute("previewWidth"))
                        Catch ex As Exception
                        End Try
                    End If
                ElseIf reader.Name.Equals("response") Then
                    If reader.GetAttribute("plotRangeFromX") IsNot Nothing Then
                        Try
                            ' Ranges are parsed with the current culture, the same culture that ""
                            ' & value used in saveXML, so a file reads back as written when it is
                            ' loaded under the culture that saved it.
                            responseFromX = Double.Parse(reader.GetAttribute("plotRangeFromX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToX") IsNot Nothing Then
                        Try
                            responseToX = Double.Parse(reader.GetAttribute("plotRangeToX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeFromY") IsNot Nothing Then
                        Try
                            responseFromY = Double.Parse(reader.GetAttribute("plotRangeFromY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToY") IsNot Nothing Then
                        Try
                            responseToY = Double.Parse(reader.GetAttribute("plotRangeToY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeYAutomatic") IsNot Nothing Then
                        Try
                            responseAutomaticY = Boolean.Parse(reader.GetAttribute("plotRangeYAutomatic"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeScale") IsNot Nothing Then
                        Try
                            ' Read into a Double; applyData later converts it with CInt.
                            responseScale = Double.Parse(reader.GetAttribute("plotRangeScale"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("function") IsNot Nothing Then
                        Try
                            responseFunction = reader.GetAttribute("function")
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("image") IsNot Nothing Then
                        Try
                            ' convertStringToImage throws on data that is not an image; the Try
                            ' keeps the previous picture in that case.
                            responseImage = convertStringToImage(reader.GetAttribute("image"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isUpToDate") IsNot Nothing Then
                        Try
                            responseIsUpToDate = Boolean.Parse(reader.GetAttribute("isUpToDate"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isValid") IsNot Nothing Then
                        Try
                            responseIsValid = Boolean.Parse(reader.GetAttribute("isValid"))
                        Catch ex As Exception
                        End Try
                    End If
                    ' From here on parsing is outside Try blocks, so a malformed colour, dashing,
                    ' thickness, history colour, delta or resolution throws out of loadXML.
                    If reader.GetAttribute("funcStr") IsNot Nothing Then responseFunctionString = reader.GetAttribute("funcStr")
                    ' A fresh FunctionStyle is built even when none of the funcStyle attributes is
                    ' present, so after a response section responseFunctionStyle is never Nothing
                    ' and holds FunctionStyle's own defaults for any missing part.
                    Dim fs As New FunctionStyle
                    If reader.GetAttribute("funcStyleColor") IsNot Nothing Then fs.color = convertStringToColor(reader.GetAttribute("funcStyleColor"))
                    If reader.GetAttribute("funcStyleDashing") IsNot Nothing Then fs.dashing = convertStringToDashing(reader.GetAttribute("funcStyleDashing"))
                    ' Thickness is read invariantly, matching the period that saveXML forces into
                    ' it.
                    If reader.GetAttribute("funcStyleThickness") IsNot Nothing Then fs.thickness = Double.Parse(reader.GetAttribute("funcStyleThickness"), System.Globalization.CultureInfo.InvariantCulture)
                    responseFunctionStyle = fs

                    If reader.GetAttribute("newHistoryRed") IsNot Nothing Then responseNewHistoryRed = Integer.Parse(reader.GetAttribute("newHistoryRed"))
                    If reader.GetAttribute("newHistoryGreen") IsNot Nothing Then responseNewHistoryGreen = Integer.Parse(reader.GetAttribute("newHistoryGreen"))
                    If reader.GetAttribute("newHistoryBlue") IsNot Nothing Then responseNewHistoryBlue = Integer.Parse(reader.GetAttribute("newHistoryBlue"))
                    If reader.GetAttribute("historyDelta") IsNot Nothing Then responseHistoryDelta = Integer.Parse(reader.GetAttribute("historyDelta"))
                    ' CType accepts any integer, including values that are not members of
                    ' ResolutionEnum.
                    If reader.GetAttribute("resolution") IsNot Nothing Then responseResolution = CType(Integer.Parse(reader.GetAttribute("resolution")), ResolutionEnum)

                    ' Cleared before reading, so a section without a history element leaves the
                    ' list empty rather than keeping old entries.
                    responseHistory.Clear()
                    ' Walks the children until </response>. For an empty <response .../>, which
                    ' saveXML writes when the history is empty, IsEmptyElement ends the loop at
                    ' once, so the reader does not run on into the next section.
                    While Not (reader.Name.Equals("response") AndAlso (Not reader.IsStartElement OrElse reader.IsEmptyElement))
                        If reader.Name.Equals("history") Then
                            ' The inner walk over <history> collects one FunctionHistory per
                            ' <entry> and passes over every other node.
                            While Not (reader.Name.Equals("history") AndAlso (Not reader.IsStartElement OrElse reader.IsEmptyElement))
                                If reader.Name.Equals("entry") Then ' hier sind die anderen attribute
                                    Dim fh As New FunctionHistory
                                    If reader.GetAttribute("function") IsNot Nothing Then
                                        fh.funcStr = reader.GetAttribute("function")
                                    End If
                                    ' Each entry gets its own new style built from the entry's
                                    ' color, dashing and thickness attributes; missing ones keep
                                    ' FunctionStyle's defaults.
                                    Dim st As New FunctionStyle
                                    If reader.GetAttribute("color") IsNot Nothing Then
                                        st.color = convertStringToColor(reader.GetAttribute("color"))
                                    End If
                                    If reader.GetAttribute("dashing") IsNot Nothing Then
                                        st.dashing = convertStringToDashing(reader.GetAttribute("dashing"))
                                    End If
                                    If reader.GetAttribute("thickness") IsNot Nothing Then
                                        st.thickness = Double.Parse(reader.GetAttribute("thickness"), System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                    fh.funcStyle = st
                                    responseHistory.Add(fh)
                                End If
                                ' Moves to the next node inside the history element.
                                reader.Read()
                            End While
                        End If
                        ' After the history loop the reader sits on </history>, and this Read
                        ' moves past it. The Read at the end of the simulator loop later moves
                        ' past </response>.
                        reader.Read()
                    End While
                ElseIf reader.Name.Equals("nyquist") Then
                    ' Nyquist section: the same attributes and history handling as response,
                    ' except that no function attribute is read.
                    If reader.GetAttribute("plotRangeFromX") IsNot Nothing Then
                        Try
                            nyquistFromX = Double.Parse(reader.GetAttribute("plotRangeFromX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToX") IsNot Nothing Then
                        Try
                            nyquistToX = Double.Parse(reader.GetAttribute("plotRangeToX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeFromY") IsNot Nothing Then
                        Try
                            nyquistFromY = Double.Parse(reader.GetAttribute("plotRangeFromY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToY") IsNot Nothing Then
                        Try
                            nyquistToY = Double.Parse(reader.GetAttribute("plotRangeToY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeYAutomatic") IsNot Nothing Then
                        Try
                            nyquistAutomaticY = Boolean.Parse(reader.GetAttribute("plotRangeYAutomatic"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeScale") IsNot Nothing Then
                        Try
                            nyquistScale = Double.Parse(reader.GetAttribute("plotRangeScale"))
                        Catch ex As Exception
                        End Try
                    End If
                    ' A bad image string keeps the previous Nyquist picture.
                    If reader.GetAttribute("image") IsNot Nothing Then
                        Try
                            nyquistImage = convertStringToImage(reader.GetAttribute("image"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isUpToDate") IsNot Nothing Then
                        Try
                            nyquistIsUpToDate = Boolean.Parse(reader.GetAttribute("isUpToDate"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isValid") IsNot Nothing Then
                        Try
                            nyquistIsValid = Boolean.Parse(reader.GetAttribute("isValid"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("funcStr") IsNot Nothing Then nyquistFunctionString = reader.GetAttribute("funcStr")
                    Dim fs As New FunctionStyle
                    If reader.GetAttribute("funcStyleColor") IsNot Nothing Then fs.color = convertStringToColor(reader.GetAttribute("funcStyleColor"))
                    If reader.GetAttribute("funcStyleDashing") IsNot Nothing Then fs.dashing = convertStringToDashing(reader.GetAttribute("funcStyleDashing"))
                    If reader.GetAttribute("funcStyleThickness") IsNot Nothing Then fs.thickness = Double.Parse(reader.GetAttribute("funcStyleThickness"), System.Globalization.CultureInfo.InvariantCulture)
                    ' As for response, a new style object replaces the old one whether or not any
                    ' funcStyle attribute was present.
                    nyquistFunctionStyle = fs

                    If reader.GetAttribute("newHistoryRed") IsNot Nothing Then nyquistNewHistoryRed = Integer.Parse(reader.GetAttribute("newHistoryRed"))
                    If reader.GetAttribute("newHistoryGreen") IsNot Nothing Then nyquistNewHistoryGreen = Integer.Parse(reader.GetAttribute("newHistoryGreen"))
                    If reader.GetAttribute("newHistoryBlue") IsNot Nothing Then nyquistNewHistoryBlue = Integer.Parse(reader.GetAttribute("newHistoryBlue"))
                    If reader.GetAttribute("historyDelta") IsNot Nothing Then nyquistHistoryDelta = Integer.Parse(reader.GetAttribute("historyDelta"))
                    If reader.GetAttribute("resolution") IsNot Nothing Then nyquistResolution = CType(Integer.Parse(reader.GetAttribute("resolution")), ResolutionEnum)

                    ' Same empty-element and end-tag handling as the response history.
                    nyquistHistory.Clear()
                    While Not (reader.Name.Equals("nyquist") AndAlso (Not reader.IsStartElement OrElse reader.IsEmptyElement))
                        If reader.Name.Equals("history") Then
                            While Not (reader.Name.Equals("history") AndAlso (Not reader.IsStartElement OrElse reader.IsEmptyElement))
                                If reader.Name.Equals("entry") Then ' hier sind die anderen attribute
                                    Dim fh As New FunctionHistory
                                    If reader.GetAttribute("function") IsNot Nothing Then
                                        fh.funcStr = reader.GetAttribute("function")
                                    End If
                                    Dim st As New FunctionStyle
                                    If reader.GetAttribute("color") IsNot Nothing Then
                                        st.color = convertStringToColor(reader.GetAttribute("color"))
                                    End If
                                    If reader.GetAttribute("dashing") IsNot Nothing Then
                                        st.dashing = convertStringToDashing(reader.GetAttribute("dashing"))
                                    End If
                                    If reader.GetAttribute("thickness") IsNot Nothing Then
                                        st.thickness = Double.Parse(reader.GetAttribute("thickness"), System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                    fh.funcStyle = st
                                    nyquistHistory.Add(fh)
                                End If
                                reader.Read()
                            End While
                        End If
                        reader.Read()
                    End While
                ElseIf reader.Name.Equals("bode") Then
                    ' Bode section: like response, but without plotRangeScale, which the Bode
                    ' group does not store.
                    If reader.GetAttribute("plotRangeFromX") IsNot Nothing Then
                        Try
                            bodeFromX = Double.Parse(reader.GetAttribute("plotRangeFromX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToX") IsNot Nothing Then
                        Try
                            bodeToX = Double.Parse(reader.GetAttribute("plotRangeToX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeFromY") IsNot Nothing Then
                        Try
                            bodeFromY = Double.Parse(reader.GetAttribute("plotRangeFromY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToY") IsNot Nothing Then
                        Try
                            bodeToY = Double.Parse(reader.GetAttribute("plotRangeToY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeYAutomatic") IsNot Nothing Then
                        Try
                            bodeAutomaticY = Boolean.Parse(reader.GetAttribute("plotRangeYAutomatic"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("function") IsNot Nothing Then
                        Try
                            bodeFunction = reader.GetAttribute("function")
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("image") IsNot Nothing Then
                        Try
                            bodeImage = convertStringToImage(reader.GetAttribute("image"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isUpToDate") IsNot Nothing Then
                        Try
                            bodeIsUpToDate = Boolean.Parse(reader.GetAttribute("isUpToDate"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isValid") IsNot Nothing Then
                        Try
                            bodeIsValid = Boolean.Parse(reader.GetAttribute("isValid"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("funcStr") IsNot Nothing Then bodeFunctionString = reader.GetAttribute("funcStr")
                    Dim fs As New FunctionStyle
                    If reader.GetAttribute("funcStyleColor") IsNot Nothing Then fs.color = convertStringToColor(reader.GetAttribute("funcStyleColor"))
                    If reader.GetAttribute("funcStyleDashing") IsNot Nothing Then fs.dashing = convertStringToDashing(reader.GetAttribute("funcStyleDashing"))
                    If reader.GetAttribute("funcStyleThickness") IsNot Nothing Then fs.thickness = Double.Parse(reader.GetAttribute("funcStyleThickness"), System.Globalization.CultureInfo.InvariantCulture)
                    ' As above, bodeFunctionStyle is never Nothing after this section is read.
                    bodeFunctionStyle = fs

                    If reader.GetAttribute("newHistoryRed") IsNot Nothing Then bodeNewHistoryRed = Integer.Parse(reader.GetAttribute("newHistoryRed"))
                    If reader.GetAttribute("newHistoryGreen") IsNot Nothing Then bodeNewHistoryGreen = Integer.Parse(reader.GetAttribute("newHistoryGreen"))
                    If reader.GetAttribute("newHistoryBlue") IsNot Nothing Then bodeNewHistoryBlue = Integer.Parse(reader.GetAttribute("newHistoryBlue"))
                    If reader.GetAttribute("historyDelta") IsNot Nothing Then bodeHistoryDelta = Integer.Parse(reader.GetAttribute("historyDelta"))
                    If reader.GetAttribute("resolution") IsNot Nothing Then bodeResolution = CType(Integer.Parse(reader.GetAttribute("resolution")), ResolutionEnum)

                    ' Same empty-element and end-tag handling as the response history.
                    bodeHistory.Clear()
                    While Not (reader.Name.Equals("bode") AndAlso (Not reader.IsStartElement OrElse reader.IsEmptyElement))
                        If reader.Name.Equals("history") Then
                            While Not (reader.Name.Equals("history") AndAlso (Not reader.IsStartElement OrElse reader.IsEmptyElement))
                                If reader.Name.Equals("entry") Then ' hier sind die anderen attribute
                                    Dim fh As New FunctionHistory
                                    If reader.GetAttribute("function") IsNot Nothing Then
                                        fh.funcStr = reader.GetAttribute("function")
                                    End If
                                    Dim st As New FunctionStyle
                                    If reader.GetAttribute("color") IsNot Nothing Then
                                        st.color = convertStringToColor(reader.GetAttribute("color"))
                                    End If
                                    If reader.GetAttribute("dashing") IsNot Nothing Then
                                        st.dashing = convertStringToDashing(reader.GetAttribute("dashing"))
                                    End If
                                    If reader.GetAttribute("thickness") IsNot Nothing Then
                                        st.thickness = Double.Parse(reader.GetAttribute("thickness"), System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                    fh.funcStyle = st
                                    bodeHistory.Add(fh)
                                End If
                                reader.Read()
                            End While
                        End If
                        reader.Read()
                    End While
                ElseIf reader.Name.Equals("rootLocus") Then
                    ' Root locus section: attributes only. The element has no children to walk, so
                    ' the simulator loop's Read moves on directly.
                    If reader.GetAttribute("rootLocusIsRational") IsNot Nothing Then
                        Try
                            rootLocusIsRational = Boolean.Parse(reader.GetAttribute("rootLocusIsRational"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeFromX") IsNot Nothing Then
                        Try
                            rootLocusFromX = Double.Parse(reader.GetAttribute("plotRangeFromX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToX") IsNot Nothing Then
                        Try
                            rootLocusToX = Double.Parse(reader.GetAttribute("plotRangeToX"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeFromY") IsNot Nothing Then
                        Try
                            rootLocusFromY = Double.Parse(reader.GetAttribute("plotRangeFromY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToY") IsNot Nothing Then
                        Try
                            rootLocusToY = Double.Parse(reader.GetAttribute("plotRangeToY"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeYAutomatic") IsNot Nothing Then
                        Try
                            rootLocusAutomaticY = Boolean.Parse(reader.GetAttribute("plotRangeYAutomatic"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeFromZ") IsNot Nothing Then
                        Try
                            rootLocusFromZ = Double.Parse(reader.GetAttribute("plotRangeFromZ"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("plotRangeToZ") IsNot Nothing Then
                        Try
                            rootLocusToZ = Double.Parse(reader.GetAttribute("plotRangeToZ"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("function") IsNot Nothing Then
                        Try
                            rootLocusFunction = reader.GetAttribute("function")
                        Catch ex As Exception
                        End Try
                    End If
                    ' The picture is loaded even when rootLocusIsRational is False; applyData and
                    ' applyImages then leave it unshown.
                    If reader.GetAttribute("image") IsNot Nothing Then
                        Try
                            rootLocusImage = convertStringToImage(reader.GetAttribute("image"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isUpToDate") IsNot Nothing Then
                        Try
                            rootLocusIsUpToDate = Boolean.Parse(reader.GetAttribute("isUpToDate"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isValid") IsNot Nothing Then
                        Try
                            rootLocusIsValid = Boolean.Parse(reader.GetAttribute("isValid"))
                        Catch ex As Exception
                        End Try
                    End If
                    ' Parsed without a Try, like the other resolution attributes.
                    If reader.GetAttribute("resolution") IsNot Nothing Then rootLocusResolution = CType(Integer.Parse(reader.GetAttribute("resolution")), ResolutionEnum)

                ElseIf reader.Name.Equals("formula") Then
                    If reader.GetAttribute("isUpToDate") IsNot Nothing Then
                        Try
                            formulaIsUpToDate = Boolean.Parse(reader.GetAttribute("isUpToDate"))
                        Catch ex As Exception
                        End Try
                    End If
                    If reader.GetAttribute("isValid") IsNot Nothing Then
                        Try
                            formulaIsValid = Boolean.Parse(reader.GetAttribute("isValid"))
                        Catch ex As Exception
                        End Try
                    End If
                    ' The entry list is cleared first, then each <entry> child is handed to a new
                    ' SimulatorGeomFormulaEntry whose own loadXML reads it from the reader's
                    ' current position.
                    formulaImages.Clear()
                    ' An empty <formula .../>, as saveXML writes when there are no entries, ends
                    ' this loop at once through IsEmptyElement.
                    While Not (reader.Name.Equals("formula") AndAlso (Not reader.IsStartElement OrElse reader.IsEmptyElement))
                        If reader.Name.Equals("entry") Then
                            Dim fe As New SimulatorGeomFormulaEntry
                            fe.loadXML(reader)
                            formulaImages.Add(fe)
                        End If
                        reader.Read()
                    End While
                End If
                ' Advances the walk. Every branch above leaves the reader on a node of its own
                ' section, either the start element or its end tag, so this Read is what moves on
                ' to the next section.
                reader.Read()
            End While
        End If
    End Sub

    ''' <summary>
    ''' Writes the fields as one &lt;simulator&gt; element with children bounds, bottomBar,
    ''' response, nyquist, bode, rootLocus and formula in that order, using the names loadXML looks
    ''' for. It does not call evaluateData, so the fields must already hold the state to save.
    ''' </summary>
    Public Sub saveXML(ByVal writer As XmlTextWriter) Implements XMLDataStorage.saveXML
        ' Reused for each section's image text.
        Dim tmpstr As String = ""
        writer.WriteStartElement("simulator")

        writer.WriteStartElement("bounds")
        ' Integers are written through "" & value and read back by Integer.Parse in loadXML.
        writer.WriteAttributeString("x", "" & simulatorBounds.X)
        writer.WriteAttributeString("y", "" & simulatorBounds.Y)
        writer.WriteAttributeString("width", "" & simulatorBounds.Width)
        writer.WriteAttributeString("height", "" & simulatorBounds.Height)
        writer.WriteEndElement()

        writer.WriteStartElement("bottomBar")
        writer.WriteAttributeString("height", "" & bottomBarHeight)
        writer.WriteAttributeString("previewWidth", "" & previewWidth)
        writer.WriteEndElement()

        writer.WriteStartElement("response")
        ' Doubles written through "" & value use the current culture: -2 gives "-2", but 0.5 may
        ' give "0,5". loadXML reads them with Double.Parse under the current culture as well.
        writer.WriteAttributeString("plotRangeFromX", "" & responseFromX)
        writer.WriteAttributeString("plotRangeToX", "" & responseToX)
        writer.WriteAttributeString("plotRangeFromY", "" & responseFromY)
        writer.WriteAttributeString("plotRangeToY", "" & responseToY)
        ' Boolean.ToString gives "True" or "False", which Boolean.Parse reads back.
        writer.WriteAttributeString("plotRangeYAutomatic", responseAutomaticY.ToString())
        writer.WriteAttributeString("plotRangeScale", "" & responseScale)
        writer.WriteAttributeString("function", "" & responseFunction)
        ' A Nothing image becomes an empty attribute, which loadXML turns back into Nothing.
        tmpstr = convertImageToString(responseImage)
        writer.WriteAttributeString("image", "" & tmpstr)
        writer.WriteAttributeString("isUpToDate", responseIsUpToDate.ToString())
        writer.WriteAttributeString("isValid", responseIsValid.ToString())
        writer.WriteAttributeString("funcStr", responseFunctionString)
        ' The style attributes are skipped when the style is Nothing; loadXML then still creates a
        ' default FunctionStyle.
        If responseFunctionStyle IsNot Nothing Then
            writer.WriteAttributeString("funcStyleColor", convertColorToString(responseFunctionStyle.color))
            writer.WriteAttributeString("funcStyleDashing", convertDashingToString(responseFunctionStyle.dashing))
            ' Thickness goes through the same comma-to-period replacement as dashing so that
            ' loadXML's invariant parse accepts it.
            writer.WriteAttributeString("funcStyleThickness", responseFunctionStyle.thickness.ToString().Replace(",", "."))
        End If

        writer.WriteAttributeString("newHistoryRed", responseNewHistoryRed.ToString())
        writer.WriteAttributeString("newHistoryGreen", responseNewHistoryGreen.ToString())
        writer.WriteAttributeString("newHistoryBlue", responseNewHistoryBlue.ToString())
        writer.WriteAttributeString("historyDelta", responseHistoryDelta.ToString())
        ' The enum is written as its integer value, which loadXML converts back with CType.
        writer.WriteAttributeString("resolution", CType(responseResolution, Integer).ToString())

        ' <history> is written only for a non-empty list. An empty history leaves <response>
        ' without children, which the writer closes as an empty element, and loadXML's
        ' IsEmptyElement check covers exactly that case.
        If responseHistory.Count > 0 Then
            writer.WriteStartElement("history")
            Dim i As Integer
            For i = 0 To responseHistory.Count - 1
                Dim fh As FunctionHistory = DirectCast(responseHistory(i), FunctionHistory)
                ' Every history entry needs a non-Nothing funcStyle, because its color, dashing
                ' and thickness are read without a check.
                Dim st As FunctionStyle = fh.funcStyle

                writer.WriteStartElement("entry")
                writer.WriteAttributeString("function", fh.funcStr)
                writer.WriteAttributeString("color", convertColorToString(st.color))
                writer.WriteAttributeString("dashing", convertDashingToString(st.dashing))
                writer.WriteAttributeString("thickness", st.thickness.ToString().Replace(",", "."))
                writer.WriteEndElement()
            Next i
            writer.WriteEndElement()
        End If
        writer.WriteEndElement()


        ' Nyquist section: the same attributes as response apart from function.
        writer.WriteStartElement("nyquist")
        writer.WriteAttributeString("plotRangeFromX", "" & nyquistFromX)
        writer.WriteAttributeString("plotRangeToX", "" & nyquistToX)
        writer.WriteAttributeString("plotRangeFromY", "" & nyquistFromY)
        writer.WriteAttributeString("plotRangeToY", "" & nyquistToY)
        writer.WriteAttributeString("plotRangeYAutomatic", nyquistAutomaticY.ToString())
        writer.WriteAttributeString("plotRangeScale", "" & nyquistScale)
        tmpstr = convertImageToString(nyquistImage)
        writer.WriteAttributeString("image", "" & tmpstr)
        writer.WriteAttributeString("isUpToDate", nyquistIsUpToDate.ToString())
        writer.WriteAttributeString("isValid", nyquistIsValid.ToString())
        writer.WriteAttributeString("funcStr", nyquistFunctionString)
        If nyquistFunctionStyle IsNot Nothing Then
            writer.WriteAttributeString("funcStyleColor", convertColorToString(nyquistFunctionStyle.color))
            writer.WriteAttributeString("funcStyleDashing", convertDashingToString(nyquistFunctionStyle.dashing))
            writer.WriteAttributeString("funcStyleThickness", nyquistFunctionStyle.thickness.ToString().Replace(",", "."))
        End If

        writer.WriteAttributeString("newHistoryRed", nyquistNewHistoryRed.ToString())
        writer.WriteAttributeString("newHistoryGreen", nyquistNewHistoryGreen.ToString())
        writer.WriteAttributeString("newHistoryBlue", nyquistNewHistoryBlue.ToString())
        writer.WriteAttributeString("historyDelta", nyquistHistoryDelta.ToString())
        writer.WriteAttributeString("resolution", CType(nyquistResolution, Integer).ToString())

        ' Same rule as for response: no <history> element for an empty list.
        If nyquistHistory.Count > 0 Then
            writer.WriteStartElement("history")
            Dim i As Integer
            For i = 0 To nyquistHistory.Count - 1
                Dim fh As FunctionHistory = DirectCast(nyquistHistory(i), FunctionHistory)
                Dim st As FunctionStyle = fh.funcStyle

                writer.WriteStartElement("entry")
                writer.WriteAttributeString("function", fh.funcStr)
                writer.WriteAttributeString("color", convertColorToString(st.color))
                writer.WriteAttributeString("dashing", convertDashingToString(st.dashing))
                writer.WriteAttributeString("thickness", st.thickness.ToString().Replace(",", "."))
                writer.WriteEndElement()
            Next i
            writer.WriteEndElement()
        End If
        writer.WriteEndElement()


        ' Bode section: carries a function attribute but no plotRangeScale.
        writer.WriteStartElement("bode")
        writer.WriteAttributeString("plotRangeFromX", "" & bodeFromX)
        writer.WriteAttributeString("plotRangeToX", "" & bodeToX)
        writer.WriteAttributeString("plotRangeFromY", "" & bodeFromY)
        writer.WriteAttributeString("plotRangeToY", "" & bodeToY)
        writer.WriteAttributeString("plotRangeYAutomatic", bodeAutomaticY.ToString())
        writer.WriteAttributeString("function", "" & bodeFunction)
        tmpstr = convertImageToString(bodeImage)
        writer.WriteAttributeString("image", "" & tmpstr)
        writer.WriteAttributeString("isUpToDate", bodeIsUpToDate.ToString())
        writer.WriteAttributeString("isValid", bodeIsValid.ToString())
        writer.WriteAttributeString("funcStr", bodeFunctionString)
        If bodeFunctionStyle IsNot Nothing Then
            writer.WriteAttributeString("funcStyleColor", convertColorToString(bodeFunctionStyle.color))
            writer.WriteAttributeString("funcStyleDashing", convertDashingToString(bodeFunctionStyle.dashing))
            writer.WriteAttributeString("funcStyleThickness", bodeFunctionStyle.thickness.ToString().Replace(",", "."))
        End If

        writer.WriteAttributeString("newHistoryRed", bodeNewHistoryRed.ToString())
        writer.WriteAttributeString("newHistoryGreen", bodeNewHistoryGreen.ToString())
        writer.WriteAttributeString("newHistoryBlue", bodeNewHistoryBlue.ToString())
        writer.WriteAttributeString("historyDelta", bodeHistoryDelta.ToString())
        writer.WriteAttributeString("resolution", CType(bodeResolution, Integer).ToString())

        ' Same rule as for response: no <history> element for an empty list.
        If bodeHistory.Count > 0 Then
            writer.WriteStartElement("history")
            Dim i As Integer
            For i = 0 To bodeHistory.Count - 1
                Dim fh As FunctionHistory = DirectCast(bodeHistory(i), FunctionHistory)
                Dim st As FunctionStyle = fh.funcStyle

                writer.WriteStartElement("entry")
                writer.WriteAttributeString("function", fh.funcStr)
                writer.WriteAttributeString("color", convertColorToString(st.color))
                writer.WriteAttributeString("dashing", convertDashingToString(st.dashing))
                writer.WriteAttributeString("thickness", st.thickness.ToString().Replace(",", "."))
                writer.WriteEndElement()
            Next i
            writer.WriteEndElement()
        End If
        writer.WriteEndElement()

        ' Root locus section: flag, X, Y and Z ranges, display choice, picture, status and
        ' resolution, all as attributes with no children.
        writer.WriteStartElement("rootLocus")
        writer.WriteAttributeString("rootLocusIsRational", rootLocusIsRational.ToString())
        writer.WriteAttributeString("plotRangeFromX", "" & rootLocusFromX)
        writer.WriteAttributeString("plotRangeToX", "" & rootLocusToX)
        writer.WriteAttributeString("plotRangeFromY", "" & rootLocusFromY)
        writer.WriteAttributeString("plotRangeToY", "" & rootLocusToY)
        writer.WriteAttributeString("plotRangeYAutomatic", rootLocusAutomaticY.ToString())
        writer.WriteAttributeString("plotRangeFromZ", "" & rootLocusFromZ)
        writer.WriteAttributeString("plotRangeToZ", "" & rootLocusToZ)
        writer.WriteAttributeString("function", "" & rootLocusFunction)
        ' The picture is written whatever rootLocusIsRational says; evaluateImages has already set
        ' it to Nothing when the flag is False.
        tmpstr = convertImageToString(rootLocusImage)
        writer.WriteAttributeString("image", "" & tmpstr)
        writer.WriteAttributeString("isUpToDate", rootLocusIsUpToDate.ToString())
        writer.WriteAttributeString("isValid", rootLocusIsValid.ToString())
        writer.WriteAttributeString("resolution", CType(rootLocusResolution, Integer).ToString())
        writer.WriteEndElement()

        ' Each formula entry writes its own child element through its saveXML. formulaImages must
        ' hold only SimulatorGeomFormulaEntry objects, or the DirectCast throws. With no entries,
        ' <formula> becomes an empty element, which loadXML handles.
        writer.WriteStartElement("formula")
        writer.WriteAttributeString("isUpToDate", formulaIsUpToDate.ToString())
        writer.WriteAttributeString("isValid", formulaIsValid.ToString())
        Dim k As Integer
        For k = 0 To formulaImages.Count - 1
            Dim fe As SimulatorGeomFormulaEntry = DirectCast(formulaImages(k), SimulatorGeomFormulaEntry)
            fe.saveXML(writer)
        Next k
        writer.WriteEndElement()

        ' Closes <simulator>, the end tag on which loadXML's outer loop stops.
        writer.WriteEndElement()
    End Sub

End Class
