' Hosts a Mathematica picture box that draws parametric plots over Omega, together with text
' boxes, three sliders and a toolbar that steer the plot range, a history of earlier functions and
' the sampling resolution. setMathCommand stores the current function and style, prefixes a Get of
' the package from the APP_DIRECTORY folder, and passes the script built by createMathCommand and
' createOptionsStringFor to the picture box; nothing is built until KernelLink is set. The text
' boxes, the X and Y pan sliders and the scale slider all edit the four shared plot range fields.
' The text box handlers also reset the sliders and take a new zero-zoom snapshot (width, height,
' midpoint) that the scale slider zooms around. Range edits and toolbar actions only raise events
' such as PlotRangeChanged or RefreshClicked, because the range is baked into the script string
' when it is built, so a new range appears only after setMathCommand runs again.
Imports System.Collections
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Math
Imports Wolfram.NETLink

Public Class ParametricFunctionControl

#Region "Events"

    ''' <summary>
    ''' Raised after a text box edit changes the range, and on each unsuppressed move of the Y
    ''' slider or the scale slider.
    ''' </summary>
    Public Event PlotRangeChanged(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs)
    Public Event DisplayModePopup(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs)
    Public Event HelpClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs)
    Public Event ReportClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs)
    Public Event AbortClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised by the Refresh button, the Y-axis Automatic toggle, adding to or clearing the
    ''' history, and by a real change of Resolution.
    ''' </summary>
    Public Event RefreshClicked(ByVal sender As ParametricFunctionControl, ByVal e As EventArgs)

#End Region

#Region "Member Var's"
    Private _debug As Boolean = False

    Friend _isUpToDate As Boolean = True
    Friend _isValid As Boolean = True
    Friend props As RegelungstechnikEditor.PropertiesManager
    ''' <summary>
    ''' Package file loaded by the Get line that setMathCommand puts before every plot script;
    ''' setMathCommand overwrites the path from the APP_DIRECTORY property each time.
    ''' </summary>
    Friend _packageName As String = "Regelungstechnik.m"
    Friend _packagePath As String = Application.StartupPath()
    ''' <summary>
    ''' Initial range is X 0 to 100 and Y -2 to 2, with Y left to Mathematica while
    ''' _plotRangeYAutomatic is True.
    ''' </summary>
    Friend _plotRangeFromX As Double = 0
    Friend _plotRangeToX As Double = 100
    Friend _plotRangeFromY As Double = -2
    Friend _plotRangeToY As Double = 2
    Friend _plotRangeYAutomatic As Boolean = True

    ''' <summary>
    ''' Each suppress flag is set just before code assigns a slider's Value. The next ValueChanged
    ''' then only records that value as the new baseline instead of shifting or zooming the range.
    ''' Callers set the flag only when the value really differs, because a TrackBar raises no
    ''' ValueChanged for an unchanged value, and a leftover flag would swallow the user's next move.
    ''' </summary>
    Friend _suppressSliderValueChangedX As Boolean = False
    ''' <summary>
    ''' Baseline slider position; each pan step is measured as the difference between the new slider
    ''' value and this value.
    ''' </summary>
    Friend _lastSliderValueX As Long = 0
    Public _suppressSliderValueChangedY As Boolean = False
    Friend _lastSliderValueY As Long = 0
    Friend _suppressSliderValueChangedScale As Boolean = False
    Friend _lastSliderValueScale As Long = 0
    ''' <summary>
    ''' Sum of scale slider steps since the last reset. The zoom is always computed from this total
    ''' against the zero-zoom snapshot, not step by step from the current range, so moving back to
    ''' the same total restores the same range.
    ''' </summary>
    Friend _totalScaleValue As Integer = 0
    ''' <summary>
    ''' Zero-zoom snapshot of range width, height and centre. The defaults match the default range:
    ''' 100 wide and 4 high, centred at 50 and 0.
    ''' </summary>
    Friend _zeroScaleWidth As Double = 100
    Friend _zeroScaleHeight As Double = 4
    Friend _zeroMidPointX As Double = 50
    Friend _zeroMidPointY As Double = 0
    Friend _kernelLink As Wolfram.NETLink.IKernelLink
    Friend _funcStr As String = ""
    Friend _funcStyle As FunctionStyle
    ''' <summary>
    ''' FunctionHistory entries drawn before the current function; createMathCommand names them p0,
    ''' p1 and so on, in insertion order.
    ''' </summary>
    Friend _functions As New System.Collections.ArrayList
    ''' <summary>
    ''' Next shade handed out per colour channel for history entries. Each starts at 255 - 50 = 205
    ''' and drops by 50 per use.
    ''' </summary>
    Friend _historyDelta As Integer = 50
    Friend _newHistoryRed As Integer = 255 - _historyDelta
    Friend _newHistoryGreen As Integer = 255 - _historyDelta
    Friend _newHistoryBlue As Integer = 255 - _historyDelta
    ''' <summary>
    ''' HIGH samples as many points as the picture box is wide (see createOptionsStringFor).
    ''' </summary>
    Friend _resolution As ResolutionEnum = ResolutionEnum.HIGH
#End Region

#Region "Constructors"
    ''' <summary>
    ''' createAll must follow InitializeComponent because it sets properties on MathPictureBox1,
    ''' which the designer code creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        createAll()
    End Sub
    ''' <summary>
    ''' Going through the KernelLink property also sets the picture box link; without a link,
    ''' setMathCommand only stores the function and builds no command.
    ''' </summary>
    Public Sub New(ByVal kl As Wolfram.NETLink.IKernelLink)
        MyBase.New()
        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        KernelLink = kl
        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        createAll()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Sets the picture box to Metafile output with the front end enabled; both constructors call
    ''' it.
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
    ''' <summary>
    ''' Must be set before setMathCommand runs with a link, and before Save as Image, because both
    ''' read settings from it.
    ''' </summary>
    Public Property PrefProperties() As PropertiesManager
        Get
            Return props
        End Get
        Set(ByVal Value As PropertiesManager)
            props = Value
        End Set
    End Property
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
    ''' PictureType and UseFrontEnd have no backing field and read and write MathPictureBox1
    ''' directly.
    ''' </summary>
    Public Property PictureType() As String
        Get
            Return MathPictureBox1.PictureType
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
    ''' Builds the PlotRange option from the current fields. The Replace turns a decimal comma, as
    ''' ToString gives under a German culture, into the point Mathematica expects. For example, X 0
    ''' to 100 with Y automatic gives "PlotRange-&gt;{{0,100}, Automatic}", and Y -2 to 2 not
    ''' automatic gives "PlotRange-&gt;{{0,100},{-2,2}}".
    ''' </summary>
    Public Function PlotRange() As String
        Dim rang As String = "PlotRange->{"
        rang += "{" + _plotRangeFromX.ToString().Replace(",", ".") + "," + _plotRangeToX.ToString().Replace(",", ".") + "}"
        If (PlotRangeYAutomatic) Then
            rang += ", Automatic"
        Else
            rang += ",{" + _plotRangeFromY.ToString().Replace(",", ".") + "," + _plotRangeToY.ToString().Replace(",", ".") + "}"
        End If
        rang += "}"
        Return rang
    End Function
    ''' <summary>
    ''' Builds the string "{Omega,0,100000}"; it is Overridable so a derived control can give
    ''' another range.
    ''' </summary>
    Public Overridable Function ValueRange() As String
        Dim result As String

        Dim par As String = "Omega"

        result = "{"
        result += par
        result += ",0"
        result += ",100000}"
        Return result
    End Function
    ''' <summary>
    ''' Public so code outside the control can raise PlotRangeChanged as well.
    ''' </summary>
    Public Sub firePlotRangeChangedEvent()
        RaiseEvent PlotRangeChanged(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Applies a typed X minimum when the box loses focus. Unparsable text (Double.Parse follows
    ''' the current culture) leaves temp at the old value, so the box simply reverts.
    ''' </summary>
    Private Sub TextBoxMinX_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMinX.LostFocus
        Dim temp As Double
        Dim currentVal As Double
        temp = _plotRangeFromX
        Try
            temp = Double.Parse(TextBoxMinX.Text)
        Catch ex As Exception
        End Try
        currentVal = _plotRangeFromX
        If (currentVal <> temp) Then
            _plotRangeFromX = temp
            ' A minimum at or above the maximum drags the maximum along and keeps the old width.
            ' For example, range 0 to 100 and typed 150 gives a maximum of 150 + (100 - 0) = 250.
            If (_plotRangeFromX >= _plotRangeToX) Then
                _plotRangeToX = _plotRangeFromX + (_plotRangeToX - currentVal)
                TextBoxMaxX.Text = "" & _plotRangeToX
            End If
        End If
        TextBoxMinX.Text = "" & _plotRangeFromX
        ' Only on a real change: sliders go back to 0 and a new zero-zoom snapshot is taken, so
        ' later panning and zooming start from the typed range.
        If (currentVal <> temp) Then
            firePlotRangeChangedEvent()
            ' The flag is set only when the slider is off 0, since assigning the same value raises
            ' no ValueChanged to clear it.
            If (Not TrackBarX.Value = 0) Then
                _suppressSliderValueChangedX = True
            End If
            TrackBarX.Value = 0
            If (Not TrackBarScale.Value = 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0
            ' Every branch yields To minus From. For example, -10 to -4 gives 10 - 4 = 6, and -10
            ' to 5 gives 5 + 10 = 15.
            If (_plotRangeFromX < 0) Then
                If (_plotRangeToX < 0) Then
                    _zeroScaleWidth = Abs(_plotRangeFromX) - Abs(_plotRangeToX)
                Else
                    _zeroScaleWidth = Abs(_plotRangeToX) + Abs(_plotRangeFromX)
                End If
            Else
                _zeroScaleWidth = _plotRangeToX - _plotRangeFromX
            End If
            If (_plotRangeFromY < 0) Then
                If (_plotRangeToY < 0) Then
                    _zeroScaleHeight = Abs(_plotRangeFromY) - Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Abs(_plotRangeToY) + Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If
            ' The centre for zooming; a range of 0 to 250 gives 125.
            _zeroMidPointX = _plotRangeFromX + _zeroScaleWidth / 2
            _zeroMidPointY = _plotRangeFromY + _zeroScaleHeight / 2
            TrackBarScale.Refresh()
            TrackBarX.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' A typed maximum is accepted only if it is above the minimum; otherwise the old maximum stays
    ''' and is written back into the box.
    ''' </summary>
    Private Sub TextBoxMaxX_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMaxX.LostFocus
        Dim temp As Double
        Dim currentVal As Double
        temp = _plotRangeToX
        Try
            temp = Double.Parse(TextBoxMaxX.Text)
        Catch ex As Exception
        End Try
        currentVal = _plotRangeToX
        If (currentVal <> temp) Then
            If (temp > _plotRangeFromX) Then
                _plotRangeToX = temp
            End If
        End If
        TextBoxMaxX.Text = "" & _plotRangeToX
        If (currentVal <> temp) Then
            firePlotRangeChangedEvent()
            If (Not TrackBarX.Value = 0) Then
                _suppressSliderValueChangedX = True
            End If
            TrackBarX.Value = 0
            If (Not TrackBarScale.Value = 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0
            If (_plotRangeFromX < 0) Then
                If (_plotRangeToX < 0) Then
                    _zeroScaleWidth = Abs(_plotRangeFromX) - Abs(_plotRangeToX)
                Else
                    _zeroScaleWidth = Abs(_plotRangeToX) + Abs(_plotRangeFromX)
                End If
            Else
                _zeroScaleWidth = _plotRangeToX - _plotRangeFromX
            End If
            If (_plotRangeFromY < 0) Then
                If (_plotRangeToY < 0) Then
                    _zeroScaleHeight = Abs(_plotRangeFromY) - Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Abs(_plotRangeToY) + Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If
            _zeroMidPointX = _plotRangeFromX + _zeroScaleWidth / 2
            _zeroMidPointY = _plotRangeFromY + _zeroScaleHeight / 2
            TrackBarScale.Refresh()
            TrackBarX.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Pans X by 1% of the current width per slider step, measured from the last recorded slider
    ''' value. For example, range 0 to 100 with the slider moved from 0 to 3 gives 3 to 103. With
    ''' Ctrl held, only the baseline moves, so the slider can be repositioned without panning.
    ''' </summary>
    Private Sub TrackBarX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarX.ValueChanged
        If (_suppressSliderValueChangedX) Then
            _suppressSliderValueChangedX = False
            _lastSliderValueX = CInt(TrackBarX.Value)
        Else
            If (Control.ModifierKeys = Keys.Control) Then
                _lastSliderValueX = CInt(TrackBarX.Value)
            Else
                Dim stellen_delta As Double
                Dim current_delta As Integer
                Dim newFrom, newTo As Double
                Dim newValX As Long
                ' The step uses the current width; when the width is unchanged, panning back by
                ' the same number of steps restores the range exactly.
                stellen_delta = (_plotRangeToX - _plotRangeFromX) / 100
                If (stellen_delta < 0) Then
                    stellen_delta = stellen_delta * -1
                End If
                newFrom = _plotRangeFromX
                newTo = _plotRangeToX
                newValX = TrackBarX.Value
                current_delta = CInt(newValX - _lastSliderValueX)
                newFrom = newFrom + current_delta * stellen_delta
                newTo = newTo + current_delta * stellen_delta
                _plotRangeFromX = newFrom
                _plotRangeToX = newTo
                Dim plotRangeWidth As Double = 0
                If (_plotRangeFromX < 0) Then
                    If (_plotRangeToX < 0) Then
                        plotRangeWidth = Abs(_plotRangeFromX) - Abs(_plotRangeToX)
                    Else
                        plotRangeWidth = Abs(_plotRangeToX) + Abs(_plotRangeFromX)
                    End If
                Else
                    plotRangeWidth = _plotRangeToX - _plotRangeFromX
                End If
                ' The zoom centre follows the pan while the zero-zoom width stays the same, so the
                ' scale slider then zooms around the panned centre.
                _zeroMidPointX = _plotRangeFromX + plotRangeWidth / 2
                _lastSliderValueX = newValX
                ' Setting Text does not raise LostFocus, so these writes do not re-enter the text
                ' box handlers.
                TextBoxMinX.Text = newFrom.ToString()
                TextBoxMaxX.Text = newTo.ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returning the slider to 0 normally pans back by the steps taken. With Ctrl (and the slider
    ''' off 0), the suppress flag makes the slider reset while the range stays where it is.
    ''' </summary>
    Private Sub ButtonXZero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonXZero.Click
        If (Control.ModifierKeys = Keys.Control AndAlso Not TrackBarX.Value = 0) Then
            _suppressSliderValueChangedX = True
        End If
        TrackBarX.Value = 0
    End Sub

    ''' <summary>
    ''' Same rules as the X minimum: unparsable text reverts, and a minimum at or above the maximum
    ''' shifts the maximum while keeping the old height.
    ''' </summary>
    Private Sub TextBoxMinY_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMinY.LostFocus
        Dim temp As Double
        Dim currentVal As Double
        temp = _plotRangeFromY
        Try
            temp = Double.Parse(TextBoxMinY.Text)
        Catch ex As Exception
        End Try
        currentVal = _plotRangeFromY
        If (currentVal <> temp) Then
            _plotRangeFromY = temp
            If (_plotRangeFromY >= _plotRangeToY) Then
                _plotRangeToY = _plotRangeFromY + (_plotRangeToY - currentVal)
                TextBoxMaxY.Text = "" & _plotRangeToY
            End If
        End If
        TextBoxMinY.Text = "" & _plotRangeFromY
        If (currentVal <> temp) Then
            firePlotRangeChangedEvent()
            If (Not TrackBarY.Value = 0) Then
                _suppressSliderValueChangedY = True
            End If
            TrackBarY.Value = 0
            If (Not TrackBarScale.Value = 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0
            ' Written as To minus From directly, which equals what the branch form in the X
            ' handlers gives.
            _zeroScaleWidth = _plotRangeToX - _plotRangeFromX
            If (_plotRangeFromY < 0) Then
                If (_plotRangeToY < 0) Then
                    _zeroScaleHeight = Abs(_plotRangeFromY) - Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Abs(_plotRangeToY) + Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If
            _zeroMidPointX = _plotRangeFromX + _zeroScaleWidth / 2
            _zeroMidPointY = _plotRangeFromY + _zeroScaleHeight / 2
            TrackBarScale.Refresh()
            TrackBarY.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the X maximum: only a value above the minimum is taken.
    ''' </summary>
    Private Sub TextBoxMaxY_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMaxY.LostFocus
        Dim temp As Double
        Dim currentVal As Double
        temp = _plotRangeToY
        Try
            temp = Double.Parse(TextBoxMaxY.Text)
        Catch ex As Exception
        End Try
        currentVal = _plotRangeToY
        If (currentVal <> temp) Then
            If (temp > _plotRangeFromY) Then
                _plotRangeToY = temp
            End If
        End If
        TextBoxMaxY.Text = "" & _plotRangeToY
        If (currentVal <> temp) Then
            firePlotRangeChangedEvent()
            If (Not TrackBarY.Value = 0) Then
                _suppressSliderValueChangedY = True
            End If
            TrackBarY.Value = 0
            If (Not TrackBarScale.Value = 0) Then
                _suppressSliderValueChangedScale = True
            End If
            TrackBarScale.Value = 0
            _totalScaleValue = 0
            _zeroScaleWidth = _plotRangeToX - _plotRangeFromX
            If (_plotRangeFromY < 0) Then
                If (_plotRangeToY < 0) Then
                    _zeroScaleHeight = Abs(_plotRangeFromY) - Abs(_plotRangeToY)
                Else
                    _zeroScaleHeight = Abs(_plotRangeToY) + Abs(_plotRangeFromY)
                End If
            Else
                _zeroScaleHeight = _plotRangeToY - _plotRangeFromY
            End If
            _zeroMidPointX = _plotRangeFromX + _zeroScaleWidth / 2
            _zeroMidPointY = _plotRangeFromY + _zeroScaleHeight / 2
            TrackBarScale.Refresh()
            TrackBarY.Refresh()
        End If
    End Sub

    Private Sub ButtonYZero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonYZero.Click
        If (Control.ModifierKeys = Keys.Control AndAlso Not TrackBarY.Value = 0) Then
            _suppressSliderValueChangedY = True
        End If
        TrackBarY.Value = 0
    End Sub

    ''' <summary>
    ''' Y counterpart of the X pan, 1% of the current height per step with Ctrl only re-baselining;
    ''' unlike the X handler it also raises PlotRangeChanged.
    ''' </summary>
    Private Sub TrackBarY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarY.ValueChanged
        If (_suppressSliderValueChangedY) Then
            _suppressSliderValueChangedY = False
            _lastSliderValueY = CInt(TrackBarY.Value)
        Else
            If (Control.ModifierKeys = Keys.Control) Then
                _lastSliderValueY = CInt(TrackBarY.Value)
            Else
                Dim stellen_delta As Double
                Dim current_delta As Integer
                Dim newFrom, newTo As Double
                Dim newValY As Long
                stellen_delta = (_plotRangeToY - _plotRangeFromY) / 100
                If (stellen_delta < 0) Then
                    stellen_delta = stellen_delta * -1
                End If
                newFrom = _plotRangeFromY
                newTo = _plotRangeToY
                newValY = TrackBarY.Value
                current_delta = CInt(newValY - _lastSliderValueY)
                newFrom = newFrom + current_delta * stellen_delta
                newTo = newTo + current_delta * stellen_delta
                _plotRangeFromY = newFrom
                _plotRangeToY = newTo
                Dim plotRangeHeight As Double = 0
                If (_plotRangeFromY < 0) Then
                    If (_plotRangeToY < 0) Then
                        plotRangeHeight = Abs(_plotRangeFromY) - Abs(_plotRangeToY)
                    Else
                        plotRangeHeight = Abs(_plotRangeToY) + Abs(_plotRangeFromY)
                    End If
                Else
                    plotRangeHeight = _plotRangeToY - _plotRangeFromY
                End If
                _zeroMidPointY = _plotRangeFromY + plotRangeHeight / 2
                _lastSliderValueY = newValY
                TextBoxMinY.Text = newFrom.ToString()
                TextBoxMaxY.Text = newTo.ToString()
                firePlotRangeChangedEvent()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Total change in length for a signed number of zoom steps: negative totals shrink, positive
    ''' totals grow, and zero gives 0.
    ''' </summary>
    Public Function calculateLength(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        If (delta = 0) Then
            Return 0
        ElseIf (delta < 0) Then
            Return calculateLengthZoomIn(delta, actualLen, scaleFactor)
        Else
            Return calculateLengthZoomOut(delta, actualLen, scaleFactor)
        End If
    End Function
    ''' <summary>
    ''' Expects a negative delta. Each step removes 1/scaleFactor of what is left, by recursion one
    ''' level per step, so the result is actualLen*(1-(1-1/f)^n). For example, length 100, factor
    ''' 100 and delta -2 gives 1 + 0.99 = 1.99.
    ''' </summary>
    Public Function calculateLengthZoomIn(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        Dim temp As Double
        If (delta = 0) Then
            Return 0
        Else
            temp = actualLen / scaleFactor
            If (delta = -1) Then
                Return temp
            Else
                Return temp + calculateLengthZoomIn(delta + 1, actualLen - temp, scaleFactor)
            End If
        End If
    End Function
    ''' <summary>
    ''' Expects a positive delta. Each step adds 1/scaleFactor of the grown length, so the result is
    ''' actualLen*((1+1/f)^n-1). For example, length 100, factor 100 and delta 2 gives 1 + 1.01 =
    ''' 2.01.
    ''' </summary>
    Public Function calculateLengthZoomOut(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        Dim temp As Double
        If (delta = 0) Then
            Return 0
        Else
            temp = actualLen / scaleFactor
            If (delta = 1) Then
                Return temp
            Else
                Return temp + calculateLengthZoomOut(delta - 1, actualLen + temp, scaleFactor)
            End If
        End If
    End Function
    ''' <summary>
    ''' Zooms both axes around the zero-zoom centre by the accumulated slider total. Negative totals
    ''' shrink the range and positive totals widen it, each step by 1% compounded. Ctrl and the
    ''' suppress flag only move the baseline, leaving _totalScaleValue untouched.
    ''' </summary>
    Private Sub TrackBarScale_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarScale.ValueChanged
        If (_suppressSliderValueChangedScale) Then
            _suppressSliderValueChangedScale = False
            _lastSliderValueScale = CInt(TrackBarScale.Value)
        Else
            If (Control.ModifierKeys = Keys.Control) Then
                _lastSliderValueScale = CInt(TrackBarScale.Value)
            Else
                Dim newValScale As Long
                Dim current_delta As Integer

                Dim currentPRWidthX, currentPRWidthY As Double
                Dim newFromX, newToX, newFromY, newToY As Double
                Dim deltaX As Double
                Dim scaleFactor As Double = 100
                currentPRWidthX = 0
                currentPRWidthY = 0
                If (_plotRangeFromX < 0) Then
                    If (_plotRangeToX < 0) Then
                        currentPRWidthX = Abs(_plotRangeToX) - Abs(_plotRangeFromX)
                    Else
                        currentPRWidthX = Abs(_plotRangeToX) + Abs(_plotRangeFromX)
                    End If
                Else
                    currentPRWidthX = _plotRangeToX - _plotRangeFromX
                End If
                If (_plotRangeFromY < 0) Then
                    If (_plotRangeToY < 0) Then
                        currentPRWidthY = Abs(_plotRangeToY) - Abs(_plotRangeFromY)
                    Else
                        currentPRWidthY = Abs(_plotRangeToY) + Abs(_plotRangeFromY)
                    End If
                Else
                    currentPRWidthY = _plotRangeToY - _plotRangeFromY
                End If
                newValScale = TrackBarScale.Value
                current_delta = CInt(newValScale - _lastSliderValueScale)

                'direction
                Dim direction As Integer = 1
                ' The running total, not this step's delta, drives the size, so the result depends
                ' only on how far the slider is from the last reset.
                _totalScaleValue = _totalScaleValue + current_delta
                Dim totalDelta As Integer = _totalScaleValue
                ' direction matches the sign of the total, so a zoom-in length is subtracted and a
                ' zoom-out length is added.
                If (_totalScaleValue < 0) Then
                    direction = -1
                End If

                ' For example, a snapshot 0 to 100 (centre 50, width 100) with a total of 2 gives
                ' width 102.01 and X from -1.005 to 101.005; a total of -2 gives width 98.01.
                newFromX = _zeroMidPointX - (_zeroScaleWidth + direction * calculateLength(totalDelta, _zeroScaleWidth, scaleFactor)) / 2
                newToX = _zeroMidPointX + (_zeroScaleWidth + direction * calculateLength(totalDelta, _zeroScaleWidth, scaleFactor)) / 2
                newFromY = _zeroMidPointY - (_zeroScaleHeight + direction * calculateLength(totalDelta, _zeroScaleHeight, scaleFactor)) / 2
                newToY = _zeroMidPointY + (_zeroScaleHeight + direction * calculateLength(totalDelta, _zeroScaleHeight, scaleFactor)) / 2

                deltaX = 0
                newToX = newToX + deltaX
                ' Keeps each range strictly increasing by moving To to From plus 1e-11 if rounding
                ' makes them meet or cross.
                If (newFromX >= newToX) Then
                    newToX = newFromX + 0.00000000001
                End If
                If (newFromY >= newToY) Then
                    newToY = newFromY + 0.00000000001
                End If
                _plotRangeFromX = newFromX
                _plotRangeToX = newToX
                _plotRangeFromY = newFromY
                _plotRangeToY = newToY
                _lastSliderValueScale = newValScale
                TextBoxMinX.Text = _plotRangeFromX.ToString()
                TextBoxMaxX.Text = _plotRangeToX.ToString()
                TextBoxMinY.Text = _plotRangeFromY.ToString()
                TextBoxMaxY.Text = _plotRangeToY.ToString()
                firePlotRangeChangedEvent()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without Ctrl, moving to 0 brings the total back to 0 and restores the snapshot range. With
    ''' Ctrl, only the slider resets and the total is kept, so the next move continues from the
    ''' current zoom.
    ''' </summary>
    Private Sub ButtonZeroScale_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonZeroScale.Click
        If (Control.ModifierKeys = Keys.Control AndAlso Not TrackBarScale.Value = 0) Then
            _suppressSliderValueChangedScale = True
        End If
        TrackBarScale.Value = 0
    End Sub

    ''' <summary>
    ''' Setting the link also passes it to MathPictureBox1, whose Link is what setMathCommand checks
    ''' before building anything.
    ''' </summary>
    Public Property KernelLink() As Wolfram.NETLink.IKernelLink
        Get
            Return _kernelLink
        End Get
        Set(ByVal Value As Wolfram.NETLink.IKernelLink)
            _kernelLink = Value
            MathPictureBox1.Link = Value
        End Set
    End Property

#End Region

#Region "Plotting"

    ''' <summary>
    ''' Stores the function and style first, even without a link, so addFunction can copy them into
    ''' the history later. With a link, it turns the APP_DIRECTORY backslashes into forward slashes
    ''' for the Mathematica string (C:\App becomes C:/App), loads the package with that Path, and
    ''' hands Get plus the plot script to the picture box.
    ''' </summary>
    Public Sub setMathCommand(ByVal funcStr As String, ByVal funcStyle As FunctionStyle, Optional ByVal display As String = Nothing)
        Dim cmd As String
        Dim importCmd, mathematicaCmd As String
        _funcStr = funcStr
        _funcStyle = funcStyle
        If (MathPictureBox1.Link Is Nothing) Then
        Else
            PackagePath = props.getPropertyString("APP_DIRECTORY").Replace("\", "/")
            importCmd = ""
            importCmd += "Get[" + """" + PackageName + """" + ",Path->{" + """" + PackagePath + """" + "}]" + vbCrLf
            mathematicaCmd = createMathCommand(funcStr, funcStyle)
            cmd = importCmd
            cmd += mathematicaCmd
            If (_debug) Then
                System.Console.Out.WriteLine(cmd)
            End If

            MathPictureBox1.MathCommand = cmd
        End If

    End Sub

    ''' <summary>
    ''' Assigns each history entry to p0, p1 and so on, assigns the current function to the next
    ''' name, then combines them with Show. For example, two history entries give p0 and p1, the
    ''' current function becomes p2, and the script ends in Show[p0, p1, p2]. The current function
    ''' is always listed last.
    ''' </summary>
    Public Overridable Function createMathCommand(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim result As String = ""
        Dim enuIdx, funcIdx As Integer
        funcIdx = 0
        For Each fHist As FunctionHistory In _functions
            result += "p" & funcIdx & " = Nyquist[" & fHist.funcStr & createOptionsStringFor(fHist.funcStyle) & "];" & vbCrLf
            funcIdx = funcIdx + 1
        Next
        result += "p" & funcIdx & " = Nyquist[" & cmdStr & createOptionsStringFor(style) & "];" & vbCrLf
        result += "Show["
        For enuIdx = 0 To funcIdx
            If (enuIdx > 0) Then
                result += ", p" & enuIdx
            Else
                result += "p" & "0"
            End If
        Next
        result += "]"
        Return result
    End Function
    ''' <summary>
    ''' Builds the text after the function inside Nyquist[...]: the variables s and Omega, a sample
    ''' count, then an option list with PlotJoined, the current PlotRange, frame, grid, style,
    ''' labels and image size.
    ''' </summary>
    Public Overridable Function createOptionsStringFor(ByVal style As FunctionStyle) As String
        Dim result As String
        result = ""
        result += ",s,Omega,"
        ' Sample count from the picture box width: at 400 pixels, VERYLOW gives 4, LOW 8, NORMAL
        ' 40 and HIGH 400. CInt rounds halves to even, so 450/100 gives 4.
        Select Case (Resolution)
            Case ResolutionEnum.VERYLOW
                result += "" & CInt(Me.MathPictureBox1.Width / 100).ToString()
            Case ResolutionEnum.LOW
                result += "" & CInt(Me.MathPictureBox1.Width / 50).ToString()
            Case ResolutionEnum.NORMAL
                result += "" & CInt(Me.MathPictureBox1.Width / 10).ToString()
            Case ResolutionEnum.HIGH
                result += "" & Me.MathPictureBox1.Width.ToString()
        End Select
        ' The range is copied in as text now, so a later range change needs a rebuilt command to
        ' show.
        result += ", {PlotJoined->True, " + PlotRange()

        result += ",Frame->True, Axes->False, GridLines->Automatic"
        'Plotstyle
        result += ",PlotStyle->{"
        result += "" + style.getMathematicaStyleString() + "}"
        'Frame
        result += ""
        'Framelabel Fx(s) und Fy(s)
        result += ",FrameLabel-> TraditionalForm /@ {\!\(Re[F\+_\_0[\[ImaginaryI]\ \[Omega]]]\), \!\(Im[F\+_\_0[\[ImaginaryI]\ \[Omega]]]\),"""",""""}"
        'ImageSize
        '                                                          width of component before plotting
        result += ",ImageSize->{" & Me.Width & "," & Me.Height & "}"
        result += "}"
        Return result
    End Function

#End Region

#Region "History"

    ''' <summary>
    ''' Returns the live list, so changes made through it reach the next createMathCommand.
    ''' </summary>
    Public ReadOnly Property Functions() As ArrayList
        Get
            Return _functions
        End Get
    End Property

    ''' <summary>
    ''' Makes a faded copy of a style's colour for the history. Each channel that is above 0 takes
    ''' its channel's next shade (205, 155, 105, 55, then back to 205), and channels at 0 stay 0.
    ''' For example, pure red gives (205,0,0), then (155,0,0). Pure black counts as all channels set
    ''' and so becomes grey. Only the colour is carried over into a fresh FunctionStyle.
    ''' </summary>
    Public Function getHistoryStyleOfStyle(ByVal style As FunctionStyle) As FunctionStyle
        Dim red, green, blue As Integer
        red = style.color.R
        green = style.color.G
        blue = style.color.B
        If (red = 0 And green = 0 And blue = 0) Then
            red = 1
            green = 1
            blue = 1
        End If
        If (red > 0) Then
            red = _newHistoryRed
            _newHistoryRed = _newHistoryRed - _historyDelta
            If (_newHistoryRed <= _historyDelta) Then
                _newHistoryRed = 255 - _historyDelta
            End If
        End If
        If (green > 0) Then
            green = _newHistoryGreen
            _newHistoryGreen = _newHistoryGreen - _historyDelta
            If (_newHistoryGreen < _historyDelta) Then
                _newHistoryGreen = 255 - _historyDelta
            End If
        End If
        If (blue > 0) Then
            blue = _newHistoryBlue
            _newHistoryBlue = _newHistoryBlue - _historyDelta
            If (_newHistoryBlue < _historyDelta) Then
                _newHistoryBlue = 255 - _historyDelta
            End If
        End If
        Dim result As New FunctionStyle()
        With result
            .color = System.Drawing.Color.FromArgb(255, red, green, blue)
        End With
        Return result
    End Function
    ''' <summary>
    ''' With no argument, copies the current function from setMathCommand into the history, or does
    ''' nothing if no function or style has been set yet. With an argument, adds a faded copy of it.
    ''' Both paths advance the shared shade counters.
    ''' </summary>
    Public Sub addFunction(Optional ByVal func As FunctionHistory = Nothing)
        Dim hist As FunctionHistory
        Dim newFunc As FunctionHistory
        If (func Is Nothing) Then
            If (_funcStr.Length = 0 Or _funcStyle Is Nothing) Then
                Exit Sub
            Else
                hist = New FunctionHistory
                With hist
                    .funcStr = _funcStr
                    .funcStyle = getHistoryStyleOfStyle(_funcStyle)
                End With
                _functions.Add(hist)
            End If
        Else
            newFunc = New FunctionHistory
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
    ''' Index straight into the ArrayList; an index outside 0 to Count - 1 throws.
    ''' </summary>
    Public Function getFunction(ByVal idx As Integer) As FunctionHistory
        Return _functions(idx)
    End Function

#End Region

#Region "Resolution"
    ''' <summary>
    ''' Only a real change updates anything: all four menu items are unchecked, the matching one is
    ''' checked, and RefreshClicked asks the host to redraw with the new sample count; setting the
    ''' same value does nothing.
    ''' </summary>
    Public Property Resolution() As ResolutionEnum
        Get
            Return _resolution
        End Get
        Set(ByVal Value As ResolutionEnum)
            Dim ru As ResolutionEnum = _resolution
            _resolution = Value
            If (_resolution <> ru) Then
                System.Windows.Forms.Application.DoEvents()
                C1CommandDisplayResolution0.Checked = False
                C1CommandDisplayResolution1.Checked = False
                C1CommandDisplayResolution2.Checked = False
                C1CommandDisplayResolution3.Checked = False

                If (_resolution = ResolutionEnum.VERYLOW) Then
                    C1CommandDisplayResolution0.Checked = True
                ElseIf (_resolution = ResolutionEnum.LOW) Then
                    C1CommandDisplayResolution1.Checked = True
                ElseIf (_resolution = ResolutionEnum.NORMAL) Then
                    C1CommandDisplayResolution2.Checked = True
                ElseIf (_resolution = ResolutionEnum.HIGH) Then
                    C1CommandDisplayResolution3.Checked = True
                End If

                RaiseEvent RefreshClicked(Me, New System.EventArgs())
            End If
        End Set
    End Property
#End Region

#Region "Toolbar Commands"

    ''' <summary>
    ''' Refresh and Abort only raise their events, and the host does the redraw or abort.
    ''' </summary>
    Private Sub C1CommandRefresh_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRefresh.Click
        System.Windows.Forms.Application.DoEvents()
        RaiseEvent RefreshClicked(Me, New System.EventArgs())
    End Sub

    Private Sub C1CommandAbort_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAbort.Click
        System.Windows.Forms.Application.DoEvents()
        RaiseEvent AbortClicked(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Flips Y between Automatic and the fixed Y fields, mirrors the state on the button, and asks
    ''' for a redraw.
    ''' </summary>
    Private Sub C1CommandYAxisAutomatic_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandYAxisAutomatic.Click
        System.Windows.Forms.Application.DoEvents()
        PlotRangeYAutomatic = Not PlotRangeYAutomatic
        Me.C1CommandYAxisAutomatic.Pressed = PlotRangeYAutomatic
        RaiseEvent RefreshClicked(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Pushes the current function into the history, then asks for a redraw so the faded copy
    ''' appears under the current one.
    ''' </summary>
    Private Sub C1CommandAddToHistory_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAddToHistory.Click
        System.Windows.Forms.Application.DoEvents()
        addFunction()
        RaiseEvent RefreshClicked(Me, New System.EventArgs())

    End Sub

    Private Sub C1CommandClearHistory_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandClearHistory.Click
        System.Windows.Forms.Application.DoEvents()
        clearFunctions()
        RaiseEvent RefreshClicked(Me, New System.EventArgs())
    End Sub

    Private Sub C1CommandDisplayMode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1CommandDisplayMode.Popup
        System.Windows.Forms.Application.DoEvents()
        RaiseEvent DisplayModePopup(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' The four resolution items go through the Resolution property, so the menu checks and refresh
    ''' happen only when the value changes.
    ''' </summary>
    Private Sub C1CommandDisplayResolution0_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution0.Click
        Resolution = ResolutionEnum.VERYLOW
    End Sub

    Private Sub C1CommandDisplayResolution1_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution1.Click
        Resolution = ResolutionEnum.LOW
    End Sub

    Private Sub C1CommandDisplayResolution2_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution2.Click
        Resolution = ResolutionEnum.NORMAL
    End Sub

    Private Sub C1CommandDisplayResolution3_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution3.Click
        Resolution = ResolutionEnum.HIGH
    End Sub

    ''' <summary>
    ''' Does nothing until the picture box has an image. Otherwise it offers a PNG file starting in
    ''' the APP_WORKING_DIRECTORY folder, and saves only when the dialog returns OK.
    ''' </summary>
    Private Sub C1CommandSaveAsImage_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandSaveAsImage.Click
        System.Windows.Forms.Application.DoEvents()
        If (MathPictureBox1.Image Is Nothing) Then
        Else
            With Me.SaveFileDialog1
                .DefaultExt = "png"
                .Filter = "Portable Network Graphics (*.png)|*.png"
                .InitialDirectory = Me.PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
            End With

            Dim result As System.Windows.Forms.DialogResult = SaveFileDialog1.ShowDialog(Me)
            If (result = System.Windows.Forms.DialogResult.OK) Then
                System.Windows.Forms.Application.DoEvents()
                MathPictureBox1.Image.Save(SaveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Png)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Report and Help carry no logic of their own and only notify the host.
    ''' </summary>
    Private Sub C1CommandReport_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandReport.Click
        RaiseEvent ReportClicked(Me, New System.EventArgs())
    End Sub

    Private Sub C1CommandHelp_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandHelp.Click
        RaiseEvent HelpClicked(Me, New System.EventArgs())
    End Sub

#End Region

End Class
