' Frames a single RTPreviewContent, sizes it to the document's aspect ratio inside the control,
' and centres it horizontally. Document is passed through to the content. Whenever the document
' changes or the control is resized, calculateContent sets the content's size and ScaleFactor and
' CenterContentOnControl then positions it. The control also holds the SelectedElement that the
' content sets on clicks, and paints a border plus an offset shadow behind the content.
Imports GraphicEditorLibIII

Public Class RTPreviewControl

    Friend WithEvents content As RTPreviewContent

    Public Sub New()
        ' The content is created first because its constructor needs this control as owner;
        ' createAll adds it to Controls afterwards.
        content = New RTPreviewContent(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        createAll()
    End Sub

    Public Sub createAll()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.DoubleBuffer, True)
        ' The content stays zero-sized at the origin until a document is assigned.
        content.Size = New System.Drawing.Size(0, 0)
        content.Location = New System.Drawing.Point(0, 0)
        Me.Controls.Add(content)
        CenterContentOnControl()
    End Sub

    Friend Sub CenterContentOnControl()
        Dim abstandX As Integer
        Dim abstandY As Integer

        ' Half the spare width goes on each side, while the top stays fixed at 1 pixel; for
        ' example, width 300 with content 280 gives X 10.
        abstandX = Me.Width - content.Width
        abstandY = Me.Height - content.Height
        content.Location = New Point(abstandX / 2, 1)
    End Sub

    Friend Sub calculateContent()
        Dim breite As Double
        Dim hoehe As Double
        Dim scale As Double
        Dim seitenverhaeltnis As Double

        ' The height-to-width ratio needs a document with a non-zero _maxWidth, so callers invoke
        ' this only once Document is set.
        seitenverhaeltnis = Document._maxHeight / Document._maxWidth
        scale = 1

        ' First tries filling the height, less a 7-pixel margin, with a 10-pixel horizontal
        ' margin. For a 400x300 control and a 1000x500 document the ratio is 0.5, giving width
        ' 586, which exceeds 390. The else branch therefore yields 390x195 at scale 0.39.
        breite = (Me.Height - 7) / seitenverhaeltnis
        If breite <= Me.Width - 10 Then
            ' Höhe kleiner als breite des Steuerelementes, Breite muss gesetzt werden 
            hoehe = Me.Height - 7
            scale = hoehe / Document._maxHeight
        Else
            hoehe = seitenverhaeltnis * (Me.Width - 10)
            breite = Me.Width - 10
            scale = breite / Document._maxWidth
        End If

        ' Size takes integers, so both doubles are rounded implicitly here.
        content.Size = New Size(breite, hoehe)
        content.ScaleFactor = scale
    End Sub

    Public Property Document() As GraphicDocument
        Get
            Document = content.Document
        End Get

        Set(ByVal Value As GraphicDocument)
            Dim old_doc As GraphicDocument

            old_doc = content.Document
            ' The content's setter rewires its event handlers, so it runs before the change check
            ' here.
            content.Document = Value
            If old_doc IsNot Value Then
                ' Dokument geändert
                ' Event auslösen
                OnDocumentChanged(Me, New System.EventArgs())
                RaiseEvent DocumentChanged(Me, New System.EventArgs())
                ' grössen neu berechnen
                If Not Value Is Nothing Then
                    ' mit GraphicDocument verknüpft
                    calculateContent()
                Else
                    ' grösse auf zero setzen
                    With content
                        .ScaleFactor = 1
                        .Size = New Size(0, 0)
                        .Location = New Point(0, 0)
                    End With
                End If
                ' Centering runs after sizing, so it uses the new content width.
                CenterContentOnControl()
            End If
        End Set
    End Property

    Public Overridable Sub OnDocumentChanged(ByVal sender As RTPreviewControl, ByVal e As System.EventArgs)

    End Sub

    Public Event DocumentChanged(ByVal sender As RTPreviewControl, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Because this field is Friend, code in the same assembly can write it directly and skip
    ''' SelectedElementChanged.
    ''' </summary>
    Friend _selectedElement As GraphicElement
    Public Property SelectedElement() As GraphicElement
        Get
            Return _selectedElement
        End Get

        Set(ByVal Value As GraphicElement)
            Dim old_element As GraphicElement

            old_element = _selectedElement
            _selectedElement = Value
            If old_element IsNot Value Then
                ' Event auslösen
                OnSelectedElementChanged(Me, New System.EventArgs())
                RaiseEvent SelectedElementChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Overridable Sub OnSelectedElementChanged(ByVal sender As RTPreviewControl, ByVal e As System.EventArgs)

    End Sub

    Public Event SelectedElementChanged(ByVal sender As RTPreviewControl, ByVal e As System.EventArgs)

    Private Sub PreviewControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Without a document the content keeps its zero size, so nothing is recalculated.
        If Document Is Nothing Then Exit Sub
        calculateContent()
        CenterContentOnControl()
        Refresh()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics
        Dim r As Rectangle

        g = e.Graphics
        ' Rechteck zeichnen
        r = content.Bounds
        ' The 5-pixel offset leaves the shadow visible only past the content's right and bottom
        ' edges, since the content covers the rest.
        r.X += 5
        r.Y += 5
        Using br As New SolidBrush(Color.DarkGray)
            g.FillRectangle(br, r)
        End Using
        Using p As New Pen(Color.Black)
            ' The width and height are reduced by one so the 1-pixel border lies inside the client
            ' area.
            g.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
        End Using
        ' Rest wird vom Content gezeichnet ;-)
    End Sub

    Private Sub content_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles content.LocationChanged
        ' The shadow is drawn from the content's bounds, so it is repainted whenever the content
        ' moves or resizes.
        Refresh()
    End Sub

    Private Sub content_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles content.Resize
        Refresh()
    End Sub
End Class
