''' <summary>
''' Draws an animated dashed selection frame using only the control's window region, which is a
''' one-pixel border intersected with a row of dashes. A timer shifts the dashes and rebuilds the
''' region every tick. Resizing rebuilds it too. The black BackColor shows through the region.
''' </summary>
Public Class SelectionRectangle
    Public originDelta As New Size(0, 0)
    Public mouseMoving As Boolean = False
    Public lineLength As Integer = 5
    Public offset As Integer = 0

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        createAll()

    End Sub

    Public Sub createAll()

        ' Every 50 ms the dashes shift one pixel.
        OffsetTimer.Interval = 50
        OffsetTimer.Start()


        ' Painting is left to the empty OnPaint, so nothing is drawn beyond what the region
        ' exposes.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)

        Me.BackColor = Color.Black
    End Sub

    Public Overloads Sub Dispose()
        OffsetTimer.Stop()
        MyBase.Dispose()
    End Sub


    Public Overridable Sub setRegion()
        Dim grPath As New Drawing2D.GraphicsPath()
        grPath.AddRectangle(New RectangleF(0, 0, Me.Width, Me.Height))
        ' With the path's default alternate fill, the inner rectangle cancels the outer one,
        ' leaving a one-pixel frame.
        grPath.AddRectangle(New RectangleF(1, 1, Me.Width - 2, Me.Height - 2))
        Dim reg1 As New Region(grPath)

        Dim grPath2 As New Drawing2D.GraphicsPath()
        Dim lineLengthX As Integer = lineLength
        Dim lineLengthY As Integer = lineLength
        Dim nX As Integer = CInt(Me.Width / lineLengthX)
        Dim nY As Integer = CInt(Me.Height / lineLengthY)
        ' Example: a width of 100 with lineLength 5 gives nX=20 and hnX=10. Dashes then start
        ' every 10 pixels from -10+offset, which covers the whole edge for any offset.
        Dim hnX As Integer = CInt((nX + 1) / 2)
        Dim hnY As Integer = CInt((nY + 1) / 2)
        Dim i As Integer
        ' Starting at -1 fills the gap at the left end when the offset pushes the dashes right.
        For i = -1 To hnX
            grPath2.AddRectangle(New Rectangle(i * 2 * lineLengthX + offset, 0, lineLengthX, 1))
        Next
        For i = -1 To hnY
            ' Opposite edges use +offset and -offset, so the dashes appear to travel around the
            ' frame.
            grPath2.AddRectangle(New Rectangle(0, i * 2 * lineLengthY - offset, 1, lineLengthY))
        Next
        For i = -1 To hnY
            grPath2.AddRectangle(New Rectangle(Width - 1, i * 2 * lineLengthY + offset, 1, lineLengthY))
        Next

        For i = -1 To hnX
            grPath2.AddRectangle(New Rectangle(i * 2 * lineLengthX - offset, Height - 1, lineLengthX, 1))
        Next
        Dim reg2 As New Region(grPath2)
        Dim res As Region = reg1.Clone
        res.Intersect(reg2)
        Dim oldReg As Region = Me.Region
        Me.Region = res
        ' The replaced region is disposed only after the new one is assigned.
        If oldReg IsNot Nothing AndAlso oldReg IsNot res Then oldReg.Dispose()
        reg1.Dispose()
        reg2.Dispose()
        grPath.Dispose()
        grPath2.Dispose()
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

    End Sub
    Private Sub SelectionRect_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        setRegion()

    End Sub

    Private Sub OffsetTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OffsetTimer.Tick
        offset += 1
        ' The offset cycles through 0 to 2*lineLength-1, which is one full dash-and-gap period.
        offset = offset Mod (2 * lineLength)
        Me.setRegion()

    End Sub
End Class
