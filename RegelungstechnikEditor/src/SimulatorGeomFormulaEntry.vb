' Saves one formula entry (a category, a text and an optional picture) as an XML "entry" element,
' and loadXML reads the same attributes back. The picture is stored as PNG bytes turned into
' attribute text through code page 1252.
Imports Microsoft.VisualBasic.ControlChars
Imports System.Xml
Imports System.IO
Imports System.Text

Public Class SimulatorGeomFormulaEntry
    Public category As SimulatorGeomFormulaEntryCategory = SimulatorGeomFormulaEntryCategory.NONE
    Public text As String = ""
    Public image As Image = Nothing
    Public Function convertStringToImage(ByVal inp As String) As Image
        ' An empty attribute, which saveXML writes when there is no image, yields Nothing instead
        ' of a decode attempt.
        If inp.Length = 0 Then
            Return Nothing
        End If

        ' Each character maps back to one byte under code page 1252.
        Dim serialized As Byte() = Encoding.GetEncoding(1252).GetBytes(inp)

        Dim mstream As New MemoryStream(serialized)
        Dim img As Image = Image.FromStream(mstream)
        Return img
    End Function
    Public Function convertImageToString(ByVal img As Image) As String
        If img Is Nothing Then
            Return ""
        End If
        Dim mstream As New MemoryStream(10000)
        ' Image.FromStream in convertStringToImage later decodes these PNG bytes.
        img.Save(mstream, System.Drawing.Imaging.ImageFormat.Png)
        Dim serialized As Byte() = mstream.GetBuffer()
        Return Encoding.GetEncoding(1252).GetString(serialized)
    End Function


    Public Sub saveXML(ByVal writer As XmlTextWriter)
        writer.WriteStartElement("entry")
        ' Concatenating with "" writes the category's numeric value, which loadXML reads back with
        ' Integer.Parse.
        writer.WriteAttributeString("category", "" & category)
        writer.WriteAttributeString("text", text)
        writer.WriteAttributeString("image", convertImageToString(image))
        writer.WriteEndElement()

    End Sub
    Public Sub loadXML(ByVal reader As XmlTextReader)
        ' A reader on any other element is ignored, leaving every field unchanged.
        If Not reader.Name.Equals("entry") Then
            Return
        End If
        ' A missing attribute keeps the field's current value, and a non-numeric category makes
        ' Integer.Parse throw.
        If Not reader.GetAttribute("category") Is Nothing Then
            category = Integer.Parse(reader.GetAttribute("category"))
        End If
        If Not reader.GetAttribute("text") Is Nothing Then
            text = reader.GetAttribute("text")
        End If
        If Not reader.GetAttribute("image") Is Nothing Then
            image = convertStringToImage(reader.GetAttribute("image"))
        End If

    End Sub

End Class
