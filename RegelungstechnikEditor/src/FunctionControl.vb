' A Windows Forms control that shows a Mathematica plot in MathPictureBox1 through a kernel link,
' and lets the user change the plotted x and y ranges with four text boxes and three track bars
' (pan X, pan Y, zoom). Every range edit rewrites the shared _plotRange fields, echoes them into
' the text boxes and raises PlotRangeChanged. Toolbar commands raise RefreshClicked and similar
' events, so the host decides when to redraw. setMathCommand builds the Plot command from
' PlotPrefix and PlotSuffix, which join the history functions, the current function, ValueRange,
' PlotRange, the styles and a PlotPoints count that depends on the resolution. Zoom is measured
' from a baseline width, height and midpoint, which is captured whenever a range text box changes.
' Suppression flags stop slider resets made by the code from being read as user pans or zooms.
Option Strict Off
Option Explicit On 

Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports C1.Win.C1Command
Imports Wolfram.NETLink
Imports System.Collections

Partial Public Class FunctionControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' When True, setMathCommand writes each generated plot command to the console.
    ''' </summary>
    Private _debug As Boolean = False

    ''' <summary>
    ''' These flags are only read and written through IsUpToDate and IsValid; nothing else in this
    ''' class changes them.
    ''' </summary>
    Friend _isUpToDate As Boolean = True
    Friend _isValid As Boolean = True


    ''' <summary>
    ''' Preference source, exposed as PrefProperties; the save-as-image command reads
    ''' APP_WORKING_DIRECTORY from it, so it must be assigned before that command runs.
    ''' </summary>
    Friend props As PropertiesManager '/// preferences
    '/// Achsen
    Friend _plotRangeFromX As Double = 0.0
    ''' <summary>
    ''' Current plot range, emitted by PlotRange and ValueRange; the lower x bound is kept at 0 or
    ''' above by the MinX text handler, the X pan and the zoom.
    ''' </summary>
    Friend _plotRangeToX As Double = 100.0
    Friend _plotRangeFromY As Double = -2.0
    Friend _plotRangeToY As Double = +2.0
    ''' <summary>
    ''' When True, PlotRange emits Automatic for the y axis instead of the stored y bounds; the
    ''' toolbar toggles it.
    ''' </summary>
    Friend _plotRangeYAutomatic As Boolean = True

    ''' <summary>
    ''' Each suppress flag is set just before the code assigns a track bar value, so that the next
    ''' ValueChanged only records the position. Each _lastSliderValue holds the position last
    ''' handled, which lets the handlers work on deltas instead of absolute positions.
    ''' </summary>
    Friend _suppressSliderValueChangedX As Boolean = False
    Friend _lastSliderValueX As Long = 0
    Public _suppressSliderValueChangedY As Boolean = False
    Friend _lastSliderValueY As Long = 0
    Friend _suppressSliderValueChangedScale As Boolean = False
    Friend _lastSliderValueScale As Long = 0

    ''' <summary>
    ''' Zoom steps accumulated since the last baseline: negative means zoomed in, positive means
    ''' zoomed out.
    ''' </summary>
    Friend _totalScaleValue As Integer = 0
    ''' <summary>
    ''' Zoom baseline. The defaults match the initial range: width 100 = 100 - 0, height 4 = 2 -
    ''' (-2), midpoint (50, 0). The text box handlers reset it, and the X and Y pans move only the
    ''' midpoints.
    ''' </summary>
    Friend _zeroScaleWidth As Double = 100.0
    Friend _zeroScaleHeight As Double = 4.0
    Friend _zeroMidPointX As Double = 50.0
    Friend _zeroMidPointY As Double = 0.0

    ''' <summary>
    ''' Set through KernelLink, which also hands the link to the picture box.
    ''' </summary>
    Friend _kernelLink As IKernelLink
    ''' <summary>
    ''' Last function string and style given to setMathCommand; addFunction with no argument copies
    ''' them into the history.
    ''' </summary>
    Friend _funcStr As String = ""
    Friend _funcStyle As FunctionStyle
    ''' <summary>
    ''' History entries are plotted before the current function, in insertion order.
    ''' </summary>
    Friend _functions As New ArrayList() '/// Liste von FunctionHistory
    Friend _historyDelta As Integer = 50

    ''' <summary>
    ''' Next shade per colour channel for history styles. Each starts at 205 and drops by 50 after
    ''' each use; once it reaches 50 or less it wraps to 205, giving the cycle 205, 155, 105, 55.
    ''' </summary>
    Friend _newHistoryRed As Integer = 255 - _historyDelta
    Friend _newHistoryGreen As Integer = 255 - _historyDelta
    Friend _newHistoryBlue As Integer = 255 - _historyDelta


    '/// Resolution
    Friend _resolution As ResolutionEnum = ResolutionEnum.HIGH

    ''' <summary>
    ''' Raising these events is the only reaction; redrawing after a range change is left to the
    ''' handler of PlotRangeChanged or RefreshClicked.
    ''' </summary>
    Public Event DisplayModePopup(ByVal sender As FunctionControl, ByVal e As EventArgs)
    Public Event HelpClicked(ByVal sender As FunctionControl, ByVal e As EventArgs)
    Public Event ReportClicked(ByVal sender As FunctionControl, ByVal e As EventArgs)
    Public Event AbortClicked(ByVal sender As FunctionControl, ByVal e As EventArgs)
    Public Event RefreshClicked(ByVal sender As FunctionControl, ByVal e As EventArgs)
    Public Event PlotRangeChanged(ByVal sender As FunctionControl, ByVal e As EventArgs)

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        createAll()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before KernelLink is assigned, because the setter also writes
    ''' MathPictureBox1.Link.
    ''' </summary>
    Public Sub New(ByVal kl As IKernelLink)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        KernelLink = kl

        createAll()
    End Sub


#Region " Methods "

    ''' <summary>
    ''' Picture settings shared by both constructors.
    ''' </summary>
    Public Sub createAll()
        PictureType = "Metafile"
        UseFrontEnd = True
    End Sub

    Public Property IsUpToDate() As Boolean
        Get
            Return _isUpToDate
        End Get
        Set(ByVal Value As Boolean)
            _isUpToDate = Value
        End Set
    End Property

    Public Property IsValid() As Boolean
        Get
            Return _isValid
        End Get
        Set(ByVal Value As Boolean)
            _isValid = Value
        End Set
    End Property

    Public Property PrefProperties() As PropertiesManager
        Get
            Return props
        End Get
        Set(ByVal Value As PropertiesManager)
            props = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through to the picture box; both constructors set it to "Metafile".
    ''' </summary>
    Public Property PictureType() As String
        Get
            PictureType = MathPictureBox1.PictureType
        End Get
        Set(ByVal Value As String)
            MathPictureBox1.PictureType = Value
        End Set
    End Property

    Public Property UseFrontEnd() As Boolean
        Get
            Return MathPictureBox1.UseFrontEnd
        End Get
        Set(ByVal Value As Boolean)
            MathPictureBox1.UseFrontEnd = Value
        End Set
    End Property

    Public Property PlotRangeYAutomatic() As Boolean
        Get
            Return _plotRangeYAutomatic
        End Get
        Set(ByVal Value As Boolean)
            _plotRangeYAutomatic = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the PlotRange option. Replace(",", ".") is needed because Double.ToString follows the
    ''' current culture, which may use a comma as the decimal separator, while Mathematica needs a
    ''' dot. Example: x 0..100 with automatic y gives "PlotRange-&gt;{{0,100}, Automatic}"; with y
    ''' -2..2 it gives "PlotRange-&gt;{{0,100},{-2,2}}".
    ''' </summary>
    Public Overridable Function PlotRange() As String
        Dim cmdStr As String = "PlotRange->{"
        cmdStr &= "{" & _plotRangeFromX.ToString().Replace(",", ".") & ","
        cmdStr &= _plotRangeToX.ToString.Replace(",", ".") & "}"
        If PlotRangeYAutomatic Then
            cmdStr &= ", Automatic"
        Else
            cmdStr &= "," & "{" & _plotRangeFromY.ToString.Replace(",", ".") & "," & _plotRangeToY.ToString.Replace(",", ".") & "}"
        End If
        cmdStr &= "}"
        PlotRange = cmdStr
    End Function

    ''' <summary>
    ''' Builds the Plot iterator, such as "{t,0,100}". The variable is always t, so the function
    ''' strings must be written in t.
    ''' </summary>
    Public Overridable Function ValueRange() As String
        Dim cmdStr As String
        Dim varStr As String

        varStr = "t"
        cmdStr = "{"
        cmdStr &= varStr
        cmdStr &= "," & _plotRangeFromX.ToString.Replace(",", ".")
        cmdStr &= "," & _plotRangeToX.ToString.Replace(",", ".") & "}"

        ValueRange = cmdStr
    End Function

    Public Sub firePlotRangeChangedEvent()
        RaiseEvent PlotRangeChanged(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Applies a typed minimum x. If Double.Parse fails, newVal keeps the old value and nothing
    ''' changes. A negative value is clamped to 0. If the new minimum reaches the maximum, the
    ''' maximum moves by the old width: for 0..100, typing 150 gives 150..250.
    ''' </summary>
    Private Sub TextBoxMinX_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxMinX.LostFocus
        Dim minXval As Double = _plotRangeFromX
        Dim newVal As Double = _plotRangeFromX

        Try
            newVal = Double.Parse(TextBoxMinX.Text)
        Catch ex As Exception
            '/// keep old value
        End Try

        If minXval <> newVal Then

            _plotRangeFromX = newVal

            '/// Werte pruefen
            If _plotRangeFromX < 0 Then _plotRangeFromX = 0
            If _plotRangeFromX >= _plotRangeToX Then
                _plotRangeToX = _plotRangeFromX + (_plotRangeToX - minXval)
                TextBoxMaxX.Text = "" & _plotRangeToX
            End If
        End If

        ' Rewrites the box so it always shows the stored value, including after a failed parse or
        ' a clamp.
        TextBoxMinX.Text = "" & _plotRangeFromX

        '/// nur bei Aenderung, Bild neu zeichnen
        If minXval <> newVal Then
            '/// fire event
            firePlotRangeChangedEvent()

            ' The flag is set only when the value really changes, because TrackBar raises
            ' ValueChanged only on a change; a flag left set would swallow the user's next slider
            ' move.
            If (TrackBarX.Value <> 0) Then
                _suppressSliderValueChangedX = True
            End If
            TrackBarX.Value = 0

            If (TrackBarScale.Value <> 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0

            ' The edited range becomes the new zoom baseline. Each sign branch of the height works
            ' out to to - from, so -2..2 gives height 4 and midpoint Y 0.
            _zeroScaleWidth = _plotRangeToX - _plotRangeFromX
            If _plotRangeFromY < 0 Then
                If _plotRangeToY < 0 Then
                    _zeroScaleHeight = Math.Abs(_plotRangeFromY) - Math.Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Math.Abs(_plotRangeToY) + Math.Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If

            _zeroMidPointX = _plotRangeFromX + (_zeroScaleWidth / 2)
            _zeroMidPointY = _plotRangeFromY + (_zeroScaleHeight / 2)

            TrackBarScale.Refresh()
            TrackBarX.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Applies a typed maximum x, but only if it is above the minimum; otherwise the box falls back
    ''' to the old maximum. The slider and baseline reset below matches the MinX handler.
    ''' </summary>
    Private Sub TextBoxMaxX_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxMaxX.LostFocus
        Dim maxXval As Double = _plotRangeToX
        Dim newVal As Double = _plotRangeToX

        Try
            newVal = Double.Parse(TextBoxMaxX.Text)
        Catch ex As Exception
            '/// keep old value
        End Try

        If maxXval <> newVal Then
            If newVal > _plotRangeFromX Then
                _plotRangeToX = newVal
            End If
        End If

        TextBoxMaxX.Text = "" & _plotRangeToX

        '/// nur bei Aenderung, Bild neu zeichnen
        If maxXval <> newVal Then
            '/// fire event
            firePlotRangeChangedEvent()

            If (TrackBarX.Value <> 0) Then
                _suppressSliderValueChangedX = True
            End If
            TrackBarX.Value = 0

            If (TrackBarScale.Value <> 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0

            _zeroScaleWidth = _plotRangeToX - _plotRangeFromX

            If _plotRangeFromY < 0 Then
                If _plotRangeToY < 0 Then
                    _zeroScaleHeight = Math.Abs(_plotRangeFromY) - Math.Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Math.Abs(_plotRangeToY) + Math.Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If

            _zeroMidPointX = _plotRangeFromX + (_zeroScaleWidth / 2)
            _zeroMidPointY = _plotRangeFromY + (_zeroScaleHeight / 2)

            TrackBarScale.Refresh()
            TrackBarX.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Pans x by 1% of the current width per slider tick. Example: with 0..100 and the slider
    ''' moving from 0 to 5, the delta is 5 and the step is 1, so the range becomes 5..105. With Ctrl
    ''' held, the handler only records the position, so the thumb can be moved without panning.
    ''' </summary>
    Private Sub TrackBarX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarX.ValueChanged
        If _suppressSliderValueChangedX Then
            _suppressSliderValueChangedX = False
            _lastSliderValueX = CInt(TrackBarX.Value)
            Exit Sub
        End If

        If Control.ModifierKeys = Keys.Control Then
            _lastSliderValueX = CInt(TrackBarX.Value)
            Exit Sub
        End If

        Dim scrollRange As Double = Math.Abs(_plotRangeToX - _plotRangeFromX)
        Dim scrollStep As Double = scrollRange / 100.0
        If scrollStep < 0 Then scrollStep = -scrollStep

        Dim newMinXval As Double = _plotRangeFromX
        Dim newMaxXval As Double = _plotRangeToX
        Dim newXval As Long = TrackBarX.Value
        Dim deltaXval As Integer = CType(((newXval) - _lastSliderValueX), Integer)
        newMinXval += deltaXval * scrollStep
        newMaxXval += deltaXval * scrollStep
        '/// Werte pruefen
        If newMinXval < 0 Then
            newMaxXval -= newMinXval
            newMinXval = 0
        End If

        If newMinXval >= 0 Then
            _plotRangeFromX = newMinXval
            _plotRangeToX = newMaxXval
            Dim _plotRange As Double = _plotRangeToX - _plotRangeFromX

            ' Only the midpoint follows the pan, so a later zoom centres on the panned view while
            ' still using the baseline width.
            _zeroMidPointX = CType((_plotRangeFromX + _plotRange / 2), Double)

            _lastSliderValueX = newXval

            TextBoxMinX.Text = newMinXval.ToString()
            TextBoxMaxX.Text = newMaxXval.ToString()

            '/// fire event
            firePlotRangeChangedEvent()
        End If
    End Sub

    ''' <summary>
    ''' With Ctrl held, the slider returns to 0 without panning. Without Ctrl, the reset is handled
    ''' as a pan back by the slider's offset, at the current width.
    ''' </summary>
    Private Sub ButtonXZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonXZero.Click
        If Control.ModifierKeys = Keys.Control Then
            If TrackBarX.Value <> 0 Then
                _suppressSliderValueChangedX = True
            End If
        End If
        TrackBarX.Value = 0
    End Sub

    ''' <summary>
    ''' Same flow as the MinX handler, but y may be negative, so there is no clamp at 0.
    ''' </summary>
    Private Sub TextBoxMinY_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxMinY.LostFocus
        Dim minYval As Double = _plotRangeFromY
        Dim newVal As Double = _plotRangeFromY

        Try
            newVal = Double.Parse(TextBoxMinY.Text)
        Catch ex As Exception
            '/// keep old value
        End Try

        If minYval <> newVal Then

            _plotRangeFromY = newVal

            '/// Werte pruefen
            If _plotRangeFromY >= _plotRangeToY Then
                _plotRangeToY = _plotRangeFromY + (_plotRangeToY - minYval)
                TextBoxMaxY.Text = "" & _plotRangeToY
            End If
        End If

        TextBoxMinY.Text = "" & _plotRangeFromY

        '/// nur bei Aenderung, Bild neu zeichnen
        If minYval <> newVal Then
            '/// fire event
            firePlotRangeChangedEvent()

            If (TrackBarY.Value <> 0) Then
                _suppressSliderValueChangedY = True
            End If
            TrackBarY.Value = 0

            If (TrackBarScale.Value <> 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0

            _zeroScaleWidth = _plotRangeToX - _plotRangeFromX
            If _plotRangeFromY < 0 Then
                If _plotRangeToY < 0 Then
                    _zeroScaleHeight = Math.Abs(_plotRangeFromY) - Math.Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Math.Abs(_plotRangeToY) + Math.Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If

            _zeroMidPointX = _plotRangeFromX + (_zeroScaleWidth / 2)
            _zeroMidPointY = _plotRangeFromY + (_zeroScaleHeight / 2)

            TrackBarScale.Refresh()
            TrackBarY.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Accepts a typed maximum y only if it is above the minimum; otherwise the old value is
    ''' restored in the box.
    ''' </summary>
    Private Sub TextBoxMaxY_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxMaxY.LostFocus
        Dim maxYval As Double = _plotRangeToY
        Dim newVal As Double = _plotRangeToY

        Try
            newVal = Double.Parse(TextBoxMaxY.Text)
        Catch ex As Exception
            '/// keep old value
        End Try

        If maxYval <> newVal Then
            If newVal > _plotRangeFromY Then
                _plotRangeToY = newVal
            End If
        End If

        TextBoxMaxY.Text = "" & _plotRangeToY

        '/// nur bei Aenderung, Bild neu zeichnen
        If maxYval <> newVal Then
            '/// fire event
            firePlotRangeChangedEvent()

            If (TrackBarY.Value <> 0) Then
                _suppressSliderValueChangedY = True
            End If
            TrackBarY.Value = 0

            If (TrackBarScale.Value <> 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0

            _zeroScaleWidth = _plotRangeToX - _plotRangeFromX
            If _plotRangeFromY < 0 Then
                If _plotRangeToY < 0 Then
                    _zeroScaleHeight = Math.Abs(_plotRangeFromY) - Math.Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Math.Abs(_plotRangeToY) + Math.Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If

            _zeroMidPointX = _plotRangeFromX + (_zeroScaleWidth / 2)
            _zeroMidPointY = _plotRangeFromY + (_zeroScaleHeight / 2)

            TrackBarScale.Refresh()
            TrackBarY.Refresh()
        End If
    End Sub

    Private Sub ButtonYZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonYZero.Click
        If Control.ModifierKeys = Keys.Control Then
            If TrackBarY.Value <> 0 Then
                _suppressSliderValueChangedY = True
            End If
        End If
        TrackBarY.Value = 0
    End Sub

    ''' <summary>
    ''' Pans y by 1% of the current height per tick. There is no clamp, because y may be negative.
    ''' </summary>
    Private Sub TrackBarY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarY.ValueChanged
        If _suppressSliderValueChangedY Then
            _suppressSliderValueChangedY = False
            _lastSliderValueY = CInt(TrackBarY.Value)
            Exit Sub
        End If
        If Control.ModifierKeys = Keys.Control Then
            _lastSliderValueY = CInt(TrackBarY.Value)
            Exit Sub
        End If

        Dim scrollRange As Double = Math.Abs(_plotRangeToY - _plotRangeFromY)
        Dim scrollStep As Double = scrollRange / 100.0
        If scrollStep < 0 Then scrollStep = -scrollStep

        Dim newMinYval As Double = _plotRangeFromY
        Dim newMaxYval As Double = _plotRangeToY
        Dim newYval As Long = TrackBarY.Value
        Dim deltaYval As Integer = CType(((newYval) - _lastSliderValueY), Integer)
        newMinYval += deltaYval * scrollStep
        newMaxYval += deltaYval * scrollStep

        _plotRangeFromY = newMinYval
        _plotRangeToY = newMaxYval
        ' Every branch equals to - from; the result sets the new midpoint Y used by the zoom.
        Dim _plotRange As Double = 0
        If _plotRangeFromY < 0 Then
            If _plotRangeToY < 0 Then
                _plotRange = Math.Abs(_plotRangeFromY) - Math.Abs(_plotRangeToY)
            Else
                _plotRange = Math.Abs(_plotRangeToY) + Math.Abs(_plotRangeFromY)
            End If
        Else
            _plotRange = _plotRangeToY - _plotRangeFromY
        End If

        _zeroMidPointY = CType((_plotRangeFromY + _plotRange / 2), Double)

        _lastSliderValueY = newYval

        TextBoxMinY.Text = newMinYval.ToString()
        TextBoxMaxY.Text = newMaxYval.ToString()

        '/// fire event
        firePlotRangeChangedEvent()
    End Sub

    ''' <summary>
    ''' Picks the zoom direction by sign: negative deltas shrink, positive deltas grow, and zero
    ''' means no change. The result is always a non-negative length.
    ''' </summary>
    Public Function calculateLength(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        If delta = 0 Then
            Return 0
        ElseIf delta < 0 Then
            Return calculateLengthZoomIn(delta, actualLen, scaleFactor)
        Else
            Return calculateLengthZoomOut(delta, actualLen, scaleFactor)
        End If
    End Function

    ''' <summary>
    ''' Sums |delta| successive 1/scaleFactor shares of a shrinking length. Example: length 100,
    ''' factor 100, delta -2 gives 1 + 99/100 = 1.99. The recursion depth is |delta|.
    ''' </summary>
    Public Function calculateLengthZoomIn(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        If delta = 0 Then
            Return 0
        End If
        Dim actDeltaScale As Double = actualLen / scaleFactor
        If delta = -1 Then
            Return actDeltaScale
        Else
            Return actDeltaScale + calculateLengthZoomIn(delta + 1, actualLen - actDeltaScale, scaleFactor)
        End If
    End Function

    ''' <summary>
    ''' Mirror of the zoom-in case on a growing length: length 100, factor 100, delta 2 gives 1 +
    ''' 101/100 = 2.01.
    ''' </summary>
    Public Function calculateLengthZoomOut(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        If delta = 0 Then
            Return 0
        End If
        Dim actDeltaScale As Double = actualLen / scaleFactor
        If delta = 1 Then
            Return actDeltaScale
        Else
            Return actDeltaScale + calculateLengthZoomOut(delta - 1, actualLen + actDeltaScale, scaleFactor)
        End If
    End Function

    ''' <summary>
    ''' Zooms both axes around the baseline midpoint. Each step compounds a 1% change of the
    ''' baseline size (lS = 100). Because the range is rebuilt from the baseline and the total step
    ''' count, back-and-forth moves do not build up drift.
    ''' </summary>
    Private Sub TrackBarScale_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarScale.ValueChanged
        If _suppressSliderValueChangedScale Then
            _suppressSliderValueChangedScale = False
            _lastSliderValueScale = CInt(TrackBarScale.Value)
            Exit Sub
        End If

        If Control.ModifierKeys = Keys.Control Then
            _lastSliderValueScale = CInt(TrackBarScale.Value)
            Exit Sub
        End If

        Dim lS As Double = 100.0
        Dim zeroScaleWidth As Double = _plotRangeToX - _plotRangeFromX

        Dim zeroScaleHeight As Double = 0
        If _plotRangeFromY < 0 Then
            If _plotRangeToY < 0 Then
                zeroScaleHeight = Math.Abs(_plotRangeToY) - Math.Abs(_plotRangeFromY)
            Else
                zeroScaleHeight = Math.Abs(_plotRangeToY) + Math.Abs(_plotRangeFromY)
            End If
        Else
            zeroScaleHeight = _plotRangeToY - _plotRangeFromY
        End If

        Dim newScaleValue As Long = TrackBarScale.Value
        Dim deltaScaleValue As Integer = CType((newScaleValue - _lastSliderValueScale), Integer)

        _totalScaleValue += deltaScaleValue

        ' calculateLength returns a positive length in both directions, so the multiplier turns it
        ' into a subtraction when zooming in. Example: baseline 0..100, midpoint 50, total -2
        ' gives width 100 - 1.99 = 98.01 and range 0.995..99.005.
        Dim totalScaleValueLocal As Integer = _totalScaleValue
        Dim multiplikator As Integer = 1
        If _totalScaleValue < 0 Then
            multiplikator = -1
        End If
        Dim newMinX As Double = _zeroMidPointX - ((_zeroScaleWidth + multiplikator * calculateLength(totalScaleValueLocal, _zeroScaleWidth, lS)) / 2)
        Dim newMaxX As Double = _zeroMidPointX + ((_zeroScaleWidth + multiplikator * calculateLength(totalScaleValueLocal, _zeroScaleWidth, lS)) / 2)
        Dim newMinY As Double = _zeroMidPointY - ((_zeroScaleHeight + multiplikator * calculateLength(totalScaleValueLocal, _zeroScaleHeight, lS)) / 2)
        Dim newMaxY As Double = _zeroMidPointY + ((_zeroScaleHeight + multiplikator * calculateLength(totalScaleValueLocal, _zeroScaleHeight, lS)) / 2)

        '/// Negative X-Werte nach rechts verschieben
        Dim deltaX As Double = 0
        ' Zooming out can push the minimum below 0. Shifting right keeps the width: a total of +2
        ' gives -1.005..101.005, which becomes 0..102.01.
        If newMinX < 0 Then
            deltaX = -newMinX
            newMinX = 0
        End If
        newMaxX += deltaX
        ' Keeps each maximum strictly above its minimum, so the PlotRange sent to Mathematica is
        ' never empty or reversed.
        If newMinX >= newMaxX Then newMaxX = newMinX + 0.00000000001
        If newMinY >= newMaxY Then newMaxY = newMinY + 0.00000000001
        _plotRangeFromX = newMinX
        _plotRangeToX = newMaxX
        _plotRangeFromY = newMinY
        _plotRangeToY = newMaxY

        _lastSliderValueScale = newScaleValue

        TextBoxMinX.Text = _plotRangeFromX.ToString()
        TextBoxMaxX.Text = _plotRangeToX.ToString()
        TextBoxMinY.Text = _plotRangeFromY.ToString()
        TextBoxMaxY.Text = _plotRangeToY.ToString()

        '/// fire event
        firePlotRangeChangedEvent()
    End Sub

    ''' <summary>
    ''' Without Ctrl, the reset undoes the accumulated zoom back to the baseline, because the
    ''' negative delta is added to the total. With Ctrl, only the position is recorded and the
    ''' current zoom stays.
    ''' </summary>
    Private Sub ButtonZeroScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonZeroScale.Click
        If Control.ModifierKeys = Keys.Control Then
            If TrackBarScale.Value <> 0 Then
                _suppressSliderValueChangedScale = True
            End If
        End If
        TrackBarScale.Value = 0
    End Sub


    ''' <summary>
    ''' The setter keeps the picture box on the same link as this control.
    ''' </summary>
    Public Property KernelLink() As IKernelLink
        Get
            Return _kernelLink
        End Get
        Set(ByVal Value As IKernelLink)
            _kernelLink = Value
            MathPictureBox1.Link = Value
        End Set
    End Property

    ''' <summary>
    ''' The function and style are stored even without a link, so addFunction can still use them.
    ''' Assigning MathCommand hands the complete Plot[...] string to the picture box, which
    ''' evaluates it over the link.
    ''' </summary>
    Public Overridable Sub setMathCommand(ByVal funcStr As String, ByVal funcStyle As FunctionStyle, Optional ByVal display As String = Nothing)
        _funcStr = funcStr
        _funcStyle = funcStyle

        If MathPictureBox1.Link Is Nothing Then Exit Sub

        Dim plotCmdStr As String = PlotPrefix() & PlotSuffix(funcStr, funcStyle)

        If _debug Then System.Console.Out.WriteLine(plotCmdStr)

        MathPictureBox1.MathCommand = plotCmdStr
    End Sub

    ''' <summary>
    ''' Returns the live history list, not a copy; changes made through it affect the next plot.
    ''' </summary>
    Public ReadOnly Property Functions() As ArrayList
        Get
            Return _functions
        End Get
    End Property

    ''' <summary>
    ''' Derives a history colour: each non-zero channel of the input is replaced by that channel's
    ''' next shade, and black counts as all three channels, giving grey. Example: the first call
    ''' with pure red gives (205, 0, 0). The shared counters advance on every use, so repeated calls
    ''' yield darker shades. Only the colour of the new style is set.
    ''' </summary>
    Public Function getHistoryStyleOfStyle(ByVal style As FunctionStyle) As FunctionStyle
        Dim rot As Integer = style.color.R
        Dim gruen As Integer = style.color.G
        Dim blau As Integer = style.color.B

        If rot = 0 AndAlso gruen = 0 AndAlso blau = 0 Then
            rot = 1
            gruen = 1
            blau = 1
        End If

        If rot > 0 Then
            rot = _newHistoryRed
            _newHistoryRed -= _historyDelta
            If _newHistoryRed <= _historyDelta Then
                _newHistoryRed = 255 - _historyDelta
            End If
        End If

        If gruen > 0 Then
            gruen = _newHistoryGreen
            _newHistoryGreen -= _historyDelta
            If _newHistoryGreen < _historyDelta Then
                _newHistoryGreen = 255 - _historyDelta
            End If
        End If

        If blau > 0 Then
            blau = _newHistoryBlue
            _newHistoryBlue -= _historyDelta
            If _newHistoryBlue < _historyDelta Then
                _newHistoryBlue = 255 - _historyDelta
            End If
        End If

        Dim newStyle As New FunctionStyle
        With newStyle
            .color = Drawing.Color.FromArgb(255, rot, gruen, blau)
        End With

        Return newStyle
    End Function

    ''' <summary>
    ''' With no argument, this snapshots the current function and exits if none has been set yet.
    ''' With an argument, it copies the string and derives a fresh history colour from that entry's
    ''' style. Both paths use up one shade.
    ''' </summary>
    Public Sub addFunction(Optional ByVal func As FunctionHistory = Nothing)
        If func Is Nothing Then
            If _funcStr.Length = 0 OrElse _funcStyle Is Nothing Then Exit Sub

            Dim newFunc As New FunctionHistory
            With newFunc
                .funcStr = _funcStr
                .funcStyle = getHistoryStyleOfStyle(_funcStyle)
            End With
            _functions.Add(newFunc)
        Else
            Dim newFunc As New FunctionHistory
            With newFunc
                .funcStr = func.funcStr
                .funcStyle = getHistoryStyleOfStyle(func.funcStyle)
            End With
            _functions.Add(newFunc)
        End If
    End Sub

    Public Sub clearFunctions()
        _functions.Clear()
    End Sub

    ''' <summary>
    ''' ArrayList.Item throws ArgumentOutOfRangeException for an index outside the history.
    ''' </summary>
    Public Function getFunction(ByVal idx As Integer) As FunctionHistory
        Return CType(_functions.Item(idx), FunctionHistory)
    End Function

    ''' <summary>
    ''' Opens "Plot[{"; PlotSuffix closes the function list and the bracket, so overrides of either
    ''' must stay paired.
    ''' </summary>
    Public Overridable Function PlotPrefix() As String
        Dim command As String = "Plot["
        command &= "{"
        Return command
    End Function

    Public Function PlotStyle(ByVal funcIdx As Integer) As FunctionStyle
        Return getFunction(funcIdx).funcStyle
    End Function

    ''' <summary>
    ''' Lists the history functions first and the current one last. The PlotStyle entries are built
    ''' in the same order, so that each function gets its own style. Example: history Sin[t] and
    ''' current Cos[t] over 0..100 begin with "Sin[t],Cos[t]},{t,0,100},PlotRange-&gt;...".
    ''' </summary>
    Public Overridable Function PlotSuffix(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim command As String = ""

        For Each func As FunctionHistory In _functions
            If command.Length = 0 Then
                command = func.funcStr
            Else
                If func.funcStr.Length > 0 Then command &= "," & func.funcStr
            End If
        Next

        If command.Length = 0 Then
            command = cmdStr
        Else
            command &= "," & cmdStr
        End If
        command &= "}" & "," & ValueRange() & "," & PlotRange()
        command &= ",Frame->True, Axes->False, GridLines->Automatic"
        command &= ",PlotStyle->{"
        Dim plotStyleStr As String = ""
        Dim plotFuncs As String = ""

        For Each func As FunctionHistory In _functions
            If plotFuncs.Length = 0 Then
                plotFuncs = "{" & func.funcStyle.getMathematicaStyleString() & "}"
            Else
                plotFuncs &= ",{" & func.funcStyle.getMathematicaStyleString() & "}"
            End If
        Next

        If plotFuncs.Length = 0 Then
            plotFuncs = "{" & style.getMathematicaStyleString() & "}"
        Else
            plotFuncs &= ",{" & style.getMathematicaStyleString() & "}"
        End If

        command &= plotFuncs
        command &= "}"

        ' The sample count scales with the control width. For a width of 600: VERYLOW gives 7, LOW
        ' 13, NORMAL 61 and HIGH 600.
        Dim plotPoints As Integer
        Select Case Resolution
            Case ResolutionEnum.VERYLOW
                plotPoints = CInt(Me.Width / 100 + 1)
                command &= ",PlotPoints->" & plotPoints.ToString
            Case ResolutionEnum.LOW
                plotPoints = CInt(Me.Width / 50 + 1)
                command &= ",PlotPoints->" & plotPoints.ToString
            Case ResolutionEnum.NORMAL
                plotPoints = CInt(Me.Width / 10 + 1)
                command &= ",PlotPoints->" & plotPoints.ToString
            Case ResolutionEnum.HIGH
                plotPoints = Me.Width
                command &= ",PlotPoints->" & plotPoints.ToString
        End Select

        ' The doubled quotes are VB escapes for literal quotes in the Mathematica string.
        command &= ",FrameLabel-> TraditionalForm /@ {""Zeit t (Sekunden)"",""f(t)"","""",""""}"

        ' The image is requested at the control's pixel size, so a resize only shows up at the
        ' next command build.
        command &= ",ImageSize->{" & Me.Width & "," & Me.Height & "}"

        command &= "]"
        Return command
    End Function

    ''' <summary>
    ''' Only an actual change updates the menu, leaving exactly one resolution item checked, and
    ''' raises RefreshClicked. Resolution itself is read only when PlotSuffix builds the next
    ''' command.
    ''' </summary>
    Public Property Resolution() As ResolutionEnum
        Get
            Return _resolution
        End Get
        Set(ByVal Value As ResolutionEnum)
            Dim oldValue As ResolutionEnum = _resolution

            _resolution = Value

            If _resolution <> oldValue Then
                Application.DoEvents()
                C1CommandDisplayResolution0.Checked = False
                C1CommandDisplayResolution1.Checked = False
                C1CommandDisplayResolution2.Checked = False
                C1CommandDisplayResolution3.Checked = False

                If _resolution = ResolutionEnum.VERYLOW Then C1CommandDisplayResolution0.Checked = True
                If _resolution = ResolutionEnum.LOW Then C1CommandDisplayResolution1.Checked = True
                If _resolution = ResolutionEnum.NORMAL Then C1CommandDisplayResolution2.Checked = True
                If _resolution = ResolutionEnum.HIGH Then C1CommandDisplayResolution3.Checked = True

                RaiseEvent RefreshClicked(Me, New EventArgs())
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The toolbar handlers call DoEvents first, so pending UI messages are processed before the
    ''' host reacts to the event.
    ''' </summary>
    Private Sub C1CommandRefresh_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRefresh.Click
        Application.DoEvents()
        RaiseEvent RefreshClicked(Me, New EventArgs())
    End Sub

    Private Sub C1CommandAbort_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAbort.Click
        Application.DoEvents()
        RaiseEvent AbortClicked(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Flips between automatic y and the stored y bounds, and keeps the toggle button state in
    ''' step.
    ''' </summary>
    Private Sub C1CommandYAxisAutomatic_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandYAxisAutomatic.Click
        Application.DoEvents()

        PlotRangeYAutomatic = Not PlotRangeYAutomatic
        C1CommandYAxisAutomatic.Pressed = PlotRangeYAutomatic
        RaiseEvent RefreshClicked(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Stores the currently shown function as history, then asks the host to redraw, so the
    ''' snapshot appears beside the current curve.
    ''' </summary>
    Private Sub C1CommandAddToHistory_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAddToHistory.Click
        Application.DoEvents()

        addFunction()

        RaiseEvent RefreshClicked(Me, New EventArgs())
    End Sub

    Private Sub C1CommandClearHistory_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandClearHistory.Click
        Application.DoEvents()

        clearFunctions()

        RaiseEvent RefreshClicked(Me, New EventArgs())
    End Sub

    Private Sub C1CommandDisplayMode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1CommandDisplayMode.Popup
        Application.DoEvents()

        RaiseEvent DisplayModePopup(Me, New EventArgs())
    End Sub

    Private Sub C1CommandDisplayResolution0_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution0.Click
        Resolution = ResolutionEnum.VERYLOW
    End Sub

    Private Sub C1CommandDisplayResolution1_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution1.Click
        Resolution = ResolutionEnum.LOW
    End Sub

    Private Sub C1CommandDisplayResolution2_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution2.Click
        Resolution = ResolutionEnum.NORMAL
    End Sub

    Private Sub C1CommandDisplayResolution3_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution3.Click
        Resolution = ResolutionEnum.HIGH
    End Sub

    ''' <summary>
    ''' Does nothing when no image has been rendered yet. The dialog starts in the working directory
    ''' taken from PrefProperties, and the image is always saved as PNG.
    ''' </summary>
    Private Sub C1CommandSaveAsImage_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandSaveAsImage.Click
        Application.DoEvents()
        If MathPictureBox1.Image Is Nothing Then Exit Sub
        With SaveFileDialog1
            .DefaultExt = "png"
            .Filter = "Portable Network Graphics (*.png)|*.png"
            .InitialDirectory = PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
        End With
        Dim _saveDialog As DialogResult = SaveFileDialog1.ShowDialog(Me)
        If _saveDialog = DialogResult.OK Then
            Application.DoEvents()
            MathPictureBox1.Image.Save(SaveFileDialog1.FileName, Imaging.ImageFormat.Png)
        End If
    End Sub

    ''' <summary>
    ''' Report and help are handled entirely by the host through these events.
    ''' </summary>
    Private Sub C1CommandReport_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandReport.Click

        RaiseEvent ReportClicked(Me, New EventArgs())

    End Sub

    Private Sub C1CommandHelp_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandHelp.Click

        RaiseEvent HelpClicked(Me, New EventArgs())

    End Sub

End Class
