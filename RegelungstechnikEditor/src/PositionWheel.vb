' Draws a thumb-wheel style control that the user drags to change a Long value, and raises
' ValueChanged when that value changes. OnPaint calls paintTicks, paintFrame and paintWheel in
' turn. Each one works out its geometry again from Width, Height, Orientation and TickStyle, and
' frameBounds and wheelBounds supply the rectangles they share. A mouse press stores the pointer
' coordinate along the orientation axis. Each later move turns the pixel distance since the
' previous event into a change of Value, clamped to TotalMinimum and TotalMaximum. Setting Value
' to a different number calls OnValueChanged, raises the event and repaints, so the grooves and
' the red marker follow the drag.
Imports System.Drawing.Drawing2D
Imports System.Windows

Public Class PositionWheel

    ' Fields
    Friend _value As Long
    Friend _minimum As Long
    Friend _maximum As Long
    ''' <summary>
    ''' Drag limits used by MouseMove. The fields are Long, but the constructor starts them at the
    ''' Int32 range.
    ''' </summary>
    Friend _totalMinimum As Long
    Friend _totalMaximum As Long
    Friend _smallChange As Long
    Friend _largeChange As Long
    ''' <summary>
    ''' Pixel spacing of the tick marks in paintTicks, counted from 10 pixels in.
    ''' </summary>
    Friend _tickFrequency As Long
    Friend _tickStyle As TickStyle
    Friend _orientation As Orientation

    ' Wheel Position Variables
    Friend isMoving As Boolean
    ''' <summary>
    ''' Pointer coordinate along the orientation axis at the previous mouse event: X when
    ''' horizontal, Y when vertical.
    ''' </summary>
    Friend _originPos As Int32

    Public Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    Public Event ValueChanged As ValueChangedEventHandler

    ''' <summary>
    ''' Die Members der Klasse werden hier initialisiert.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        _value = 0
        _minimum = 0
        _maximum = 100
        _totalMinimum = Int32.MinValue
        _totalMaximum = Int32.MaxValue
        _smallChange = 1
        _largeChange = 5
        _tickFrequency = 10
        _tickStyle = TickStyle.TopLeft
        _orientation = Orientation.Horizontal

        isMoving = False
        _originPos = 0

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu
        Me.createAll()
    End Sub

    ''' <summary>
    ''' Hier werden alle grafischen Element erstellt.
    ''' </summary>
    Public Sub createAll()
        Me.BackColor = Color.LightGray
        ' UserPaint together with AllPaintingInWmPaint and DoubleBuffer lets OnPaint draw
        ' everything into a buffer, so the synchronous Refresh on each value change does not
        ' flicker.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' Diese Funktion liefert die äußere Umrandung des Controls.
    ''' </summary>
    ''' <returns>Der äußere Rechteck zurückgibt.</returns>
    Public Function frameBounds() As Rectangle
        Dim r As New Rectangle(0, 0, Me.Width, Me.Height)

        ' Each side that carries ticks gives up a 7-pixel band, and paintTicks draws its marks 2
        ' to 5 pixels from that edge. Example: horizontal, Height 40, TickStyle Both gives Y = 7
        ' and Height = 40 - 7 - 7 = 26.
        If Orientation = Orientation.Horizontal Then
            If TickStyle = Forms.TickStyle.Both Or TickStyle = Forms.TickStyle.TopLeft Then
                r.Y = 7
                r.Height -= 7
            End If
            If TickStyle = Forms.TickStyle.Both Or TickStyle = Forms.TickStyle.BottomRight Then
                r.Height -= 7
            End If
        Else
            If TickStyle = Forms.TickStyle.Both Or TickStyle = Forms.TickStyle.TopLeft Then
                r.X = 7
                r.Width -= 7
            End If
            If TickStyle = Forms.TickStyle.Both Or TickStyle = Forms.TickStyle.BottomRight Then
                r.Width -= 7
            End If
        End If

        Return r
    End Function

    ''' <summary>
    ''' Diese Funktion liefert den Rechteck, in dem das Rad steckt.
    ''' </summary>
    ''' <returns>Der äußere Rechteck zurückgibt.</returns>
    Public Function wheelBounds() As Rectangle
        ' Shrinks the frame by 2 pixels on each side across the axis and by 10 pixels at each end
        ' along it, which leaves room for the 7-pixel gradient end pieces from paintFrame.
        ' Example: horizontal frame (0, 7, 100, 26) becomes (10, 9, 80, 22).
        Dim r As Rectangle = frameBounds()
        If Orientation = Orientation.Horizontal Then
            r.Y += 2
            r.Height -= 4
            r.X += 10
            r.Width -= 20
        Else
            r.X += 2
            r.Width -= 4
            r.Y += 10
            r.Height -= 20
        End If
        Return r
    End Function

    ''' <summary>
    ''' Diese Funktion malt die mögliche Ticks als kleine Striche.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overridable Sub paintTicks(ByVal e As PaintEventArgs)
        If TickStyle = Forms.TickStyle.None Then
            Exit Sub
        End If
        Dim g As Graphics = e.Graphics
        Using p As New Pen(Me.ForeColor)

        If TickStyle = Forms.TickStyle.Both Or TickStyle = Forms.TickStyle.TopLeft Then
            If Orientation = Orientation.Horizontal Then
                Dim lLimit, hLimit As Integer
                ' Ticks start 10 pixels in, the same inset wheelBounds uses along the axis, and
                ' repeat every TickFrequency pixels up to 10 pixels before the end. Example: Width
                ' 45, TickFrequency 10 gives hLimit 35 and marks at x = 10, 20, 30. A control 20
                ' pixels long or less gets no ticks.
                If Width <= 20 Then Exit Sub
                lLimit = 10
                hLimit = Width - 10
                For i As Integer = lLimit To hLimit
                    If (i - lLimit) Mod TickFrequency = 0 Then
                        g.DrawLine(p, i, 2, i, 5)
                    End If
                Next
            Else
                Dim lLimit, hLimit As Integer
                If Height <= 20 Then Exit Sub
                lLimit = 10
                hLimit = Height - 10
                For i As Integer = lLimit To hLimit
                    If (i - lLimit) Mod TickFrequency = 0 Then
                        g.DrawLine(p, 2, i, 5, i)
                    End If
                Next
            End If
        End If

        ' The bottom or right marks mirror the top or left ones against the opposite edge, inside
        ' the band that frameBounds leaves free there.
        If TickStyle = Forms.TickStyle.Both Or TickStyle = Forms.TickStyle.BottomRight Then
            If Orientation = Orientation.Horizontal Then
                Dim lLimit, hLimit As Integer
                If Width <= 20 Then Exit Sub
                lLimit = 10
                hLimit = Width - 10
                For i As Integer = lLimit To hLimit
                    If (i - lLimit) Mod TickFrequency = 0 Then
                        g.DrawLine(p, i, Height - 5, i, Height - 2)
                    End If
                Next
            Else
                Dim lLimit, hLimit As Integer
                If Height <= 20 Then Exit Sub
                lLimit = 10
                hLimit = Height - 10
                For i As Integer = lLimit To hLimit
                    If (i - lLimit) Mod TickFrequency = 0 Then
                        g.DrawLine(p, Width - 5, i, Width - 2, i)
                    End If
                Next
            End If
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Diese Funktion malt den Rahmen des Windrades.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overridable Sub paintFrame(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim frame As Rectangle = frameBounds()

        ' If the tick bands leave no positive frame, nothing is drawn.
        If frame.Width <= 0 OrElse frame.Height <= 0 Then Exit Sub

        Using frameBrush As New SolidBrush(Color.FromArgb(255, 45, 45, 45))
            g.FillRectangle(frameBrush, frame)
        End Using

        ' fancy stuff
        Dim b, c As LinearGradientBrush
        Dim sepL, sepR As Rectangle
        ' The horizontal frame gets gradient end pieces on the left and right, fading from
        ' BackColor to gray and back. Each gradient starts one pixel outside its rectangle, so the
        ' first pixel column is not painted with the wrapped end colour of the tiled gradient.
        If Orientation = Orientation.Horizontal Then
            sepL = New Rectangle(frame.X, frame.Y, frame.X + 7, frame.Height)
            sepR = New Rectangle(frame.X + frame.Width - 7, frame.Y, 7, frame.Height)
            b = New LinearGradientBrush(New Point(sepL.X - 1, sepL.Y), New Point(sepL.X + sepL.Width, sepL.Y), BackColor, Color.Gray)
            c = New LinearGradientBrush(New Point(sepR.X - 1, sepR.Y), New Point(sepR.X + sepR.Width, sepR.Y), Color.Gray, BackColor)
            g.FillRectangle(b, sepL)
            g.FillRectangle(c, sepR)
            b.Dispose()
            c.Dispose()
        Else
            ' The vertical layout does the same at the top and bottom, with the gradients running
            ' along Y.
            Dim sepT, sepB As Rectangle
            sepT = New Rectangle(frame.X, frame.Y, frame.Width, frame.Y + 7)
            sepB = New Rectangle(frame.X, frame.Y + frame.Height - 7, frame.Width, 7)
            Dim topBrush, bottomBrush As LinearGradientBrush
            topBrush = New LinearGradientBrush(New Point(sepT.X, sepT.Y - 1), New Point(sepT.X, sepT.Y + sepT.Height), BackColor, Color.Gray)
            bottomBrush = New LinearGradientBrush(New Point(sepB.X, sepB.Y - 1), New Point(sepB.X, sepB.Y + sepB.Height), Color.Gray, BackColor)
            g.FillRectangle(topBrush, sepT)
            g.FillRectangle(bottomBrush, sepB)
            topBrush.Dispose()
            bottomBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Diese Funktion malt das eigentliche Rad. Hier wird auch visuelle Animation benutzt.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overridable Sub paintWheel(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim wheel As Rectangle = wheelBounds()
        ' If the wheel is 3 pixels or less across either way, it is skipped.
        If wheel.Width <= 3 OrElse wheel.Height <= 3 Then Exit Sub

        Dim upperWheel, lowerWheel As Rectangle
        ' The wheel body is split at two thirds of its length. The first part runs from dark to
        ' light gray and the rest from light gray to gray. The first part is 2 pixels longer, so
        ' it overlaps the second. Example: width 90 gives CInt(30) = 30, an upper width of 62, and
        ' a lower part starting at X + 60 with width 30.
        If Orientation = Orientation.Horizontal Then
            upperWheel = New Rectangle(wheel.X, wheel.Y, 2 * CInt(wheel.Width / 3) + 2, wheel.Height)
            lowerWheel = New Rectangle(wheel.X + 2 * CInt(wheel.Width / 3), wheel.Y, wheel.Width - 2 * CInt(wheel.Width / 3), wheel.Height)
        Else
            upperWheel = New Rectangle(wheel.X, wheel.Y, wheel.Width, 2 * CInt(wheel.Height / 3) + 2)
            lowerWheel = New Rectangle(wheel.X, wheel.Y + 2 * CInt(wheel.Height / 3), wheel.Width, wheel.Height - 2 * CInt(wheel.Height / 3))
        End If

        Dim upperBrush, lowerBrush As LinearGradientBrush
        If Orientation = Orientation.Horizontal Then
            upperBrush = New LinearGradientBrush( _
             New Point(upperWheel.X - 1, upperWheel.Y), New Point(upperWheel.X + upperWheel.Width, upperWheel.Y), _
             Color.FromArgb(255, 50, 50, 50), Color.LightGray)
            lowerBrush = New LinearGradientBrush( _
             New Point(lowerWheel.X - 1, lowerWheel.Y), New Point(lowerWheel.X + lowerWheel.Width, lowerWheel.Y), _
             Color.LightGray, Color.Gray)
        Else
            upperBrush = New LinearGradientBrush( _
             New Point(upperWheel.X, upperWheel.Y - 1), New Point(upperWheel.X, upperWheel.Y + upperWheel.Height), _
             Color.FromArgb(255, 50, 50, 50), Color.LightGray)
            lowerBrush = New LinearGradientBrush( _
             New Point(lowerWheel.X, lowerWheel.Y - 1), New Point(lowerWheel.X, lowerWheel.Y + lowerWheel.Height), _
             Color.LightGray, Color.Gray)
        End If

        g.FillRectangle(upperBrush, upperWheel)
        g.FillRectangle(lowerBrush, lowerWheel)
        upperBrush.Dispose()
        lowerBrush.Dispose()

        ' Die Lage der Rillen hängt vom Wert ab
        Dim lines As Integer
        ' The grooves repeat every 4 pixels, and this phase shifts them by one pixel per unit of
        ' Value, so the wheel seems to roll while dragging. Mod keeps the sign of Value, hence
        ' adding 4: Value = -6 gives -6 Mod 4 = -2, so lines = 2.
        lines = CInt(((Value Mod 4) + 4) Mod 4)
        Dim p As New Pen(Color.DarkGray)

        If Orientation = Orientation.Horizontal Then
            ' mid is the same two-thirds split point used for the two gradient parts.
            Dim mid As Integer = CInt(wheel.Width / 3) * 2
            Dim a As Integer = 50
            Dim b As Integer = 175
            Dim c As Integer
            Dim i As Integer

            ' Every fourth pixel column, shifted by lines, gets a groove. Its shade climbs
            ' linearly from 50 at the start to 175 at mid and falls back to 50 at the far end.
            ' Example: width 90, mid 60; i = 30 gives 50 + CInt(62.5) = 112, and i = 75 gives 175
            ' - CInt(62.5) = 113.
            For i = 0 To wheel.Width
                If (i Mod 4) = lines Then
                    If i < mid Then
                        c = a + CInt((i * (b - a)) / mid)
                    Else
                        c = CInt(((i - mid) * (b - a)) / (wheel.Width - mid))
                        c = b - c
                    End If
                    p.Color = Color.FromArgb(255, c, c, c)
                    g.DrawLine(p, wheel.X + i, wheel.Y - 1, wheel.X + i, wheel.Y + wheel.Height)
                End If
            Next

            ' The red marker sits at Value modulo the wheel length, so it moves with the drag and
            ' wraps at the end. Mod keeps Value's sign, so negative values count back from the far
            ' end: width 90, Value -30 gives -30 Mod 90 = -30, so vcomp = 60.
            p.Color = Color.Red
            If Value >= 0 Then
                Dim vcomp As Integer = CInt(Value Mod wheel.Width)
                g.DrawLine(p, wheel.X + vcomp, wheel.Y, wheel.X + vcomp, wheel.Y + wheel.Height - 1)
            Else
                Dim vcomp As Integer = wheel.Width + CInt(Value Mod wheel.Width)
                g.DrawLine(p, wheel.X + vcomp, wheel.Y, wheel.X + vcomp, wheel.Y + wheel.Height - 1)
            End If
        Else
            ' The vertical layout repeats the groove and marker logic along Height, drawing
            ' horizontal lines.
            Dim mid As Integer = CInt(wheel.Height / 3) * 2
            Dim a As Integer = 50
            Dim b As Integer = 175
            Dim c As Integer
            Dim i As Integer

            For i = 0 To wheel.Height
                If (i Mod 4) = lines Then
                    If i < mid Then
                        c = a + CInt((i * (b - a)) / mid)
                    Else
                        c = CInt(((i - mid) * (b - a)) / (wheel.Height - mid))
                        c = b - c
                    End If
                    p.Color = Color.FromArgb(255, c, c, c)
                    g.DrawLine(p, wheel.X - 1, wheel.Y + i, wheel.X + wheel.Width, wheel.Y + i)
                End If
            Next

            p.Color = Color.Red
            If Value >= 0 Then
                Dim vcomp As Integer = CInt(Value Mod wheel.Height)
                g.DrawLine(p, wheel.X - 1, wheel.Y + vcomp, wheel.X + wheel.Width, wheel.Y + vcomp)
            Else
                Dim vcomp As Integer = wheel.Height + CInt(Value Mod wheel.Height)
                g.DrawLine(p, wheel.X - 1, wheel.Y + vcomp, wheel.X + wheel.Width, wheel.Y + vcomp)
            End If
        End If
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Die Funktion, in der alle Zeichenbefehle aufgerufen werden. 
    ''' </summary>
    ''' <param name="e">Ein PaintEventArgs Objekt, der für alle Zeichenfunktionen weiter gegeben 
    ''' wird.</param>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' Smoothing is off so the one-pixel grooves and ticks stay crisp instead of anti-aliased.
        g.SmoothingMode = SmoothingMode.None
        ' Ticks go first, then the frame, then the wheel. The frame covers only frameBounds, so
        ' the tick bands outside it stay visible.
        If TickStyle <> Forms.TickStyle.None Then paintTicks(e)
        paintFrame(e)
        paintWheel(e)
        g.Flush()
    End Sub

    ''' <summary>
    ''' Diese Funktion triggert den Refresh des Inhalts des Windrades. Dabei wird keine Kursorveränderung 
    ''' erwünscht. 
    ''' </summary>
    Public Sub valueRefresh()
        ' Refresh invalidates the control and repaints it at once, so the new state is on screen
        ' before this returns.
        Me.Refresh()
    End Sub

    Public Property Value() As Long
        Get
            Return Me._value
        End Get
        Set(ByVal Value As Long)
            ' Only a real change runs the hook, the event and the repaint, so assigning the same
            ' value has no visible effect. The overridable hook runs before subscribers are
            ' notified.
            Dim oldValue As Long
            oldValue = Me._value
            Me._value = Value

            If (Value <> oldValue) Then
                Me.OnValueChanged(Me, New EventArgs)
                RaiseEvent ValueChanged(Me, New EventArgs)
                ' Repaint
                Me.Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empty hook that derived controls can override. The Value setter calls it just before raising
    ''' ValueChanged.
    ''' </summary>
    Public Overridable Sub OnValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Public Property Minimum() As Long
        ' Ich brauche dieses Property nicht kümmern, da es nur den Sinn hat den minimalen Value zu 
        ' bestimmen. In unserem Fall ist das Intervall kontinuierlich, und der TotalMinimum und 
        ' TotalMaximum werden bestimmen, wie und wohin das Rad rollen kann. 
        Get
            Return Me._minimum
        End Get
        Set(ByVal Value As Long)
            Me._minimum = Value
        End Set
    End Property

    Public Property Maximum() As Long
        ' Das Gleiche gilt hier für den Value.
        Get
            Return Me._maximum
        End Get
        Set(ByVal Value As Long)
            Me._maximum = Value
        End Set
    End Property

    ''' <summary>
    ''' MouseMove clamps Value to this bound during a drag, but assigning Value directly is not
    ''' clamped.
    ''' </summary>
    Public Property TotalMinimum() As Long
        Get
            Return Me._totalMinimum
        End Get
        Set(ByVal Value As Long)
            Me._totalMinimum = Value
        End Set
    End Property

    ''' <summary>
    ''' Upper counterpart of TotalMinimum, applied the same way in MouseMove.
    ''' </summary>
    Public Property TotalMaximum() As Long
        Get
            Return Me._totalMaximum
        End Get
        Set(ByVal Value As Long)
            Me._totalMaximum = Value
        End Set
    End Property

    ''' <summary>
    ''' SmallChange and LargeChange are only stored; nothing in this class reads them.
    ''' </summary>
    Public Property SmallChange() As Long
        Get
            Return Me._smallChange
        End Get
        Set(ByVal Value As Long)
            Me._smallChange = Value
        End Set
    End Property

    Public Property LargeChange() As Long
        Get
            Return Me._largeChange
        End Get
        Set(ByVal Value As Long)
            Me._largeChange = Value
        End Set
    End Property


    ''' <summary>
    ''' paintTicks draws a mark where a position's offset Mod this value is zero, so it sets the
    ''' pixel gap between marks.
    ''' </summary>
    Public Property TickFrequency() As Long
        Get
            Return Me._tickFrequency
        End Get
        Set(ByVal Value As Long)
            Me._tickFrequency = Value

            Dim trackBar1 As TrackBar
            trackBar1 = New TrackBar()
        End Set
    End Property

    ''' <summary>
    ''' Changing TickStyle or Orientation only stores the value. The new layout appears at the next
    ''' repaint.
    ''' </summary>
    Public Property TickStyle() As TickStyle
        Get
            Return Me._tickStyle
        End Get
        Set(ByVal Value As TickStyle)
            Me._tickStyle = Value
        End Set
    End Property

    Public Property Orientation() As Orientation
        Get
            Return Me._orientation
        End Get
        Set(ByVal Value As Orientation)
            Me._orientation = Value
        End Set
    End Property

    ' Handlers
    Private Sub PositionWheel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Any mouse button starts a drag, and the press position becomes the reference for the
        ' first move.
        If Me.Orientation = Orientation.Horizontal Then
            _originPos = e.X
        Else
            _originPos = e.Y
        End If

        isMoving = True
    End Sub

    Private Sub PositionWheel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not isMoving Then Exit Sub
        Dim changeAmount As Long = 0
        ' Each move measures the distance from the previous event and then moves the reference to
        ' the current position. Value therefore changes by one per pixel dragged, rising to the
        ' right or downward.
        If Me.Orientation = Orientation.Horizontal Then
            changeAmount = e.X - _originPos
            _originPos = e.X
        Else
            changeAmount = e.Y - _originPos
            _originPos = e.Y
        End If

        ' A step that would pass a drag limit is cut so that it lands exactly on the limit.
        ' Example: Value 10, TotalMaximum 12, a 5-pixel move gives changeAmount 2 and Value 12.
        If changeAmount = 0 Then
            Exit Sub
        ElseIf changeAmount < 0 Then
            If (Value + changeAmount) < TotalMinimum Then
                changeAmount = TotalMinimum - Value
            End If
        Else
            If (Value + changeAmount) > TotalMaximum Then
                changeAmount = TotalMaximum - Value
            End If
        End If

        ' Goes through the Value setter, so the event and repaint happen for every nonzero step.
        Value += changeAmount
    End Sub

    Private Sub PositionWheel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If Me.Orientation = Orientation.Horizontal Then
        Else
        End If

        ' Clearing isMoving stops further moves from changing Value until the next press.
        _originPos = 0
        isMoving = False
    End Sub

    Private Sub PositionWheel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
    End Sub

    Private Sub PositionWheel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' All geometry is recomputed from the current size at paint time, so a resize only needs a
        ' repaint.
        Me.Refresh()
    End Sub

End Class
