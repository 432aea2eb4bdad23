' Embeds a Mathematica root locus plot in a Windows Forms control and keeps the visible X, Y and Z
' ranges in fields that text boxes and sliders edit. The LostFocus handlers parse typed limits and
' validate them. The pan sliders shift a range in steps of one percent of its width, and the scale
' slider zooms X and Y around a stored reference rectangle. Range changes raise PlotRangeChanged
' or RefreshClicked for the host. setMathCommand turns the ranges, control size and resolution
' into a kernel command that loads a package and calls the plot function chosen by DiagramType; it
' needs KernelLink and PrefProperties to be assigned first.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

Imports GraphicEditorLibIII
Imports Wolfram.NETLink
Imports C1.Common
Imports C1.C1PrintDocument
Imports C1.Win.C1PrintPreview
Imports C1.Win.C1Command
Imports C1.Win.C1Input

Partial Public Class RootLocusFunctionControl

    ''' <summary>
    ''' When True, setMathCommand writes each built kernel command to the console before handing it
    ''' to the picture box.
    ''' </summary>
    Dim _debug As Boolean = False

    'Continuer variables
    Friend _isUpToDate As Boolean = True
    Friend _isValid As Boolean = True    'class is valid

    ''' <summary>
    ''' Source of the APP_DIRECTORY and APP_WORKING_DIRECTORY strings. setMathCommand and the
    ''' save-as-image command call it without a null check, so it must be assigned through
    ''' PrefProperties before either runs.
    ''' </summary>
    Friend props As PropertiesManager

    ' Attributes of plot range display
    Friend _plotRangeFromX As Double = 0
    ''' <summary>
    ''' Defaults are X 0..100, Y -2..2 and Z 0..100. The maximum handlers refuse a value that is not
    ''' above the minimum, the minimum handlers push the maximum up when the minimum reaches it, and
    ''' the scale handler forces a tiny gap, so each From/To pair is kept in ascending order.
    ''' </summary>
    Friend _plotRangeToX As Double = 100
    Friend _plotRangeFromY As Double = -2
    Friend _plotRangeToY As Double = 2
    ''' <summary>
    ''' When True, PlotRange and PlotRange3D write Automatic for Y instead of the stored Y limits,
    ''' but the stored Y limits still feed the sampling step computed in the suffix builders.
    ''' </summary>
    Friend _plotRangeYAutomatic As Boolean = True
    Friend _plotRangeFromZ As Double = 0
    Friend _plotRangeToZ As Double = 100

    ''' <summary>
    ''' One-shot flags, one per slider. Code sets a flag just before it changes that slider's Value
    ''' itself, so the ValueChanged that follows only records the new position instead of panning or
    ''' zooming. A flag is set only when Value will really change, because TrackBar raises
    ''' ValueChanged only on an actual change; a flag left set with no event would swallow the
    ''' user's next move.
    ''' </summary>
    Friend _suppressSliderValueChangedX As Boolean = False
    ''' <summary>
    ''' Slider position at the last handled change. Every pan uses the difference from this value,
    ''' so the range follows slider movement, not the absolute slider position.
    ''' </summary>
    Friend _lastSliderValueX As Long = 0
    Public _suppressSliderValueChangedY As Boolean = False
    Friend _lastSliderValueY As Long = 0
    Public _suppressSliderValueChangedZ As Boolean = False
    Friend _lastSliderValueZ As Long = 0
    Friend _suppressSliderValueChangedScale As Boolean = False
    Friend _lastSliderValueScale As Long = 0
    ''' <summary>
    ''' Net scale-slider steps since the last reset to 0: negative zooms in, positive zooms out.
    ''' Moves made with Ctrl held are not added, so after such moves this total can differ from the
    ''' slider position.
    ''' </summary>
    Friend _totalScaleValue As Integer = 0
    ''' <summary>
    ''' Reference rectangle for zooming, captured whenever a text box edit resets the scale slider.
    ''' Each zoom is recomputed from this reference instead of compounding the current range, so the
    ''' same slider total always gives the same size. The defaults match the default ranges: width
    ''' 100 and height 4, centred on (50, 0).
    ''' </summary>
    Friend _zeroScaleWidth As Double = 100
    Friend _zeroScaleHeight As Double = 4
    Friend _zeroMidPointX As Double = 50
    Friend _zeroMidPointY As Double = 0


    ''' <summary>
    ''' Set through KernelLink, which also passes the link to MathPictureBox1.
    ''' </summary>
    Friend _kernelLink As IKernelLink
    Friend _packageName As String = "Regelungstechnik.m"
    ''' <summary>
    ''' Starts as the application's startup folder, but setMathCommand overwrites it from
    ''' APP_DIRECTORY on every call that gets past the link check.
    ''' </summary>
    Friend _packagePath As String = Application.StartupPath
    ''' <summary>
    ''' Chooses which plot function PlotPrefix opens and which suffix builder PlotSuffix calls.
    ''' </summary>
    Friend _rootLocusType As RootLocusType = RootLocusType.NORMAL
    ''' <summary>
    ''' Last function text and style handed to setMathCommand. Both are stored even when no kernel
    ''' link is present.
    ''' </summary>
    Friend _funcStr As String = ""
    Friend _funcStyle As FunctionStyle

    ''' <summary>
    ''' HIGH is the only level that leaves the computed sampling step and recursion limit unscaled.
    ''' </summary>
    Friend _resolution As ResolutionEnum = ResolutionEnum.HIGH

    ''' <summary>
    ''' The control only raises these events. Any redraw, report, help or abort work is left to the
    ''' subscribers.
    ''' </summary>
    Public Event DisplayModePopup(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs)
    Public Event HelpClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs)
    Public Event ReportClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs)
    Public Event AbortClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs)
    Public Event RefreshClicked(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs)
    Public Event PlotRangeChanged(ByVal sender As RootLocusFunctionControl, ByVal e As EventArgs)

    ''' <summary>
    ''' This constructor leaves the picture box without a kernel link, so setMathCommand returns
    ''' early until KernelLink is assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        createAll()
    End Sub

    ''' <summary>
    ''' The link is assigned after InitializeComponent, because the KernelLink setter writes to
    ''' MathPictureBox1, which exists only once the designer code has run.
    ''' </summary>
    Public Sub New(ByVal kl As Wolfram.NETLink.IKernelLink)
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.KernelLink = kl
        createAll()
    End Sub

    ''' <summary>
    ''' Both constructors call this after InitializeComponent. It selects metafile output and
    ''' front-end rendering on the picture box.
    ''' </summary>
    Public Sub createAll()
        Me.PictureType = "Metafile"
        Me.UseFrontEnd = True

    End Sub

    ''' <summary>
    ''' Stored flag for callers; getting or setting it has no side effects.
    ''' </summary>
    Public Property IsUpToDate() As Boolean
        Get
            Return _isUpToDate
        End Get
        Set(ByVal Value As Boolean)
            _isUpToDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Like IsUpToDate, a stored flag with no side effects.
    ''' </summary>
    Public Property IsValid() As Boolean
        Get
            Return _isValid
        End Get
        Set(ByVal Value As Boolean)
            _isValid = Value
        End Set
    End Property

    ''' <summary>
    ''' setMathCommand and the save-as-image command read their directories from this object.
    ''' </summary>
    Public Property PrefProperties() As PropertiesManager
        Get
            Return props
        End Get
        Set(ByVal Value As PropertiesManager)
            props = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to MathPictureBox1; createAll sets it to "Metafile".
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

    ''' <summary>
    ''' Toggled by the Y-axis menu command. The setter raises no event; that command raises
    ''' RefreshClicked itself.
    ''' </summary>
    Public Property PlotRangeYAutomatic() As Boolean
        Get
            Return Me._plotRangeYAutomatic
        End Get
        Set(ByVal Value As Boolean)
            Me._plotRangeYAutomatic = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the Mathematica PlotRange option from the X limits and, unless Y is automatic, the Y
    ''' limits. Double.ToString follows the current culture, so under a decimal-comma culture 2.5
    ''' prints as "2,5"; Replace turns it into "2.5", the form the kernel reads. With the defaults
    ''' and automatic Y the result is "PlotRange-&gt;{{0,100}, Automatic}".
    ''' </summary>
    Public Function PlotRange() As String

        Dim str As String
        str = "PlotRange->{"
        str = str & "{" & Me._plotRangeFromX.ToString.Replace(",", ".") & "," & Me._plotRangeToX.ToString.Replace(",", ".") & "}"
        If (Me.PlotRangeYAutomatic) Then
            str = str & ", Automatic"
        Else
            str = str & ",{" & Me._plotRangeFromY.ToString.Replace(",", ".") & "," & Me._plotRangeToY.ToString.Replace(",", ".") & "}"
        End If
        str = str & "}"
        Return str

    End Function

    ''' <summary>
    ''' Same as PlotRange with the Z limits appended as a third entry. With the defaults it gives
    ''' "PlotRange-&gt;{{0,100}, Automatic,{0,100}}". The 3D and contour suffix builders use this
    ''' form.
    ''' </summary>
    Public Function PlotRange3D() As String

        Dim str As String
        str = "PlotRange->{"
        str = str & "{" & Me._plotRangeFromX.ToString.Replace(",", ".") & "," & Me._plotRangeToX.ToString.Replace(",", ".") & "}"
        If (Me.PlotRangeYAutomatic) Then
            str = str & ", Automatic"
        Else
            str = str & ",{" & Me._plotRangeFromY.ToString.Replace(",", ".") & "," & Me._plotRangeToY.ToString.Replace(",", ".") & "}"
        End If
        str = str & ",{" & Me._plotRangeFromZ.ToString.Replace(",", ".") & "," & Me._plotRangeToZ.ToString.Replace(",", ".") & "}"
        str = str & "}"
        Return str

    End Function

    ''' <summary>
    ''' Public so that code outside the control can also announce a range change. The text box
    ''' handlers, the Y and Z pan handlers and the scale handler call it.
    ''' </summary>
    Public Sub firePlotRangeChangedEvent()
        RaiseEvent PlotRangeChanged(Me, New System.EventArgs)
    End Sub

    'X-Achse
    Private Sub TextBoxMinX_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMinX.LostFocus
        ' result starts as the current minimum. Double.Parse uses the current culture, and if it
        ' throws, result still equals the stored minimum, so nothing changes apart from rewriting
        ' the box. Invalid text is therefore reverted to the stored value.
        Dim result As Double = Me._plotRangeFromX
        Dim oldVal As Double
        Try
            result = Double.Parse(Me.TextBoxMinX.Text)
        Catch ex As Exception
            'do nothing, because value stays 
        End Try
        oldVal = Me._plotRangeFromX
        If (oldVal <> result) Then
            Me._plotRangeFromX = result
            ' When the new minimum reaches or passes the maximum, the maximum is moved so the old
            ' width is kept. From 0..100, typing 150 gives To = 150 + (100 - 0) = 250.
            If (Me._plotRangeFromX >= Me._plotRangeToX) Then
                Me._plotRangeToX = Me._plotRangeFromX + (Me._plotRangeToX - oldVal)
                Me.TextBoxMaxX.Text = "" & Me._plotRangeToX
            End If
        End If
        Me.TextBoxMinX.Text = "" & Me._plotRangeFromX
        ' After a real change, the X pan slider and the scale slider are set back to 0, with
        ' suppression so the reset neither pans nor zooms. The zero-scale reference is then
        ' rebuilt from the new ranges, so later zooms start from the range just typed.
        If (oldVal <> result) Then
            Me.firePlotRangeChangedEvent()
            If (Me.TrackBarX.Value <> 0) Then
                Me._suppressSliderValueChangedX = True
            End If
            Me.TrackBarX.Value = 0
            If (Me.TrackBarScale.Value <> 0) Then
                Me._suppressSliderValueChangedScale = True
            End If
            Me.TrackBarScale.Value = 0
            Me._totalScaleValue = 0
            ' When From is negative and To is not, |To| + |From| equals To - From; for example,
            ' -3..5 gives 8.
            If (Me._plotRangeFromX < 0) Then
                If (Me._plotRangeToX < 0) Then
                    Me._zeroScaleWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
                Else
                    Me._zeroScaleWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
                End If
            Else
                Me._zeroScaleWidth = Me._plotRangeToX - Me._plotRangeFromX
            End If
            If (Me._plotRangeFromY < 0) Then
                If (Me._plotRangeToY < 0) Then
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
                Else
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
                End If
            Else
                Me._zeroScaleHeight = Me._plotRangeToY - Me._plotRangeFromY
            End If
            ' Midpoint of the reference rectangle; for 0..100 it is 0 + 100 / 2 = 50. The scale
            ' handler zooms symmetrically around it.
            Me._zeroMidPointX = Me._plotRangeFromX + Me._zeroScaleWidth / 2
            Me._zeroMidPointY = Me._plotRangeFromY + Me._zeroScaleHeight / 2
            Me.TrackBarScale.Refresh()
            Me.TrackBarX.Refresh()
        End If
    End Sub

    Private Sub TextBoxMaxX_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMaxX.LostFocus
        ' A typed maximum is accepted only when it is strictly above the current minimum;
        ' otherwise the stored maximum is kept and written back into the box. Unlike the minimum
        ' handler, this one never moves the other limit.
        Dim result As Double = Me._plotRangeToX
        Dim oldVal As Double
        Try
            result = Double.Parse(Me.TextBoxMaxX.Text)
        Catch ex As Exception
            'do nothing, because value stays 
        End Try

        oldVal = Me._plotRangeToX
        If (oldVal <> result) Then
            If (result > Me._plotRangeFromX) Then
                Me._plotRangeToX = result
            End If
        End If
        Me.TextBoxMaxX.Text = "" & Me._plotRangeToX
        ' Same slider reset and reference rebuild as in the minimum handler, using the range after
        ' the check above.
        If (oldVal <> result) Then
            Me.firePlotRangeChangedEvent()
            If (Me.TrackBarX.Value <> 0) Then
                Me._suppressSliderValueChangedX = True
            End If
            Me.TrackBarX.Value = 0
            If (Me.TrackBarScale.Value <> 0) Then
                Me._suppressSliderValueChangedScale = True
            End If
            Me.TrackBarScale.Value = 0
            Me._totalScaleValue = 0
            If (Me._plotRangeFromX < 0) Then
                If (Me._plotRangeToX < 0) Then
                    Me._zeroScaleWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
                Else
                    Me._zeroScaleWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
                End If
            Else
                Me._zeroScaleWidth = Me._plotRangeToX - Me._plotRangeFromX
            End If
            If (Me._plotRangeFromY < 0) Then
                If (Me._plotRangeToY < 0) Then
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
                Else
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
                End If
            Else
                Me._zeroScaleHeight = Me._plotRangeToY - Me._plotRangeFromY
            End If
            Me._zeroMidPointX = Me._plotRangeFromX + Me._zeroScaleWidth / 2
            Me._zeroMidPointY = Me._plotRangeFromY + Me._zeroScaleHeight / 2
            Me.TrackBarScale.Refresh()
            Me.TrackBarX.Refresh()
        End If
    End Sub

    Private Sub TrackBarX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarX.ValueChanged
        ' Consumes a one-shot suppression: the position is recorded and nothing else happens, so a
        ' reset made in code does not pan the range.
        If Me._suppressSliderValueChangedX Then
            Me._suppressSliderValueChangedX = False
            Me._lastSliderValueX = CType(Me.TrackBarX.Value, Integer)
            Return
        End If
        ' With Ctrl held, the slider moves without moving the range; only the stored position is
        ' updated, so the next normal move pans relative to this new spot. The comparison is
        ' exact, so Ctrl combined with another modifier pans normally.
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            Me._lastSliderValueX = CType(Me.TrackBarX.Value, Integer)
        Else
            ' Pans by delta steps of one percent of the current width, keeping the width. From
            ' 0..100, moving the slider from 0 to 3 gives change = 1 and a range of 3..103. Abs
            ' keeps the direction tied to the slider even if the limits were reversed.
            Dim curVal As Long = Me.TrackBarX.Value
            Dim delta As Integer = CType(curVal - Me._lastSliderValueX, Integer)
            Dim change As Double = (Me._plotRangeToX - Me._plotRangeFromX) / 100
            If change < 0 Then change *= -1
            Dim newFrom As Double = Me._plotRangeFromX + (delta * change)
            Dim newTo As Double = Me._plotRangeToX + (delta * change)
            Me._plotRangeFromX = newFrom
            Me._plotRangeToX = newTo
            Dim zeroScale As Double = 0
            If newFrom < 0 Then
                If newTo < 0 Then
                    zeroScale = Math.Abs(newTo) - Math.Abs(newFrom)
                Else
                    zeroScale = Math.Abs(newTo) + Math.Abs(newFrom)
                End If
            Else
                zeroScale = newTo - newFrom
            End If
            ' Only the reference midpoint moves; the reference width stays, so a later zoom is
            ' centred on the panned range.
            Me._zeroMidPointX = newFrom + zeroScale / 2
            Me._lastSliderValueX = curVal
            ' Writing Text does not raise LostFocus, so these updates are not parsed again by the
            ' text box handlers.
            Me.TextBoxMinX.Text = newFrom.ToString
            Me.TextBoxMaxX.Text = newTo.ToString
        End If
    End Sub

    ''' <summary>
    ''' Without Ctrl, setting Value to 0 raises ValueChanged, which pans back by minus the current
    ''' position: a slider at 3 shifts the range back three one-percent steps. With Ctrl, the
    ''' suppression flag makes the slider jump to 0 while the range stays where it is.
    ''' </summary>
    Private Sub ButtonXZero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonXZero.Click
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            If Me.TrackBarX.Value <> 0 Then
                Me._suppressSliderValueChangedX = True
            End If
        End If
        Me.TrackBarX.Value = 0
    End Sub

    'Y-Achse
    Private Sub TextBoxMinY_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMinY.LostFocus
        ' Y counterpart of the X minimum handler. A real change resets the Y pan slider and the
        ' scale slider and rebuilds the zero-scale reference.
        Dim result As Double = Me._plotRangeFromY
        Dim oldVal As Double
        Try
            result = Double.Parse(Me.TextBoxMinY.Text)
        Catch ex As Exception
            'do nothing, because value stays 
        End Try
        oldVal = Me._plotRangeFromY
        If (oldVal <> result) Then
            Me._plotRangeFromY = result
            If (Me._plotRangeFromY >= Me._plotRangeToY) Then
                ' Keeps the old Y height when the new minimum reaches the maximum. From -2..2,
                ' typing 3 gives To = 3 + (2 - (-2)) = 7.
                Me._plotRangeToY = Me._plotRangeFromY + (Me._plotRangeToY - oldVal)
                Me.TextBoxMaxY.Text = "" & Me._plotRangeToY
            End If
        End If
        Me.TextBoxMinY.Text = "" & Me._plotRangeFromY
        If (oldVal <> result) Then
            Me.firePlotRangeChangedEvent()
            If (Me.TrackBarY.Value <> 0) Then
                Me._suppressSliderValueChangedY = True
            End If
            Me.TrackBarY.Value = 0
            If (Me.TrackBarScale.Value <> 0) Then
                Me._suppressSliderValueChangedScale = True
            End If
            Me.TrackBarScale.Value = 0
            Me._totalScaleValue = 0
            ' The X range is not touched here, so the reference width is taken directly as To -
            ' From. With the defaults that is 100, and the midpoint is 50.
            Me._zeroScaleWidth = Me._plotRangeToX - Me._plotRangeFromX
            If (Me._plotRangeFromY < 0) Then
                If (Me._plotRangeToY < 0) Then
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
                Else
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
                End If
            Else
                Me._zeroScaleHeight = Me._plotRangeToY - Me._plotRangeFromY
            End If
            Me._zeroMidPointX = Me._plotRangeFromX + Me._zeroScaleWidth / 2
            Me._zeroMidPointY = Me._plotRangeFromY + Me._zeroScaleHeight / 2
            Me.TrackBarScale.Refresh()
            Me.TrackBarY.Refresh()
        End If
    End Sub

    Private Sub TextBoxMaxY_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMaxY.LostFocus
        ' A Y maximum is accepted only when it is strictly above the Y minimum; otherwise the
        ' stored value is written back into the box.
        Dim result As Double = Me._plotRangeToY
        Dim oldVal As Double
        Try
            result = Double.Parse(Me.TextBoxMaxY.Text)
        Catch ex As Exception
            'do nothing, because value stays 
        End Try
        oldVal = Me._plotRangeToY
        If (oldVal <> result) Then
            If (result > Me._plotRangeFromY) Then
                Me._plotRangeToY = result
            End If
        End If
        Me.TextBoxMaxY.Text = "" & Me._plotRangeToY
        ' The Y pan and scale sliders are reset with suppression, and the reference rectangle is
        ' rebuilt as in the minimum handler.
        If (oldVal <> result) Then
            Me.firePlotRangeChangedEvent()
            If (Me.TrackBarY.Value <> 0) Then
                Me._suppressSliderValueChangedY = True
            End If
            Me.TrackBarY.Value = 0
            If (Me.TrackBarScale.Value <> 0) Then
                Me._suppressSliderValueChangedScale = True
            End If
            Me.TrackBarScale.Value = 0
            Me._totalScaleValue = 0
            Me._zeroScaleWidth = Me._plotRangeToX - Me._plotRangeFromX
            If (Me._plotRangeFromY < 0) Then
                If (Me._plotRangeToY < 0) Then
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
                Else
                    Me._zeroScaleHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
                End If
            Else
                Me._zeroScaleHeight = Me._plotRangeToY - Me._plotRangeFromY
            End If
            Me._zeroMidPointX = Me._plotRangeFromX + Me._zeroScaleWidth / 2
            Me._zeroMidPointY = Me._plotRangeFromY + Me._zeroScaleHeight / 2
            Me.TrackBarScale.Refresh()
            Me.TrackBarY.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same reset behaviour as the X zero button: without Ctrl the range pans back, with Ctrl only
    ''' the slider returns to 0.
    ''' </summary>
    Private Sub ButtonYZero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonYZero.Click
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            If Me.TrackBarY.Value <> 0 Then
                Me._suppressSliderValueChangedY = True
            End If
        End If
        Me.TrackBarY.Value = 0
    End Sub

    Private Sub TrackBarY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarY.ValueChanged
        ' One-shot suppression: only the position is recorded, so a reset made in code does not
        ' pan.
        If Me._suppressSliderValueChangedY Then
            Me._suppressSliderValueChangedY = False
            Me._lastSliderValueY = CType(Me.TrackBarY.Value, Integer)
            Return
        End If
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            Me._lastSliderValueY = CType(Me.TrackBarY.Value, Integer)
        Else
            ' Pans Y by one percent of the height per step. From -2..2, moving the slider by +5
            ' shifts both limits by 5 × 0.04 = 0.2, giving -1.8..2.2.
            Dim curVal As Long = Me.TrackBarY.Value
            Dim delta As Integer = CType(curVal - Me._lastSliderValueY, Integer)
            Dim change As Double = (Me._plotRangeToY - Me._plotRangeFromY) / 100
            If change < 0 Then change *= -1
            Dim newFrom As Double = Me._plotRangeFromY + (delta * change)
            Dim newTo As Double = Me._plotRangeToY + (delta * change)
            Me._plotRangeFromY = newFrom
            Me._plotRangeToY = newTo
            Dim zeroScale As Double = 0
            If newFrom < 0 Then
                If newTo < 0 Then
                    zeroScale = Math.Abs(newTo) - Math.Abs(newFrom)
                Else
                    zeroScale = Math.Abs(newTo) + Math.Abs(newFrom)
                End If
            Else
                zeroScale = newTo - newFrom
            End If
            ' Moves only the reference midpoint, so the next zoom is centred on the panned Y
            ' range.
            Me._zeroMidPointY = newFrom + zeroScale / 2
            Me._lastSliderValueY = curVal
            Me.TextBoxMinY.Text = newFrom.ToString
            Me.TextBoxMaxY.Text = newTo.ToString
            ' This pan announces the new range through PlotRangeChanged.
            Me.firePlotRangeChangedEvent()
        End If
    End Sub

    'Z-Achse
    Private Sub TextBoxMinZ_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMinZ.LostFocus
        ' Z counterpart of the minimum handlers. Only the Z pan slider is reset, because scaling
        ' covers X and Y only and keeps no Z reference.
        Dim result As Double = Me._plotRangeFromZ
        Dim oldVal As Double
        Try
            result = Double.Parse(Me.TextBoxMinZ.Text)
        Catch ex As Exception
            'do nothing, because value stays 
        End Try
        oldVal = Me._plotRangeFromZ
        If (oldVal <> result) Then
            Me._plotRangeFromZ = result
            If (Me._plotRangeFromZ >= Me._plotRangeToZ) Then
                ' Keeps the old Z width: from 0..100, typing 120 gives To = 120 + 100 = 220.
                Me._plotRangeToZ = Me._plotRangeFromZ + (Me._plotRangeToZ - oldVal)
                Me.TextBoxMaxZ.Text = "" & Me._plotRangeToZ
            End If
        End If
        Me.TextBoxMinZ.Text = "" & Me._plotRangeFromZ
        If (oldVal <> result) Then
            Me.firePlotRangeChangedEvent()
            If (Me.TrackBarZ.Value <> 0) Then
                Me._suppressSliderValueChangedZ = True
            End If
            Me.TrackBarZ.Value = 0
            Me.TrackBarZ.Refresh()
        End If
    End Sub

    Private Sub TextBoxMaxZ_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMaxZ.LostFocus
        ' A Z maximum is accepted only when it is strictly above the Z minimum; otherwise the
        ' stored value is written back into the box.
        Dim result As Double = Me._plotRangeToZ
        Dim oldVal As Double
        Try
            result = Double.Parse(Me.TextBoxMaxZ.Text)
        Catch ex As Exception
            'do nothing, because value stays 
        End Try
        oldVal = Me._plotRangeToZ
        If (oldVal <> result) Then
            If (result > Me._plotRangeFromZ) Then
                Me._plotRangeToZ = result
            End If
        End If
        Me.TextBoxMaxZ.Text = "" & Me._plotRangeToZ
        If (oldVal <> result) Then
            Me.firePlotRangeChangedEvent()
            If (Me.TrackBarZ.Value <> 0) Then
                Me._suppressSliderValueChangedZ = True
            End If
            Me.TrackBarZ.Value = 0
            Me.TrackBarZ.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Without Ctrl, the Z range pans back by the slider position; with Ctrl, only the slider is
    ''' reset.
    ''' </summary>
    Private Sub ButtonZZero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonZZero.Click
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            If Me.TrackBarZ.Value <> 0 Then
                Me._suppressSliderValueChangedZ = True
            End If
        End If
        Me.TrackBarZ.Value = 0
    End Sub

    Private Sub TrackBarZ_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarZ.ValueChanged
        ' One-shot suppression: only the position is recorded, so a reset made in code does not
        ' pan.
        If Me._suppressSliderValueChangedZ Then
            Me._suppressSliderValueChangedZ = False
            Me._lastSliderValueZ = CType(Me.TrackBarZ.Value, Integer)
            Return
        End If
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            Me._lastSliderValueZ = CType(Me.TrackBarZ.Value, Integer)
        Else
            ' Pans Z by one percent of its width per step. No midpoint is kept, because the zoom
            ' ignores Z.
            Dim curVal As Long = Me.TrackBarZ.Value
            Dim delta As Integer = CType(curVal - Me._lastSliderValueZ, Integer)
            Dim change As Double = (Me._plotRangeToZ - Me._plotRangeFromZ) / 100
            If change < 0 Then change *= -1
            Dim newFrom As Double = Me._plotRangeFromZ + (delta * change)
            Dim newTo As Double = Me._plotRangeToZ + (delta * change)
            Me._plotRangeFromZ = newFrom
            Me._plotRangeToZ = newTo
            Me._lastSliderValueZ = curVal
            Me.TextBoxMinZ.Text = newFrom.ToString
            Me.TextBoxMaxZ.Text = newTo.ToString
            Me.firePlotRangeChangedEvent()
        End If
    End Sub

    'Scale
    Public Function calculateLength(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        ' Returns the total length added or removed by delta zoom steps, each step being actualLen
        ' divided by scaleFactor. The sign of delta picks zoom in or out, and the result is a
        ' positive amount for a positive length; the caller applies the sign. A delta of 0 leaves
        ' the length unchanged.
        If delta = 0 Then
            Return 0
        ElseIf delta < 0 Then
            Return Me.calculateLengthZoomIn(delta, actualLen, scaleFactor)
        Else
            Return Me.calculateLengthZoomOut(delta, actualLen, scaleFactor)
        End If
    End Function

    ''' <summary>
    ''' Each step removes one scaleFactor-th of the length still remaining and recurses on what is
    ''' left, so n steps remove W × (1 - (1 - 1/f)^n). For W = 100, f = 100 and delta = -2 it
    ''' returns 1 + 0.99 = 1.99, leaving 98.01. The recursion depth equals |delta|.
    ''' </summary>
    Public Function calculateLengthZoomIn(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        If delta = 0 Then
            Return 0
        Else
            Dim len As Double = actualLen / scaleFactor
            If delta = -1 Then
                Return len
            Else
                Return len + Me.calculateLengthZoomIn(delta + 1, actualLen - len, scaleFactor)
            End If
        End If
    End Function

    ''' <summary>
    ''' Each step adds one scaleFactor-th of the length already grown, so n steps give W × (1 +
    ''' 1/f)^n in total. For W = 100, f = 100 and delta = 2 it returns 1 + 1.01 = 2.01, giving
    ''' 102.01.
    ''' </summary>
    Public Function calculateLengthZoomOut(ByVal delta As Integer, ByVal actualLen As Double, ByVal scaleFactor As Double) As Double
        If delta = 0 Then
            Return 0
        Else
            Dim len As Double = actualLen / scaleFactor
            If delta = 1 Then
                Return len
            Else
                Return len + Me.calculateLengthZoomOut(delta - 1, actualLen + len, scaleFactor)
            End If
        End If
    End Function

    Private Sub TrackBarScale_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBarScale.ValueChanged
        ' One-shot suppression: the position is recorded without zooming, so resets made in code
        ' keep the range.
        If Me._suppressSliderValueChangedScale Then
            Me._suppressSliderValueChangedScale = False
            Me._lastSliderValueScale = CType(Me.TrackBarScale.Value, Integer)
            Return
        End If
        ' With Ctrl held, the slider moves without zooming and the move is not added to the total.
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            Me._lastSliderValueScale = CType(Me.TrackBarScale.Value, Integer)
        Else
            Dim curVal As Long = Me.TrackBarScale.Value
            Dim delta As Integer = CType(curVal - Me._lastSliderValueScale, Integer)
            ' The delta is added to the running total. The zoom uses the whole total against the
            ' fixed reference rectangle, and changeHelp carries its sign so that the positive
            ' amount from calculateLength is subtracted when zooming in.
            Me._totalScaleValue += delta
            Dim change As Integer = Me._totalScaleValue
            Dim changeHelp As Integer = 1
            If Me._totalScaleValue < 0 Then changeHelp = -1


            ' A factor of 100 makes each slider step change the size by one percent, compounding.
            Dim scaleFactor As Double = 10 * 10

            Dim zerWidth As Double = 0
            Dim zerHeight As Double = 0
            If Me._plotRangeFromX < 0 Then
                If Me._plotRangeToX < 0 Then
                    zerWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
                Else
                    zerWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
                End If
            Else
                zerWidth = Me._plotRangeToX - Me._plotRangeFromX
            End If
            If Me._plotRangeFromY < 0 Then
                If Me._plotRangeToY < 0 Then
                    zerHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
                Else
                    zerHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
                End If
            Else
                zerHeight = Me._plotRangeToY - Me._plotRangeFromY
            End If

            ' The new X limits are centred on the reference midpoint, with a width equal to the
            ' reference width plus or minus the compounded change. For a reference of 0..100 and a
            ' total of +2, the width is 102.01 and the range is -1.005..101.005; for -2 it is
            ' 98.01 and 0.995..99.005.
            Dim newFrom As Double = Me._zeroMidPointX - (Me._zeroScaleWidth + changeHelp * Me.calculateLength(change, Me._zeroScaleWidth, scaleFactor)) / 2
            Dim newTo As Double = Me._zeroMidPointX + (Me._zeroScaleWidth + changeHelp * Me.calculateLength(change, Me._zeroScaleWidth, scaleFactor)) / 2

            ' Same for Y, using the reference height. For -2..2 and a total of +2, the height is
            ' 4.0804 and the range is -2.0402..2.0402.
            Dim newFromY As Double = Me._zeroMidPointY - (Me._zeroScaleHeight + changeHelp * Me.calculateLength(change, Me._zeroScaleHeight, scaleFactor)) / 2
            Dim newToY As Double = Me._zeroMidPointY + (Me._zeroScaleHeight + changeHelp * Me.calculateLength(change, Me._zeroScaleHeight, scaleFactor)) / 2

            Dim diff As Double = CType(0, Double)

            newTo += diff
            ' If a limit pair has collapsed or reversed, the maximum is forced just above the
            ' minimum so that both ranges stay ascending.
            If newFrom >= newTo Then
                newTo = newFrom + 0.00000000001
            End If
            If newFromY >= newToY Then
                newToY = newFromY + 0.00000000001
            End If

            Me._plotRangeFromX = newFrom
            Me._plotRangeToX = newTo
            Me._plotRangeFromY = newFromY
            Me._plotRangeToY = newToY


            ' Records the slider position, writes all four limits back to the text boxes and
            ' announces the change.
            Me._lastSliderValueScale = curVal
            Me.TextBoxMinX.Text = Me._plotRangeFromX.ToString
            Me.TextBoxMaxX.Text = Me._plotRangeToX.ToString
            Me.TextBoxMinY.Text = Me._plotRangeFromY.ToString
            Me.TextBoxMaxY.Text = Me._plotRangeToY.ToString
            Me.firePlotRangeChangedEvent()
        End If
    End Sub

    ''' <summary>
    ''' Without Ctrl, resetting the slider feeds minus its position into the total; if no Ctrl moves
    ''' happened, the total returns to 0 and X and Y return to the reference rectangle. With Ctrl,
    ''' the slider resets while the total and the ranges stay.
    ''' </summary>
    Private Sub ButtonZeroScale_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonZeroScale.Click
        If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control Then
            If Me.TrackBarScale.Value <> 0 Then
                Me._suppressSliderValueChangedScale = True
            End If
        End If
        Me.TrackBarScale.Value = 0
    End Sub

    ''' <summary>
    ''' The setter also gives the link to MathPictureBox1, whose Link setMathCommand checks before
    ''' building anything.
    ''' </summary>
    Public Property KernelLink() As Wolfram.NETLink.IKernelLink
        Get
            Return Me._kernelLink
        End Get
        Set(ByVal value As Wolfram.NETLink.IKernelLink)
            Me._kernelLink = value
            Me.MathPictureBox1.Link = value
        End Set
    End Property

    Public Property PackageName() As String
        Get
            Return Me._packageName
        End Get
        Set(ByVal value As String)
            Me._packageName = value
        End Set
    End Property

    ''' <summary>
    ''' setMathCommand overwrites this from APP_DIRECTORY with forward slashes on each call, so a
    ''' value set here lasts only until then.
    ''' </summary>
    Public Property PackagePath() As String
        Get
            Return Me._packagePath
        End Get
        Set(ByVal value As String)
            Me._packagePath = value
        End Set
    End Property

    ''' <summary>
    ''' Read by PlotPrefix and PlotSuffix. setMathCommand may reassign it from its display argument.
    ''' </summary>
    Public Property DiagramType() As RootLocusType
        Get
            Return Me._rootLocusType
        End Get
        Set(ByVal value As RootLocusType)
            Me._rootLocusType = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a Mathematica iterator over Omega spanning the X range, with dots as decimal
    ''' separators; the defaults give "{Omega,0,100}".
    ''' </summary>
    Public Overridable Function ValueRange() As String
        Dim help As String
        help = "Omega"
        Dim range As String
        range = "{"
        range &= help
        range &= "," & Me._plotRangeFromX.ToString.Replace(",", ".")
        range &= "," & Me._plotRangeToX.ToString.Replace(",", ".") & "}"
        Return range
    End Function

    ''' <summary>
    ''' Entry point for drawing. It stores the function, picks the diagram type from display, and
    ''' assigns MathPictureBox1.MathCommand a command that loads the package and calls the plot
    ''' function with the current ranges and control size.
    ''' </summary>
    Public Overridable Sub setMathCommand(ByVal funcStr As String, ByVal funcStyle As FunctionStyle, Optional ByVal display As String = Nothing)
        ' Stored before the link check, so the values are kept even when no command can be built
        ' yet.
        Me._funcStr = funcStr
        Me._funcStyle = funcStyle
        If Me.MathPictureBox1.Link Is Nothing Then
            Return
        End If
        ' No display argument selects the normal plot. Equals compares case-sensitively, and a
        ' string matching none of the five names leaves the current DiagramType unchanged.
        If display Is Nothing Then
            Me.DiagramType = RootLocusType.NORMAL
        ElseIf display.Equals("normal") Then
            Me.DiagramType = RootLocusType.NORMAL
        ElseIf display.Equals("amplitude3D") Then
            Me.DiagramType = RootLocusType.AMPLITUDE3D
        ElseIf display.Equals("phase3D") Then
            Me.DiagramType = RootLocusType.PHASE3D
        ElseIf display.Equals("contourAmplitude") Then
            Me.DiagramType = RootLocusType.CONTOURAMPLITUDE
        ElseIf display.Equals("contourPhase") Then
            Me.DiagramType = RootLocusType.CONTOURPHASE
        End If

        'Anweisung an den Kernel
        Dim cmd As String = ""


        ' Backslashes in a Mathematica string literal start escape sequences, so the Windows path
        ' is written with forward slashes: C:\App becomes C:/App.
        Me.PackagePath = Me.props.getPropertyString("APP_DIRECTORY").Replace("\", "/")
        ' Every branch emits the same Get line that loads the package from that path, followed by
        ' a line break and the plot call, for example Get["Regelungstechnik.m",Path->{"C:/App"}]
        ' then RootLocusPlot[func,s,k,step,limit,PlotRange->...]. A type outside the five leaves
        ' cmd empty.
        If Me.DiagramType = RootLocusType.NORMAL Then
            cmd = "Get[" & """" & Me.PackageName & """" & ",Path->{" & """" & Me.PackagePath & """" & "}]" & vbCrLf
            cmd = cmd & Me.PlotPrefix() & Me.PlotSuffix(funcStr, funcStyle)
        ElseIf Me.DiagramType = RootLocusType.AMPLITUDE3D Then
            cmd = "Get[" & """" & Me.PackageName & """" & ",Path->{" & """" & Me.PackagePath & """" & "}]" & vbCrLf
            cmd = cmd & Me.PlotPrefix() & Me.PlotSuffix(funcStr, funcStyle)
        ElseIf Me.DiagramType = RootLocusType.PHASE3D Then
            cmd = "Get[" & """" & Me.PackageName & """" & ",Path->{" & """" & Me.PackagePath & """" & "}]" & vbCrLf
            cmd = cmd & Me.PlotPrefix() & Me.PlotSuffix(funcStr, funcStyle)
        ElseIf Me.DiagramType = RootLocusType.CONTOURAMPLITUDE Then
            cmd = "Get[" & """" & Me.PackageName & """" & ",Path->{" & """" & Me.PackagePath & """" & "}]" & vbCrLf
            cmd = cmd & Me.PlotPrefix() & Me.PlotSuffix(funcStr, funcStyle)
        ElseIf Me.DiagramType = RootLocusType.CONTOURPHASE Then
            cmd = "Get[" & """" & Me.PackageName & """" & ",Path->{" & """" & Me.PackagePath & """" & "}]" & vbCrLf
            cmd = cmd & Me.PlotPrefix() & Me.PlotSuffix(funcStr, funcStyle)
        End If

        If Me._debug Then Console.Out.WriteLine(cmd)

        With Me.MathPictureBox1
            .MathCommand = cmd
        End With

    End Sub

    ''' <summary>
    ''' Opens the plot call whose closing bracket PlotSuffix writes. Both read DiagramType, so the
    ''' pair matches as long as the type is not changed between the two calls.
    ''' </summary>
    Public Overridable Function PlotPrefix() As String
        If Me.DiagramType = RootLocusType.NORMAL Then
            Return "RootLocusPlot["
        ElseIf Me.DiagramType = RootLocusType.AMPLITUDE3D Then
            Return "RootLocusPlot3DAmplitude["
        ElseIf Me.DiagramType = RootLocusType.PHASE3D Then
            Return "RootLocusPlot3DPhase["
        ElseIf Me.DiagramType = RootLocusType.CONTOURAMPLITUDE Then
            Return "RootLocusPlotContourAmplitude["
        ElseIf Me.DiagramType = RootLocusType.CONTOURPHASE Then
            Return "RootLocusPlotContourPhase["
        Else    'nur zur Sicherheit, albern
            Return "Plot[{"
        End If
    End Function

    ''' <summary>
    ''' Dispatches to the builder for the current diagram type. Each builder appends the remaining
    ''' arguments and the closing bracket to the function text.
    ''' </summary>
    Public Overridable Function PlotSuffix(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        If Me.DiagramType = RootLocusType.NORMAL Then
            Return Me.PlotSuffixNormal(cmdStr, style)
        ElseIf Me.DiagramType = RootLocusType.AMPLITUDE3D Then
            Return Me.PlotSuffixAmplitude3D(cmdStr, style)
        ElseIf Me.DiagramType = RootLocusType.PHASE3D Then
            Return Me.PlotSuffixPhase3D(cmdStr, style)
        ElseIf Me.DiagramType = RootLocusType.CONTOURAMPLITUDE Then
            Return Me.PlotSuffixContourAmplitude(cmdStr, style)
        ElseIf Me.DiagramType = RootLocusType.CONTOURPHASE Then
            Return Me.PlotSuffixContourPhase(cmdStr, style)
        Else    'nur zur Sicherheit, albern
            Return "}]"
        End If
    End Function

    ''' <summary>
    ''' Writes the two-dimensional plot call's arguments: the function, a sampling step and a
    ''' recursion limit derived from range and pixel size, the PlotRange, frame and grid styling,
    ''' axis labels and the image size.
    ''' </summary>
    Public Overridable Function PlotSuffixNormal(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim funcStr As String
        Dim step_ As Double
        Dim MaxStrategyRecursions As Integer
        Dim rangeWidth As Double
        Dim rangeHeight As Double

        ' funcStr starts empty, so the first branch is always taken and funcStr simply becomes
        ' cmdStr.
        funcStr = ""
        If funcStr.Length = 0 Then
            funcStr = cmdStr
        Else
            funcStr = funcStr & "," & cmdStr
        End If

        ' The X width and Y height of the current range; for ranges starting at or above 0, each
        ' is To - From.
        rangeWidth = 0
        If Me._plotRangeFromX < 0 Then
            If Me._plotRangeToX < 0 Then
                rangeWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
            Else
                rangeWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
            End If
        Else
            rangeWidth = Me._plotRangeToX - Me._plotRangeFromX
        End If
        rangeHeight = 0
        If Me._plotRangeFromY < 0 Then
            If Me._plotRangeToY < 0 Then
                rangeHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
            Else
                rangeHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
            End If
        Else
            rangeHeight = Me._plotRangeToY - Me._plotRangeFromY
        End If

        ' The step is range units per half-pixel count, and the finer of X and Y wins. The
        ' recursion limit is 1.5 times the larger half-size. For a 400×300 control with X 0..100
        ' and Y -2..2: the X step is 0.5 and the Y step is 4/150 ≈ 0.02667, so Y wins; the limit
        ' is max(300, 225) = 300.
        step_ = rangeWidth / (Me.Width / 2)
        MaxStrategyRecursions = CType((Me.Width / 2) * 1.5, Integer)
        If rangeHeight / (Me.Height / 2) < rangeWidth / (Me.Width / 2) Then
            step_ = rangeHeight / (Me.Height / 2)
            If CType((Me.Height / 2) * 1.5, Integer) > MaxStrategyRecursions Then
                MaxStrategyRecursions = CType((Me.Height / 2) * 1.5, Integer)
            End If
        End If
        ' The recursion limit is clamped to 10..1000 before the resolution scaling.
        If MaxStrategyRecursions < 10 Then
            MaxStrategyRecursions = 10
        End If
        If MaxStrategyRecursions > 1000 Then
            MaxStrategyRecursions = 1000
        End If
        ' Lower resolutions coarsen the step and cut the limit. In the 300 example, NORMAL gives a
        ' step of about 0.1333 and a limit of 300/4 + 1 = 76, and VERYLOW gives about 0.6667 and
        ' 300/20 + 1 = 16. CType to Integer rounds to the nearest value, ties to even, rather than
        ' truncating.
        If Me.Resolution = ResolutionEnum.VERYLOW Then
            step_ *= 25
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 20, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.LOW Then
            step_ *= 10
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 8, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.NORMAL Then
            step_ *= 5
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 4, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.HIGH Then
            step_ *= 1
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 1, Integer)
        End If
        ' Positional arguments after the function: the variables s and k, then the step and the
        ' recursion limit. The step is written with a dot and without an exponent.
        funcStr = funcStr & ",s,k," & step_.ToString("0.############################", System.Globalization.CultureInfo.InvariantCulture)
        funcStr = funcStr & "," & MaxStrategyRecursions.ToString
        ' Uses the two-dimensional PlotRange, so Y becomes Automatic when that flag is set.
        funcStr = funcStr & "," & Me.PlotRange
        funcStr = funcStr & ",Frame -> True, Axes -> True, AxesStyle -> {{RGBColor[0, 0,0], AbsoluteThickness[2]}, {RGBColor[0, 0, 0], AbsoluteThickness[2]}}, GridLines -> Automatic"
        funcStr = funcStr & ",FrameLabel-> TraditionalForm /@ {\!\(Re[s]\), \!\(Im[s]\),"""",""""}"
        ' Renders at the control's current pixel size, so after a resize the plot matches the new
        ' size only once a new command is built.
        funcStr = funcStr & ",ImageSize->{" & Me.Width & "," & Me.Height & "}"
        funcStr = funcStr & "]"

        Return funcStr
    End Function

    ''' <summary>
    ''' Same step and limit derivation as the normal plot, but it passes the three-axis PlotRange3D
    ''' and labels three axes through AxesLabel, the third showing the amplitude.
    ''' </summary>
    Public Overridable Function PlotSuffixAmplitude3D(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim funcStr As String
        Dim step_ As Double
        Dim MaxStrategyRecursions As Integer
        Dim rangeWidth As Double
        Dim rangeHeight As Double

        funcStr = ""
        funcStr = cmdStr

        rangeWidth = 0
        If Me._plotRangeFromX < 0 Then
            If Me._plotRangeToX < 0 Then
                rangeWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
            Else
                rangeWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
            End If
        Else
            rangeWidth = Me._plotRangeToX - Me._plotRangeFromX
        End If
        rangeHeight = 0
        If Me._plotRangeFromY < 0 Then
            If Me._plotRangeToY < 0 Then
                rangeHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
            Else
                rangeHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
            End If
        Else
            rangeHeight = Me._plotRangeToY - Me._plotRangeFromY
        End If

        step_ = rangeWidth / (Me.Width / 2)
        MaxStrategyRecursions = CType((Me.Width / 2) * 1.5, Integer)
        If rangeHeight / (Me.Height / 2) < rangeWidth / (Me.Width / 2) Then
            step_ = rangeHeight / (Me.Height / 2)
            If CType((Me.Height / 2) * 1.5, Integer) > MaxStrategyRecursions Then
                MaxStrategyRecursions = CType((Me.Height / 2) * 1.5, Integer)
            End If
        End If
        If MaxStrategyRecursions < 10 Then
            MaxStrategyRecursions = 10
        End If
        If MaxStrategyRecursions > 1000 Then
            MaxStrategyRecursions = 1000
        End If
        If Me.Resolution = ResolutionEnum.VERYLOW Then
            step_ *= 25
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 20, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.LOW Then
            step_ *= 10
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 8, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.NORMAL Then
            step_ *= 5
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 4, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.HIGH Then
            step_ *= 1
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 1, Integer)
        End If
        funcStr = funcStr & ",s,k," & step_.ToString("0.############################", System.Globalization.CultureInfo.InvariantCulture)
        funcStr = funcStr & "," & MaxStrategyRecursions.ToString
        ' The Z limits from the Z text boxes and slider bound the third axis here.
        funcStr = funcStr & "," & Me.PlotRange3D
        funcStr = funcStr & ",AxesLabel-> TraditionalForm /@ {\!\(Re[s]\), \!\(Im[s]\),""\!\(Abs[F\+_\_0[s]]\)""}"
        funcStr = funcStr & ",ImageSize->{" & Me.Width & "," & Me.Height & "}"
        funcStr = funcStr & "]"

        Return funcStr
    End Function

    ''' <summary>
    ''' Identical to the amplitude builder except for the third axis label, which shows the phase.
    ''' </summary>
    Public Overridable Function PlotSuffixPhase3D(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim funcStr As String
        Dim step_ As Double
        Dim MaxStrategyRecursions As Integer
        Dim rangeWidth As Double
        Dim rangeHeight As Double

        funcStr = ""
        funcStr = cmdStr

        rangeWidth = 0
        If Me._plotRangeFromX < 0 Then
            If Me._plotRangeToX < 0 Then
                rangeWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
            Else
                rangeWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
            End If
        Else
            rangeWidth = Me._plotRangeToX - Me._plotRangeFromX
        End If
        rangeHeight = 0
        If Me._plotRangeFromY < 0 Then
            If Me._plotRangeToY < 0 Then
                rangeHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
            Else
                rangeHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
            End If
        Else
            rangeHeight = Me._plotRangeToY - Me._plotRangeFromY
        End If

        step_ = rangeWidth / (Me.Width / 2)
        MaxStrategyRecursions = CType((Me.Width / 2) * 1.5, Integer)
        If rangeHeight / (Me.Height / 2) < rangeWidth / (Me.Width / 2) Then
            step_ = rangeHeight / (Me.Height / 2)
            If CType((Me.Height / 2) * 1.5, Integer) > MaxStrategyRecursions Then
                MaxStrategyRecursions = CType((Me.Height / 2) * 1.5, Integer)
            End If
        End If
        If MaxStrategyRecursions < 10 Then
            MaxStrategyRecursions = 10
        End If
        If MaxStrategyRecursions > 1000 Then
            MaxStrategyRecursions = 1000
        End If
        If Me.Resolution = ResolutionEnum.VERYLOW Then
            step_ *= 25
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 20, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.LOW Then
            step_ *= 10
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 8, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.NORMAL Then
            step_ *= 5
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 4, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.HIGH Then
            step_ *= 1
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 1, Integer)
        End If
        funcStr = funcStr & ",s,k," & step_.ToString("0.############################", System.Globalization.CultureInfo.InvariantCulture)
        funcStr = funcStr & "," & MaxStrategyRecursions.ToString
        funcStr = funcStr & "," & Me.PlotRange3D
        funcStr = funcStr & ",AxesLabel-> TraditionalForm /@ {\!\(Re[s]\), \!\(Im[s]\),""\!\(Arg[F\+_\_0[s]]\)""}"
        funcStr = funcStr & ",ImageSize->{" & Me.Width & "," & Me.Height & "}"
        funcStr = funcStr & "]"

        Return funcStr
    End Function

    ''' <summary>
    ''' Uses the same derivation and passes PlotRange3D including Z, but labels only the two frame
    ''' axes as in the normal plot.
    ''' </summary>
    Public Overridable Function PlotSuffixContourAmplitude(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim funcStr As String
        Dim step_ As Double
        Dim MaxStrategyRecursions As Integer
        Dim rangeWidth As Double
        Dim rangeHeight As Double

        funcStr = ""
        funcStr = cmdStr

        rangeWidth = 0
        If Me._plotRangeFromX < 0 Then
            If Me._plotRangeToX < 0 Then
                rangeWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
            Else
                rangeWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
            End If
        Else
            rangeWidth = Me._plotRangeToX - Me._plotRangeFromX
        End If
        rangeHeight = 0
        If Me._plotRangeFromY < 0 Then
            If Me._plotRangeToY < 0 Then
                rangeHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
            Else
                rangeHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
            End If
        Else
            rangeHeight = Me._plotRangeToY - Me._plotRangeFromY
        End If

        step_ = rangeWidth / (Me.Width / 2)
        MaxStrategyRecursions = CType((Me.Width / 2) * 1.5, Integer)
        If rangeHeight / (Me.Height / 2) < rangeWidth / (Me.Width / 2) Then
            step_ = rangeHeight / (Me.Height / 2)
            If CType((Me.Height / 2) * 1.5, Integer) > MaxStrategyRecursions Then
                MaxStrategyRecursions = CType((Me.Height / 2) * 1.5, Integer)
            End If
        End If
        If MaxStrategyRecursions < 10 Then
            MaxStrategyRecursions = 10
        End If
        If MaxStrategyRecursions > 1000 Then
            MaxStrategyRecursions = 1000
        End If
        If Me.Resolution = ResolutionEnum.VERYLOW Then
            step_ *= 25
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 20, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.LOW Then
            step_ *= 10
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 8, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.NORMAL Then
            step_ *= 5
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 4, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.HIGH Then
            step_ *= 1
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 1, Integer)
        End If
        funcStr = funcStr & ",s,k," & step_.ToString("0.############################", System.Globalization.CultureInfo.InvariantCulture)
        funcStr = funcStr & "," & MaxStrategyRecursions.ToString
        funcStr = funcStr & "," & Me.PlotRange3D
        funcStr = funcStr & ",FrameLabel-> TraditionalForm /@ {\!\(Re[s]\), \!\(Im[s]\),"""",""""}"
        funcStr = funcStr & ",ImageSize->{" & Me.Width & "," & Me.Height & "}"
        funcStr = funcStr & "]"

        Return funcStr
    End Function

    ''' <summary>
    ''' Same arguments as the contour amplitude builder; the two differ only in the function
    ''' PlotPrefix opens.
    ''' </summary>
    Public Overridable Function PlotSuffixContourPhase(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim funcStr As String
        Dim step_ As Double
        Dim MaxStrategyRecursions As Integer
        Dim rangeWidth As Double
        Dim rangeHeight As Double

        funcStr = ""
        funcStr = cmdStr

        rangeWidth = 0
        If Me._plotRangeFromX < 0 Then
            If Me._plotRangeToX < 0 Then
                rangeWidth = Math.Abs(Me._plotRangeToX) - Math.Abs(Me._plotRangeFromX)
            Else
                rangeWidth = Math.Abs(Me._plotRangeToX) + Math.Abs(Me._plotRangeFromX)
            End If
        Else
            rangeWidth = Me._plotRangeToX - Me._plotRangeFromX
        End If
        rangeHeight = 0
        If Me._plotRangeFromY < 0 Then
            If Me._plotRangeToY < 0 Then
                rangeHeight = Math.Abs(Me._plotRangeToY) - Math.Abs(Me._plotRangeFromY)
            Else
                rangeHeight = Math.Abs(Me._plotRangeToY) + Math.Abs(Me._plotRangeFromY)
            End If
        Else
            rangeHeight = Me._plotRangeToY - Me._plotRangeFromY
        End If

        step_ = rangeWidth / (Me.Width / 2)
        MaxStrategyRecursions = CType((Me.Width / 2) * 1.5, Integer)
        If rangeHeight / (Me.Height / 2) < rangeWidth / (Me.Width / 2) Then
            step_ = rangeHeight / (Me.Height / 2)
            If CType((Me.Height / 2) * 1.5, Integer) > MaxStrategyRecursions Then
                MaxStrategyRecursions = CType((Me.Height / 2) * 1.5, Integer)
            End If
        End If
        If MaxStrategyRecursions < 10 Then
            MaxStrategyRecursions = 10
        End If
        If MaxStrategyRecursions > 1000 Then
            MaxStrategyRecursions = 1000
        End If
        If Me.Resolution = ResolutionEnum.VERYLOW Then
            step_ *= 25
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 20, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.LOW Then
            step_ *= 10
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 8, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.NORMAL Then
            step_ *= 5
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 4, Integer) + 1
        ElseIf Me.Resolution = ResolutionEnum.HIGH Then
            step_ *= 1
            MaxStrategyRecursions = CType(MaxStrategyRecursions / 1, Integer)
        End If
        funcStr = funcStr & ",s,k," & step_.ToString("0.############################", System.Globalization.CultureInfo.InvariantCulture)
        funcStr = funcStr & "," & MaxStrategyRecursions.ToString
        funcStr = funcStr & "," & Me.PlotRange3D
        funcStr = funcStr & ",FrameLabel-> TraditionalForm /@ {\!\(Re[s]\), \!\(Im[s]\),"""",""""}"
        funcStr = funcStr & ",ImageSize->{" & Me.Width & "," & Me.Height & "}"
        funcStr = funcStr & "]"

        Return funcStr
    End Function

    ''' <summary>
    ''' Changing the level updates the menu check marks and raises RefreshClicked; the suffix
    ''' builders read it on the next command.
    ''' </summary>
    Public Property Resolution() As ResolutionEnum
        Get
            Return Me._resolution
        End Get
        Set(ByVal Value As ResolutionEnum)
            Dim oldVal As ResolutionEnum = Me._resolution
            Me._resolution = Value
            ' Work happens only on an actual change, so choosing the current level again neither
            ' refreshes nor touches the menu.
            If oldVal <> Me._resolution Then
                ' Processes pending window messages, such as the closing menu, before the menu
                ' state changes and the refresh event runs.
                Application.DoEvents()
                ' All four items are cleared first and the matching one is checked, so exactly one
                ' level shows as selected.
                Me.C1CommandDisplayResolution0.Checked = False
                Me.C1CommandDisplayResolution1.Checked = False
                Me.C1CommandDisplayResolution2.Checked = False
                Me.C1CommandDisplayResolution3.Checked = False
                If Me._resolution = ResolutionEnum.VERYLOW Then
                    Me.C1CommandDisplayResolution0.Checked = True
                ElseIf Me._resolution = ResolutionEnum.LOW Then
                    Me.C1CommandDisplayResolution1.Checked = True
                ElseIf Me._resolution = ResolutionEnum.NORMAL Then
                    Me.C1CommandDisplayResolution2.Checked = True
                ElseIf Me._resolution = ResolutionEnum.HIGH Then
                    Me.C1CommandDisplayResolution3.Checked = True
                End If
                RaiseEvent RefreshClicked(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Private Sub C1CommandRefresh_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRefresh.Click
        ' Pending messages are processed first so the command's UI settles before subscribers
        ' start a redraw.
        Application.DoEvents()
        RaiseEvent RefreshClicked(Me, New System.EventArgs)
    End Sub

    Private Sub C1CommandAbort_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAbort.Click
        Application.DoEvents()
        RaiseEvent AbortClicked(Me, New System.EventArgs)
    End Sub

    Private Sub C1CommandYAxisAutomatic_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandYAxisAutomatic.Click
        Application.DoEvents()
        ' Flips automatic Y scaling, mirrors it in the button's pressed state and asks the host to
        ' redraw, since the PlotRange text changes.
        Me.PlotRangeYAutomatic = Not (Me.PlotRangeYAutomatic)
        Me.C1CommandYAxisAutomatic.Pressed = Me.PlotRangeYAutomatic
        RaiseEvent RefreshClicked(Me, New System.EventArgs)
    End Sub

    Private Sub C1CommandDisplayMode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1CommandDisplayMode.Popup
        Application.DoEvents()
        RaiseEvent DisplayModePopup(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Each resolution item just sets Resolution; the setter does the menu update and the refresh.
    ''' </summary>
    Private Sub C1CommandDisplayResolution0_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution0.Click
        Me.Resolution = ResolutionEnum.VERYLOW
    End Sub

    Private Sub C1CommandDisplayResolution1_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution1.Click
        Me.Resolution = ResolutionEnum.LOW
    End Sub

    Private Sub C1CommandDisplayResolution2_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution2.Click
        Me.Resolution = ResolutionEnum.NORMAL
    End Sub

    Private Sub C1CommandDisplayResolution3_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandDisplayResolution3.Click
        Me.Resolution = ResolutionEnum.HIGH
    End Sub

    Private Sub C1CommandSaveAsImage_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandSaveAsImage.Click
        Application.DoEvents()
        ' Does nothing until the picture box holds an image.
        If Not Me.MathPictureBox1.Image Is Nothing Then
            With Me.SaveFileDialog1
                .DefaultExt = "png"
                .Filter = "Portable Network Graphics (*.png)|*.png"
                ' The dialog starts in the configured working directory, which needs
                ' PrefProperties to be set.
                .InitialDirectory = Me.PrefProperties.getPropertyString("APP_WORKING_DIRECTORY")
            End With
            Dim res As DialogResult = Me.SaveFileDialog1.ShowDialog(Me)
            If res = DialogResult.OK Then
                Application.DoEvents()
                ' Writes PNG data whatever extension the user types, because the format is passed
                ' explicitly.
                Me.MathPictureBox1.Image.Save(Me.SaveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Png)
            End If
        End If
    End Sub

    Private Sub C1CommandReport_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandReport.Click
        ' Only raises the event; the report is produced by a subscriber.
        RaiseEvent ReportClicked(Me, New System.EventArgs)
    End Sub

    Private Sub C1CommandHelp_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandHelp.Click
        ' Only raises the event; help is shown by a subscriber.
        RaiseEvent HelpClicked(Me, New System.EventArgs)
    End Sub


End Class
