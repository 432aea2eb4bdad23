Imports System.Xml
''' <summary>
''' Contract for types that write their state to, and read it back from, XML.
''' </summary>
Public Interface XMLDataStorage
    Sub saveXML(ByVal writer As System.Xml.XmlTextWriter)
    Sub loadXML(ByVal reader As System.Xml.XmlTextReader)
End Interface
