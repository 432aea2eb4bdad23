''' <summary>
''' Concrete PathPoint whose constructors run createProperties, which only defers to the base; Clone
''' makes a same-document instance, stores it in CloneHolder and passes it to CloneDataImpl.
''' </summary>
Public Class BasePathPoint
	Inherits PathPoint

	Public Sub New()
		createAll()
	End Sub
	Public Sub New(ByVal doc As GraphicDocument)
		MyBase.New(doc)
		createAll()
	End Sub
	Private Sub createAll()
		createProperties()
	End Sub

	Public Overrides Sub createProperties()
		MyBase.createProperties()
	End Sub

	Public Overrides Function Clone() As Object
		Dim ret As New BasePathPoint(doc)
		CloneHolder = ret

		CloneDataImpl(ret)
		Return ret
	End Function

End Class
