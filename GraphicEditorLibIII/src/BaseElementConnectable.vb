''' <summary>
''' Concrete GraphicElement2 whose constructors run createProperties, which only defers to the base;
''' Clone makes a same-document instance, sets CloneHolder to it, then passes it to CloneDataImpl.
''' </summary>
Public Class BaseElementConnectable
	Inherits GraphicElement2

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
		Dim ret As New BaseElementConnectable(doc)
		CloneHolder = ret

		CloneDataImpl(ret)
		Return ret
	End Function

End Class
