''' <summary>
''' Concrete RoundConnectionPoint whose constructors run createProperties, which only defers to the
''' base; Clone creates a same-document instance, sets CloneHolder to it, then passes it to
''' CloneDataImpl.
''' </summary>
Public Class BaseRoundConnectionPoint
	Inherits RoundConnectionPoint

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
		Dim ret As New BaseRoundConnectionPoint(doc)
		CloneHolder = ret

		CloneDataImpl(ret)
		Return ret
	End Function

End Class
