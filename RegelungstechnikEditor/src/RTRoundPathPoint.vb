' A path point drawn white and shown yellow when selected or hovered. The owning document is
' refreshed on mouse enter and leave so the hover color appears and disappears. Clone makes a new
' point in the same document and copies its data through the base class.
Imports GraphicEditorLibIII

Public Class RTRoundPathPoint
    Inherits GraphicEditorLibIII.RoundPathPoint

    Public Sub New()
        MyBase.New()
        createAll()
    End Sub

    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

    Public Sub createAll()
        BackColor = System.Drawing.Color.White
        SelectedBackColor = System.Drawing.Color.Yellow
        HoverBackColor = System.Drawing.Color.Yellow
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub

    Private Sub RTRoundPathPoint_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseEnter
        ' A point that belongs to no document has nothing to refresh.
        If Document Is Nothing Then
            Exit Sub
        End If

        Document.Refresh()
    End Sub

    Private Sub RTRoundPathPoint_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseLeave
        If Document Is Nothing Then
            Exit Sub
        End If

        Document.Refresh()
    End Sub


    Public Overrides Function Clone() As Object
        Dim res As New RTRoundPathPoint(doc)
        ' CloneHolder is set to the new point before CloneDataImpl copies data into it.
        CloneHolder = res
        CloneDataImpl(res)
        Return res
    End Function

    Private Sub RTRoundPathPoint_OpeningContextMenu(ByVal sender As GraphicElement, ByVal cm As C1.Win.C1Command.C1ContextMenu, ByVal x As Integer, ByVal y As Integer) Handles Me.OpeningContextMenu
        Dim s As String = "Stützpunkt - " & sender.ID
    End Sub
End Class
