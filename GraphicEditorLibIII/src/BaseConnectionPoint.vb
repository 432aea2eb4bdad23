''' <summary>
''' Concrete ConnectionPoint whose constructors run createProperties, which only defers to the base;
''' Clone builds a same-document instance, stores it in CloneHolder, then passes it to
''' CloneDataImpl.
''' </summary>
Public Class BaseConnectionPoint
	Inherits ConnectionPoint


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
		Dim ret As New BaseConnectionPoint(doc)
		CloneHolder = ret

		CloneDataImpl(ret)
		Return ret
	End Function

End Class
