''' <summary>
''' Draws a horizontal or vertical ruler next to a GraphicEditor, with ticks and labels that follow
''' the editor's scroll position, a marker at CursorPosition and a blank margin Offset pixels wide
''' before the scale starts. OnPaint picks one of four painters by Orientation and Unit, and each of
''' them returns early unless both Editor and Document are set. Assigning Document registers the
''' ruler on that document as HRulerControl or VRulerControl according to Orientation and clears
''' that slot on the previous document, so Orientation should be set first, for instance through the
''' orientation constructor. The document's LocationChanged and Resize events repaint the ruler, and
''' so does assigning Offset, ShowCursor, CursorPosition or Unit.
''' </summary>
Public Class RulerControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        createAll()
    End Sub

    Public Sub New(ByVal orientation As RulerOrientation)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Orientation = orientation
        createAll()
    End Sub
    Private Sub createAll()
        ' Double buffering with all painting in WM_PAINT and user painting avoids the flicker of a
        ' separate background erase before each repaint.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or _
            ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)

        Me.BackColor = System.Drawing.Color.White
        Me.ForeColor = System.Drawing.Color.Black

    End Sub
    Friend WithEvents _editor As GraphicEditor
    Public Property Editor() As GraphicEditor
        Get
            Return _editor
        End Get
        Set(ByVal Value As GraphicEditor)
            _editor = Value

        End Set
    End Property

    ''' <summary>
    ''' Width in pixels of the blank margin before the scale; ticks left of it are skipped and the
    ''' margin is cleared after drawing.
    ''' </summary>
    Friend _offset As Integer = 0
    Public Property Offset() As Integer
        Get
            Return _offset
        End Get
        Set(ByVal Value As Integer)
            _offset = Value
            Refresh()
        End Set
    End Property


    Friend _showCursor As Boolean = True
    Public Property ShowCursor() As Boolean
        Get
            Return _showCursor
        End Get
        Set(ByVal Value As Boolean)
            _showCursor = Value
            Refresh()
        End Set
    End Property


    ''' <summary>
    ''' Given in content coordinates and drawn at Offset + CursorPosition - scroll. The default -100
    ''' puts the marker and its triangle left of Offset when nothing is scrolled, where the margin
    ''' fill or the control edge hides them.
    ''' </summary>
    Friend _cursorPos As Integer = -100
    Public Property CursorPosition() As Integer
        Get
            Return _cursorPos
        End Get
        Set(ByVal Value As Integer)
            _cursorPos = Value
            Me.Refresh()
        End Set
    End Property


    Friend _unit As RulerUnits = RulerUnits.CM
    Public Property Unit() As RulerUnits
        Get
            Return _unit
        End Get
        Set(ByVal Value As RulerUnits)
            _unit = Value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents, so assigning a new document through the setter also moves the
    ''' LocationChanged and Resize handlers below to it.
    ''' </summary>
    Friend WithEvents doc As GraphicDocument

    Public Property Document() As GraphicDocument
        Get
            Return doc
        End Get
        Set(ByVal Value As GraphicDocument)
            Dim old As GraphicDocument = doc
            doc = Value
            ' Reassigning the same document does nothing further: no re-registration, no repaint
            ' and no DocumentChanged.
            If Not old Is Value Then
                If Not old Is Nothing Then
                    ' The slot depends on the current Orientation; changing Orientation later does
                    ' not move the ruler to the other slot.
                    If Orientation = RulerOrientation.HORIZONTAL Then
                        old.HRulerControl = Nothing
                    Else
                        old.VRulerControl = Nothing
                    End If
                End If
                If Not Value Is Nothing Then
                    If Orientation = RulerOrientation.HORIZONTAL Then
                        Value.HRulerControl = Me
                    Else
                        Value.VRulerControl = Me
                    End If
                End If
                updateRulerBounds()
                ' The overridable hook runs before external DocumentChanged handlers.
                OnDocumentChanged(Me, New System.EventArgs)
                RaiseEvent DocumentChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Event DocumentChanged(ByVal sender As RulerControl, ByVal e As System.EventArgs)

    Public Overridable Sub OnDocumentChanged(ByVal sender As RulerControl, ByVal e As System.EventArgs)

    End Sub


    Friend _orientation As RulerOrientation = RulerOrientation.HORIZONTAL

    Public Property Orientation() As RulerOrientation
        Get
            Return _orientation
        End Get
        Set(ByVal Value As RulerOrientation)
            ' Switches the painter used on the next paint, but neither repaints nor re-registers
            ' with the document.
            _orientation = Value
        End Set
    End Property


    ''' <summary>
    ''' Shared by the tick labels; textBrush also fills the cursor marker.
    ''' </summary>
    Friend textFont As New Font("Arial", 8)

    Friend textBrush As Brush = New SolidBrush(Color.Black)

    Protected Overridable Sub PaintHorizontalRulerPixel(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim i, tickCount, tickLength As Integer
        Dim g As Graphics = e.Graphics
        Dim pen1 As Pen = Pens.Black
        Dim minutese, hourse As Integer
        Dim showText As Boolean
        Dim strText As String
        Dim scrollPos, hp, textureWidth As Integer

        If Editor Is Nothing OrElse Document Is Nothing Then Return
        scrollPos = 0
        ' AutoScrollPosition is zero or negative when the editor is scrolled, so negating it gives
        ' the scrolled distance as a positive number, e.g. -237 becomes 237.
        scrollPos = scrollPos - Editor.AutoScrollPosition.X

        textureWidth = Editor.Width

        ' hp is how far the scroll lies past the last multiple of 10, so the first tick is drawn
        ' hp pixels left of Offset and every tick lands on a content coordinate that is a multiple
        ' of 10.
        hp = (scrollPos Mod 10)
        minutese = 0
        hourse = 0

        ' One tick per 10 pixels of editor width plus one, and the loop runs to tickCount
        ' inclusive, so the scale reaches past the right edge; e.g. width 800 gives tickCount 81
        ' and 82 passes.
        tickCount = CInt(textureWidth / 10) + 1
        tickLength = 10
        showText = False
        strText = ""
        For i = 0 To tickCount
            ' minutese holds the tick's content coordinate and hourse its screen position. With
            ' scrollPos 237 and Offset 20: hp is 7, i 0 gives 230 at x 13 (left of Offset,
            ' skipped), i 1 gives 240 at x 23, and i 7 gives 300 at x 83, a long tick labelled 3.
            minutese = (scrollPos - hp + i * 10)
            hourse = (Offset - hp + i * 10)
            ' Every 100 units gets a 10-pixel tick labelled with the coordinate divided by 100,
            ' every 50 a 7-pixel tick, and the remaining multiples of 10 a 4-pixel tick.
            If minutese Mod 100 = 0 Then
                tickLength = 10
                showText = True
                strText = CInt(minutese / 100).ToString
            ElseIf minutese Mod 50 = 0 Then
                tickLength = 7
                showText = False
            ElseIf minutese Mod 10 = 0 Then
                tickLength = 4
                showText = False
            End If
            ' Ticks that would fall inside the margin are skipped.
            If hourse >= Offset Then


                ' Ticks grow upward from the bottom edge, while labels are drawn at the top
                ' starting at the tick's x.
                g.DrawLine(pen1, hourse, Me.Height - tickLength, hourse, Me.Height)
                If showText Then
                    g.DrawString(strText, Me.textFont, Me.textBrush, hourse, 1)
                End If
            End If
        Next

        g.DrawLine(pen1, Me.Offset, Me.Height - 1, Me.Width, Me.Height - 1)

        If Me.ShowCursor Then
            ' Converts the content coordinate to screen space, e.g. Offset 20, CursorPosition 150
            ' and scrollPos 100 give x 70.
            hourse = Offset + CursorPosition - scrollPos

            g.DrawLine(pen1, hourse, 0, hourse, Me.Height)
            ' The marker is a triangle 10 pixels wide along the top edge with its tip 5 pixels
            ' down on the cursor line; the first point is repeated to close it.
            Dim p, p1, p2 As New Point
            p = New Point(hourse, 5)
            p1 = New Point(hourse + 5, 0)
            p2 = New Point(hourse - 5, 0)
            Dim myArray(3) As Point
            myArray(0) = p
            myArray(1) = p1
            myArray(2) = p2
            myArray(3) = p

            g.FillPolygon(Me.textBrush, myArray)

        End If
        ' Drawn last so that whatever spilled into the margin, such as the cursor line and marker,
        ' is covered; moving it earlier would leave those visible.
        Using backBrush As New SolidBrush(BackColor)
            g.FillRectangle(backBrush, 0, 0, Me.Offset, Me.Height)
        End Using


    End Sub
    ''' <summary>
    ''' Same scheme as the horizontal painter with the axes swapped: ticks grow leftward from the
    ''' right edge, labels start at x 1, and the margin is a band Offset pixels high at the top.
    ''' </summary>
    Protected Overridable Sub PaintVerticalRulerPixel(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim g As Graphics = e.Graphics
        Dim i, tickCount, tickLength As Integer
        Dim minutese, hourse As Integer
        Dim pen1 As Pen = Pens.Black

        Dim showText As Boolean
        Dim strText As String
        Dim scrollPos, hp, textureHeight As Integer


        If Editor Is Nothing OrElse Document Is Nothing Then Return
        scrollPos = 0
        scrollPos = scrollPos - Editor.AutoScrollPosition.Y
        textureHeight = Editor.Height


        hp = (scrollPos Mod 10)
        minutese = 0
        hourse = 0
        tickCount = CInt(textureHeight / 10) + 1
        tickLength = 10
        showText = False
        strText = ""
        For i = 0 To tickCount
            minutese = (scrollPos - hp + i * 10)
            hourse = (Offset - hp + i * 10)
            If minutese Mod 100 = 0 Then
                tickLength = 10
                showText = True
                strText = CInt(minutese / 100).ToString
            ElseIf minutese Mod 50 = 0 Then
                tickLength = 7
                showText = False
            ElseIf minutese Mod 10 = 0 Then
                tickLength = 4
                showText = False
            End If
            If hourse >= Offset Then

                g.DrawLine(pen1, Me.Width - tickLength, hourse, Me.Width, hourse)
                If showText Then
                    g.DrawString(strText, Me.textFont, Me.textBrush, 1, hourse)
                End If
            End If
        Next
        g.DrawLine(pen1, Me.Width - 1, Offset, Me.Width - 1, Me.Height)


        If ShowCursor Then
            hourse = Offset + CursorPosition - scrollPos


            g.DrawLine(pen1, 0, hourse, Me.Width, hourse)
            Dim p, p1, p2 As New Point
            p = New Point(5, hourse)
            p1 = New Point(0, hourse + 5)
            p2 = New Point(0, hourse - 5)
            Dim myArray(3) As Point
            myArray(0) = p
            myArray(1) = p1
            myArray(2) = p2
            myArray(3) = p

            g.FillPolygon(Me.textBrush, myArray)
        End If

        Using backBrush As New SolidBrush(BackColor)
            g.FillRectangle(backBrush, 0, 0, Me.Width, Me.Offset)
        End Using


    End Sub


    ''' <summary>
    ''' Same layout as the pixel painter, but labelled every 40 content pixels: multiples of 40 get
    ''' a long tick labelled with the coordinate divided by 40, multiples of 20 a medium tick, other
    ''' multiples of 10 a short one. E.g. 120 is labelled 3, while 100 (100 mod 40 = 20) gets a
    ''' medium tick.
    ''' </summary>
    Protected Overridable Sub PaintHorizontalRulerCm(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim i, tickCount, tickLength As Integer
        Dim g As Graphics = e.Graphics
        Dim pen1 As Pen = Pens.Black
        Dim minutese, hourse As Integer
        Dim showText As Boolean
        Dim strText As String
        Dim scrollPos, hp, textureWidth As Integer

        If Editor Is Nothing OrElse Document Is Nothing Then Return
        scrollPos = 0
        scrollPos = scrollPos - Editor.AutoScrollPosition.X

        textureWidth = Editor.Width

        hp = (scrollPos Mod 10)
        minutese = 0
        hourse = 0

        tickCount = CInt(textureWidth / 10) + 1
        tickLength = 10
        showText = False
        strText = ""
        For i = 0 To tickCount
            minutese = (scrollPos - hp + i * 10)
            hourse = (Offset - hp + i * 10)
            If Math.Abs(minutese Mod 40) = 0 Then
                tickLength = 10
                showText = True
                strText = CInt(minutese / 40).ToString
            ElseIf minutese Mod 20 = 0 Then
                tickLength = 7
                showText = False
            ElseIf minutese Mod 10 = 0 Then
                tickLength = 4
                showText = False
            Else
                showText = False
                tickLength = 0  'dont display

            End If
            If hourse >= Offset Then


                g.DrawLine(pen1, hourse, Me.Height - tickLength, hourse, Me.Height)
                If showText Then
                    g.DrawString(strText, Me.textFont, Me.textBrush, hourse, 1)
                End If
            End If
        Next

        g.DrawLine(pen1, Me.Offset, Me.Height - 1, Me.Width, Me.Height - 1)

        If Me.ShowCursor Then
            hourse = Offset + CursorPosition - scrollPos

            g.DrawLine(pen1, hourse, 0, hourse, Me.Height)
            Dim p, p1, p2 As New Point
            p = New Point(hourse, 5)
            p1 = New Point(hourse + 5, 0)
            p2 = New Point(hourse - 5, 0)
            Dim myArray(3) As Point
            myArray(0) = p
            myArray(1) = p1
            myArray(2) = p2
            myArray(3) = p

            g.FillPolygon(Me.textBrush, myArray)

        End If
        Using backBrush As New SolidBrush(BackColor)
            g.FillRectangle(backBrush, 0, 0, Offset, Me.Height)
        End Using

    End Sub
    ''' <summary>
    ''' Vertical counterpart of the 40-pixel scale, with the same tick rules as the horizontal
    ''' version.
    ''' </summary>
    Protected Overridable Sub PaintVerticalRulerCm(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim g As Graphics = e.Graphics
        Dim i, tickCount, tickLength As Integer
        Dim minutese, hourse As Integer
        Dim pen1 As Pen = Pens.Black

        Dim showText As Boolean
        Dim strText As String
        Dim scrollPos, hp, textureHeight As Integer


        If Editor Is Nothing OrElse Document Is Nothing Then Return
        scrollPos = 0
        scrollPos = scrollPos - Editor.AutoScrollPosition.Y
        textureHeight = Editor.Height


        hp = (scrollPos Mod 10)
        minutese = 0
        hourse = 0
        tickCount = CInt(textureHeight / 10) + 1
        tickLength = 10
        showText = False
        strText = ""
        For i = 0 To tickCount
            minutese = (scrollPos - hp + i * 10)
            hourse = (Offset - hp + i * 10)
            If minutese Mod 40 = 0 Then
                tickLength = 10
                showText = True
                strText = CInt(minutese / 40).ToString
            ElseIf minutese Mod 20 = 0 Then
                tickLength = 7
                showText = False
            ElseIf minutese Mod 10 = 0 Then
                tickLength = 4
                showText = False
            End If
            If hourse >= Offset Then

                g.DrawLine(pen1, Me.Width - tickLength, hourse, Me.Width, hourse)
                If showText Then
                    g.DrawString(strText, Me.textFont, Me.textBrush, 1, hourse)
                End If
            End If
        Next
        g.DrawLine(pen1, Me.Width - 1, Offset, Me.Width - 1, Me.Height)


        If ShowCursor Then
            hourse = Offset + CursorPosition - scrollPos


            g.DrawLine(pen1, 0, hourse, Me.Width, hourse)
            Dim p, p1, p2 As New Point
            p = New Point(5, hourse)
            p1 = New Point(0, hourse + 5)
            p2 = New Point(0, hourse - 5)
            Dim myArray(3) As Point
            myArray(0) = p
            myArray(1) = p1
            myArray(2) = p2
            myArray(3) = p

            g.FillPolygon(Me.textBrush, myArray)
        End If

        Using backBrush As New SolidBrush(BackColor)
            g.FillRectangle(backBrush, 0, 0, Me.Width, Me.Offset)
        End Using

    End Sub

    ''' <summary>
    ''' Units other than PIXEL and CM draw no scale. The base call comes after the ruler is drawn,
    ''' so Paint event handlers draw on top of it.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        If Me.Orientation = RulerOrientation.HORIZONTAL Then
            If Me.Unit = RulerUnits.PIXEL Then
                PaintHorizontalRulerPixel(e)
            ElseIf Me.Unit = RulerUnits.CM Then
                PaintHorizontalRulerCm(e)
            End If

        Else
            If Me.Unit = RulerUnits.PIXEL Then
                PaintVerticalRulerPixel(e)
            ElseIf Me.Unit = RulerUnits.CM Then
                PaintVerticalRulerCm(e)
            End If


        End If
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Draws a fixed scale that ignores scrolling, Editor and Document: it clears the whole
    ''' control, then places a tick every 10 pixels from Offset, long on every tenth tick, medium on
    ''' every fifth and short otherwise.
    ''' </summary>
    Protected Sub OnPaint2(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim g As Graphics = e.Graphics
        Dim pen1 As Pen = Pens.Black

        g.FillRectangle(New SolidBrush(BackColor), Me.ClientRectangle)

        If Orientation = RulerOrientation.HORIZONTAL Then
            Dim tickCount As Integer = CInt(Me.Width / 10) + 1
            Dim tickLength As Integer = 0
            For i As Integer = 0 To tickCount
                If i Mod 10 = 0 Then
                    tickLength = 10
                ElseIf i Mod 5 = 0 Then
                    tickLength = 7
                Else
                    tickLength = 4
                End If
                g.DrawLine(pen1, i * 10 + Offset, Me.Height - tickLength, i * 10 + Offset, Me.Height)

            Next
        Else
            Dim tickCount As Integer = CInt(Me.Height / 10) + 1
            Dim tickLength As Integer = 0
            For i As Integer = 0 To tickCount
                If i Mod 10 = 0 Then
                    tickLength = 10
                ElseIf i Mod 5 = 0 Then
                    tickLength = 7
                Else
                    tickLength = 4
                End If
                g.DrawLine(pen1, Me.Width - tickLength, i * 10 + Offset, Me.Width, i * 10 + Offset)

            Next
        End If
    End Sub
    ''' <summary>
    ''' Repaints only while a document is attached; with none it does nothing.
    ''' </summary>
    Public Overridable Sub updateRulerBounds()
        If Document Is Nothing Then Return
        Me.Refresh()


    End Sub

    Private Sub doc_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles doc.LocationChanged
        updateRulerBounds()
    End Sub

    Private Sub doc_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles doc.Resize
        updateRulerBounds()


    End Sub
End Class
