''' <summary>
''' Hosts a single PreviewContent, sizes it to the document's aspect ratio inside the control's
''' margins, sets its ScaleFactor to match and centers it horizontally one pixel below the top. The
''' Document property forwards to the content and, on an actual change, recalculates or resets that
''' layout; resizing the control repeats the fit. OnPaint draws a dark gray rectangle offset 5
''' pixels behind the content and a black border around the whole control.
''' </summary>
Public Class PreviewControl

    ''' <summary>
    ''' Created at field initialization, before the constructor body runs; createAll adds it with
    ''' zero size until a document is assigned.
    ''' </summary>
    Friend WithEvents content As PreviewContent = New PreviewContent(Me)
    Public Event DocumentChanged(ByVal sender As PreviewControl, ByVal e As EventArgs)

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.createAll()
    End Sub

    Public Sub createAll()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or _
             ControlStyles.DoubleBuffer Or _
             ControlStyles.UserPaint, True)
        With content
            .Size = New System.Drawing.Size(0, 0)
            .Location = New System.Drawing.Point(0, 0)
        End With
        Me.Controls.Add(content)
        Me.CenterContentOnControl()
    End Sub

    Friend Sub CenterContentOnControl()
        ' Only the horizontal offset is centered; Width 210 with content width 200 gives X 5.
        Dim dx As Integer = Me.Width - Me.content.Width
        Dim dy As Integer = Me.Height - Me.content.Height

        With Me.content
            .Location = New Point(dx / 2, 1)
        End With
    End Sub
    Friend Sub calculateContent()
        Dim w As Double
        Dim h As Double

        ' Fits by height first and falls back to width: for a 1000 by 500 document in a 300 by 200
        ' control, ratio 0.5 gives w = 193 / 0.5 = 386, wider than 290, so w = 290, h = 145 and
        ' the scale is 0.29. Document must be set and _maxWidth nonzero.
        Dim ratio As Double = Document._maxHeight / Document._maxWidth

        Dim scaleFact As Double = 1

        w = (Me.Height - 7) / ratio
        If w <= (Me.Width - 10) Then

            h = Me.Height - 7
            scaleFact = h / Document._maxHeight
        Else

            h = ratio * (Me.Width - 10)
            w = Me.Width - 10
            scaleFact = w / Document._maxWidth
        End If

        Me.content.Size = New System.Drawing.Size(w, h)

        Me.content.ScaleFactor = scaleFact


    End Sub

    Public Property Document() As GraphicDocument
        Get
            Document = content.Document
        End Get
        Set(ByVal Value As GraphicDocument)
            Dim privDoc As GraphicDocument = content.Document
            content.Document = Value
            ' The content has already raised its own DocumentChanged by now; this control's event
            ' and the relayout follow only for a different instance.
            If privDoc IsNot Value Then
                OnDocumentChanged(Me, New EventArgs)
                RaiseEvent DocumentChanged(Me, New EventArgs)
                If Value IsNot Nothing Then
                    Me.calculateContent()
                Else
                    With Me.content
                        .ScaleFactor = 1
                        .Size = New Size(0, 0)
                        .Location = New Point(0, 0)
                    End With
                End If
                Me.CenterContentOnControl()
            End If

        End Set
    End Property

    Public Overridable Sub OnDocumentChanged(ByVal sender As PreviewControl, ByVal e As EventArgs)

    End Sub

    Private Sub PreviewControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' calculateContent reads Document, so resizing without one is skipped.
        If Document Is Nothing Then Exit Sub
        Me.calculateContent()
        Me.CenterContentOnControl()
        Refresh()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        With e.Graphics
            Dim r As Rectangle = content.Bounds
            r.X += 5
            r.Y += 5

            'Fläche
            .FillRectangle(Brushes.DarkGray, r)

            'Rahmen - Full Size
            .DrawRectangle(Pens.Black, 0, 0, Me.Width - 1, Me.Height - 1)
        End With
    End Sub

    Private Sub content_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles content.LocationChanged
        Refresh()
    End Sub

    Private Sub content_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles content.Resize
        Refresh()
    End Sub
End Class
