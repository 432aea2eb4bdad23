''' <summary>
''' Contract for an element holding child elements and PropertyContent, reporting a preferred height
''' and applying its layout.
''' </summary>
Public Interface IPropertyElement
	Property Elements() As ArrayList

	Property PropertyContent() As PropertyContent
	Function preferredHeight() As Integer

	Sub applyLayout()

End Interface
