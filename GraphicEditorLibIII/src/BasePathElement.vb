''' <summary>
''' Concrete PathElement whose constructors forward the document, pen size, arrow type and dash flag
''' to the base and then run createProperties, which only defers to the base; the parameterless
''' constructor does not call createAll. Clone builds its copy with the document-only constructor,
''' stores it in CloneHolder and passes it to CloneDataImpl.
''' </summary>
Public Class BasePathElement
	Inherits PathElement

	Public Sub New()

	End Sub
	Public Sub New(ByVal doc As GraphicDocument)
		MyBase.New(doc)
		createAll()
	End Sub
	Public Sub New(ByVal doc As GraphicDocument, ByVal penSize As Integer)
		MyBase.New(doc, penSize)
		createAll()
	End Sub
	Public Sub New(ByVal doc As GraphicDocument, ByVal arrow As ArrowType)
		MyBase.New(doc, arrow)
		createAll()
	End Sub
	Public Sub New(ByVal doc As GraphicDocument, ByVal penSize As Integer, ByVal arrow As ArrowType)
		MyBase.New(doc, penSize, arrow)
		createAll()
	End Sub

	Public Sub New(ByVal doc As GraphicDocument, ByVal penSize As Integer, ByVal arrow As ArrowType, ByVal dashed As Boolean)
		MyBase.New(doc, penSize, arrow, dashed)
		createAll()
	End Sub

	Private Sub createAll()
		createProperties()
	End Sub

	Public Overrides Sub createProperties()
		MyBase.createProperties()
	End Sub


	Public Overrides Function Clone() As Object
		Dim ret As New BasePathElement(doc)
		CloneHolder = ret

		CloneDataImpl(ret)
		Return ret
	End Function

End Class
