''' <summary>
''' Contract for objects that write through saveXML to an XmlTextWriter and read through loadXML
''' from an XmlTextReader.
''' </summary>
Public Interface XMLDataStorage
	Sub saveXML(ByVal writer As System.Xml.XmlTextWriter)
	Sub loadXML(ByVal reader As System.Xml.XmlTextReader)

End Interface
