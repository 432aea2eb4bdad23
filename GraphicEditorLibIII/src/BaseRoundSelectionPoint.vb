' Selection point over RoundSelectionPoint that leaves property setup to the base class and can
' clone itself onto the same document.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D


Public Class BaseRoundSelectionPoint
	Inherits RoundSelectionPoint

#Region "BaseRoundSelectionPoint(GraphicDocument)"
	''' <summary>
	''' The base parameterless constructor runs implicitly before createAll.
	''' </summary>
	Public Sub New()
		createAll()
	End Sub
	Public Sub New(ByVal doc As GraphicDocument)
		MyBase.New(doc)
		createAll()
	End Sub
#End Region 'BaseRoundSelectionPoint(GraphicDocument)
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
		Dim o As New BaseRoundSelectionPoint(doc)
		' CloneHolder is set before CloneDataImpl, so copying code that looks up this element's
		' clone finds the new instance.
		CloneHolder = o
		MyBase.CloneDataImpl(o)
		Return o
	End Function
#End Region 'GraphicElement Clone()
End Class
