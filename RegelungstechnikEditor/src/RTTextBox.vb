''' <summary>
''' A free text on the diagram: a framed box with the text written inside, with eight resize
''' handles. The text is edited in the "Text" property.
''' </summary>
Public Class RTTextBox
    Inherits GraphicEditorLibIII.BaseElement

    ''' <summary>
    ''' Starts as "Text", but the base constructor runs before this initializer, so createProperties
    ''' sees no text yet.
    ''' </summary>
    Friend _text As String = "Text"
    ''' <summary>
    ''' Fed from _text in three places: createAll, the Text setter and postLoadingXML. Its
    ''' PropertyChanged event writes edits back into _text.
    ''' </summary>
    Friend WithEvents _entryText As PropertyMultiLineTextEntry

    Public Sub New()
        MyBase.New()
        createAll()
    End Sub

    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

    ''' <summary>
    ''' Both constructors call this after the base constructor, so these defaults replace anything
    ''' the base set. Selected and hover colours are the same, so a selected box and a hovered box
    ''' look alike.
    ''' </summary>
    Sub createAll()
        ForeColor = Color.Black
        SelectedForeColor = Color.Black
        HoverForeColor = Color.Black
        BackColor = Color.White
        SelectedBackColor = Color.Yellow
        HoverBackColor = Color.Yellow
        TextColor = Color.Black
        Size = New Size(120, 40)
        Resizable = True
        ' createProperties ran in the base constructor, before _text got its initial value.
        _entryText.Value = _text
    End Sub

    ''' <summary>
    ''' Adds the eight handles in the order TL, T, TR, L, R, BL, B, BR; placeSelectionPoints keeps
    ''' them on the frame.
    ''' </summary>
    Sub initializeComponents()
        For Each dir As ResizeDirection In New ResizeDirection() {ResizeDirection.TopLeft, ResizeDirection.Top, ResizeDirection.TopRight, ResizeDirection.Left, ResizeDirection.Right, ResizeDirection.BottomLeft, ResizeDirection.Bottom, ResizeDirection.BottomRight}
            Dim sp As New RoundSelectionPoint(Document, dir, Me)
            sp.Visible = True
            GraphicElements.Add(sp)
        Next
        placeSelectionPoints()
    End Sub

    Private Sub placeSelectionPoints()
        ' Resize can arrive before the eight handles exist. Until then this returns without
        ' placing anything.
        If GraphicElements.Count < 8 Then Exit Sub
        ' For the default 120 x 40 box, the x values are 0, 60 and 120 and the y values are 0, 20
        ' and 40. CInt rounds halves to even, so a width of 121 gives 60 for the middle handles.
        Dim xs As Integer() = {0, CInt(Width / 2), Width, 0, Width, 0, CInt(Width / 2), Width}
        Dim ys As Integer() = {0, 0, 0, CInt(Height / 2), CInt(Height / 2), Height, Height, Height}
        For i As Integer = 0 To 7
            ' Index i depends on the handles sitting in GraphicElements in the order
            ' initializeComponents adds them.
            GraphicElements(i).MidPoint = New Point(xs(i), ys(i))
        Next
    End Sub

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
            If _entryText IsNot Nothing Then _entryText.Value = _text
            If Document IsNot Nothing Then Document.Refresh()
        End Set
    End Property

    Public Property PropertyMultiLineTextEntryText() As PropertyMultiLineTextEntry
        Get
            Return _entryText
        End Get
        Set(ByVal Value As PropertyMultiLineTextEntry)
            _entryText = Value
        End Set
    End Property

    Overrides Sub createProperties()
        MyBase.createProperties()
        PropertyMultiLineTextEntryText = New PropertyMultiLineTextEntry(Nothing, "Text", _text)
        PropertyCategoryAllgemein.addElement(PropertyMultiLineTextEntryText)
    End Sub

    Private Sub _entryText_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryText.PropertyChanged
        ' Returns early when the entry reports the text already held. An unchanged value then
        ' causes no refresh and no dirty notice.
        If _text.Equals(CStr(e.newValue)) Then Exit Sub
        _text = CStr(e.newValue)
        If Document IsNot Nothing Then
            Document.Refresh()
            Document.fireDirtyChangePropertyChangedEvent("Text")
        End If
    End Sub

    Private Sub RTTextBox_Resize(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.Resize
        placeSelectionPoints()
    End Sub

    Private Sub RTTextBox_SelectedChanged(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.SelectedChanged
        For Each ele As GraphicElement In GraphicElements
            ele.Visible = Selected
        Next
        If Selected Then Document.ToFront(Me)
    End Sub

    Private Function textFont() As Font
        If Font Is Nothing Then Return SystemFonts.DefaultFont
        Return Font
    End Function

    Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim foreCol As Color = ForeColor
        Dim backCol As Color = BackColor
        ' Hover or dragging wins over selection, so a selected box under the mouse shows the hover
        ' colours.
        If (isMouseInside OrElse isDragging) Then
            foreCol = HoverForeColor
            backCol = HoverBackColor
        ElseIf (Selected) Then
            foreCol = SelectedForeColor
            backCol = SelectedBackColor
        End If
        e.Graphics.FillRectangle(New SolidBrush(backCol), New Rectangle(0, 0, Width, Height))
        e.Graphics.DrawRectangle(New Pen(foreCol, 1), New Rectangle(0, 0, Width, Height))
        ' The text is drawn inset by 2 on each side and wraps inside that rectangle. A 120 x 40
        ' box gives a 116 x 36 area at (2, 2).
        e.Graphics.DrawString(_text, textFont(), New SolidBrush(TextColor), New RectangleF(2, 2, Width - 4, Height - 4))
    End Sub

    Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        ' The hit region is the whole frame, so a click anywhere inside the box reaches it, not
        ' only on the text.
        grPath.AddRectangle(New Rectangle(0, 0, Width, Height))
    End Sub

    Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        ' Print coordinates are relative to the offset. X 300 with offsetX 100 prints at 200.
        Dim printX As Integer = Me.X - offsetX
        Dim printY As Integer = Me.Y - offsetY
        ' Printing always uses the plain colours, never the hover or selected ones.
        doc.RenderDirectRectangle(printX, printY, printX + Width, printY + Height, ForeColor, 1, BackColor)
        doc.RenderDirectText(printX + 2, printY + 2, _text, Width - 4, textFont(), TextColor, C1.C1PrintDocument.AlignHorzEnum.Left)
    End Sub

    Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)
        writer.WriteAttributeString("text", _text)
    End Sub

    Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        ' A missing "text" attribute keeps the current text.
        If Not reader.GetAttribute("text") Is Nothing Then _text = reader.GetAttribute("text")
    End Sub

    Overrides Sub postLoadingXML()
        ' loadXMLAttributes sets only the field, so the loaded text reaches the property entry
        ' only here.
        If _entryText IsNot Nothing Then _entryText.Value = _text
    End Sub

    Public Overrides Sub CloneDataImpl(ByVal master As GraphicEditorLibIII.GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim conv As RTTextBox = DirectCast(master, RTTextBox)
        ' master is the target here. Clone passes the new box, so the text flows from this box
        ' into the copy.
        conv._text = _text
        If conv._entryText IsNot Nothing Then conv._entryText.Value = _text
    End Sub

    Overrides Function Clone() As Object
        Dim ele As New RTTextBox(Document)
        ' CloneHolder is set before the data is copied into the new box.
        CloneHolder = ele
        Me.CloneDataImpl(ele)
        Return ele
    End Function

End Class
