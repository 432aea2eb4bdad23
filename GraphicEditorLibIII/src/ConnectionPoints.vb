' Provides round versions of the editor's selection, path and connection handles; each class keeps
' its base type's behaviour and replaces only the shape and the drawing. OnDrawRegion adds an
' ellipse spanning the handle's own bounds, OnPaint fills that same ellipse on screen and OnPrint
' renders it into a C1PrintDocument, so the hit shape, the screen dot and the printed dot share
' one rectangle. Each paint and print method picks its colour in the same order: hover, then
' selected, then the normal fore colour. clone builds a new instance on the same document and
' passes it to CloneDataImpl.
Imports System.Drawing.Drawing2D
Imports C1.C1PrintDocument

Public Class RoundSelectionPoint
    Inherits SelectionPoint
    Public Sub New()
        MyBase.New()

    End Sub
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        ' Only the constructors that take a document apply the colour scheme; the parameterless
        ' one leaves the colours to the base class.
        createAll()

    End Sub
    Public Sub New(ByVal doc As GraphicDocument, ByVal resizeDirection As ResizeDirection, ByVal resizeTarget As GraphicElement)
        MyBase.New(doc, resizeDirection, resizeTarget)
        createAll()

    End Sub
    ''' <summary>
    ''' Normal and selected colours are both light green, so selection does not change the dot's
    ''' look and only hover turns it red.
    ''' </summary>
    Private Sub createAll()
        Me.ForeColor = Color.LightGreen
        Me.SelectedForeColor = Color.LightGreen
        Me.HoverForeColor = Color.Red

    End Sub


    Public Overrides Sub Dispose()

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Coordinates are local to the handle, from 0,0 to Width,Height, the same rectangle OnPaint
    ''' fills, so the clickable area matches the visible dot.
    ''' </summary>
    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        grPath.AddEllipse(0, 0, Me.Width, Me.Height)
    End Sub

    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim pColor As Color

        ' Hover wins over selection: a selected handle under the pointer is painted in
        ' HoverForeColor.
        If isMouseInside Then
            pColor = Me.HoverForeColor
        ElseIf Me.Selected Then
            pColor = Me.SelectedForeColor
        Else
            pColor = Me.ForeColor

        End If
        Using brush As New SolidBrush(pColor)
            g.fillEllipse(brush, 0, 0, Me.Width, Me.Height)
        End Using
    End Sub

    Public Overrides Sub OnPrint(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim pColor As Color


        If isMouseInside Then
            pColor = Me.HoverForeColor
        ElseIf Me.Selected Then
            pColor = Me.SelectedForeColor
        Else
            pColor = Me.ForeColor

        End If

        ' The handle's position is shifted into page space by subtracting the offsets, e.g. X 120
        ' with offsetX 20 prints at 100; the same colour is passed for outline and fill, with 0 as
        ' the line argument.
        doc.RenderDirectEllipse(Me.X - offsetX, Me.Y - offsetY, Me.Width, Me.Height, pColor, 0, pColor)
    End Sub

    ''' <summary>
    ''' The copy is built through the document constructor, so createAll has set its colours, and it
    ''' is stored in CloneHolder before CloneDataImpl is called with it.
    ''' </summary>
    Public Overrides Function clone() As Object
        Dim cln As New RoundSelectionPoint(Me.doc)

        Me.CloneHolder = cln
        Me.CloneDataImpl(cln)
        Return cln
    End Function

End Class
''' <summary>
''' Sets no colours itself, so painting and printing use whatever ForeColor, SelectedForeColor and
''' HoverForeColor the base class gives.
''' </summary>
Public Class RoundPathPoint
    Inherits PathPoint
    Public Sub New()
        MyBase.New()

    End Sub
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)

    End Sub


    Public Overrides Sub Dispose()

        MyBase.Dispose()
    End Sub

    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        grPath.addEllipse(New Rectangle(0, 0, Me.Width, Me.Height))
    End Sub

    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim pColor As Color

        If isMouseInside Then
            pColor = Me.HoverForeColor
        ElseIf Me.Selected Then
            pColor = Me.SelectedForeColor
        Else
            pColor = Me.ForeColor

        End If
        Using brush As New SolidBrush(pColor)
            g.fillEllipse(brush, 0, 0, Me.Width, Me.Height)
        End Using
    End Sub

    Public Overrides Sub OnPrint(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim pColor As Color


        If isMouseInside Then
            pColor = Me.HoverForeColor
        ElseIf Me.Selected Then
            pColor = Me.SelectedForeColor
        Else
            pColor = Me.ForeColor

        End If

        doc.RenderDirectEllipse(Me.X - offsetX, Me.Y - offsetY, Me.Width, Me.Height, pColor, 0, pColor)
    End Sub


    Public Overrides Function clone() As Object
        Dim cln As New RoundPathPoint(Me.doc)

        Me.CloneHolder = cln
        Me.CloneDataImpl(cln)
        Return cln
    End Function
End Class

Public Class RoundConnectionPoint
    Inherits ConnectionPoint
    Public Sub New()
        MyBase.New()

    End Sub
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()

    End Sub
    Public Sub New(ByVal doc As GraphicDocument, ByVal resizeDirection As ResizeDirection, ByVal resizeTarget As GraphicElement)
        MyBase.New(doc, resizeDirection, resizeTarget)
        createAll()

    End Sub
    Private Sub createAll()
        Me.ForeColor = Color.LightGreen
        Me.SelectedForeColor = Color.LightGreen
        Me.HoverForeColor = Color.Red

    End Sub
    Public Overrides Sub Dispose()

        MyBase.Dispose()
    End Sub

    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)

        grPath.AddEllipse(0, 0, Me.Width, Me.Height)
    End Sub

    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim pColor As Color

        ' Dragging counts as hover on screen, so the handle keeps the hover colour for the whole
        ' drag, not only while the pointer is inside it.
        If isMouseInside OrElse isDragging Then
            pColor = Me.HoverForeColor
        ElseIf Me.Selected Then
            pColor = Me.SelectedForeColor
        Else
            pColor = Me.ForeColor

        End If
        Using brush As New SolidBrush(pColor)
            g.fillEllipse(brush, 0, 0, Me.Width, Me.Height)
        End Using
    End Sub


    Public Overrides Sub OnPrint(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim pColor As Color


        ' Printing tests only isMouseInside, so isDragging alone does not pick the hover colour
        ' here.
        If isMouseInside Then
            pColor = Me.HoverForeColor
        ElseIf Me.Selected Then
            pColor = Me.SelectedForeColor
        Else
            pColor = Me.ForeColor

        End If

        doc.RenderDirectEllipse(Me.X - offsetX, Me.Y - offsetY, Me.Width, Me.Height, pColor, 0, pColor)
    End Sub

    Public Overrides Function clone() As Object
        Dim cln As New RoundConnectionPoint(Me.doc)

        Me.CloneHolder = cln
        Me.CloneDataImpl(cln)

        Return cln
    End Function
End Class
