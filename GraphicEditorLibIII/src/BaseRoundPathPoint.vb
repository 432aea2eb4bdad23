''' <summary>
''' Path point that adds no behaviour of its own to RoundPathPoint. Both constructors run createAll,
''' which only defers to the base createProperties. Clone builds a new instance on the same document
''' and records it in CloneHolder before CloneDataImpl copies this element's state into it.
''' </summary>
Public Class BaseRoundPathPoint
    Inherits RoundPathPoint
#Region "BaseRoundPathPoint(GraphicDocument)"
    Public Sub New()
        MyBase.New()
        createAll()
    End Sub
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

#End Region 'BaseRoundPathPoint(GraphicDocument)
#Region "private void createAll()"
    Private Sub createAll()
        createProperties()
    End Sub
#End Region 'private void createAll()
#Region "void createProperties()"

    Public Overrides Sub createProperties()
        MyBase.createProperties()
    End Sub
#End Region 'void createProperties()
#Region "GraphicElement Clone()"


    Public Overrides Function Clone() As Object
        Dim c As New BaseRoundPathPoint(doc)
        CloneHolder = c
        MyBase.CloneDataImpl(c)
        Return c
    End Function
#End Region 'GraphicElement Clone()
End Class
