' Keeps application settings as a key-to-value table with an optional chain of fallback managers.
' It tells registered listeners when a value is set or removed, and stores the table in an XML
' preferences file. All typed setters funnel into setProperty, which records the old value and
' calls firePropertiesManagerEvent. Typed getters go through getProperty, which looks in the local
' table first and then in the defaults. Saving writes one property element per key through
' savePropertyXMLSwitch, and loading reverses that by the typ attribute, with event firing
' switched off so a load raises no change events.
Imports System.Drawing
Imports System.Xml
Imports System.Drawing.Drawing2D


''' <summary>
''' Property-editor text entry whose value is the entry's text, so reading Value back yields a
''' String rather than the object that was assigned.
''' </summary>
Public Class PropertyVariableNumericValueEntry
  Inherits GraphicEditorLibIII.PropertyTextEntry

  Public Sub New()
    MyBase.New()
    createAll()
  End Sub

  Public Sub New(ByVal content As GraphicEditorLibIII.PropertyContent)
    MyBase.New(content)
    createAll()
  End Sub

  Public Sub New(ByVal content As GraphicEditorLibIII.PropertyContent, ByVal description As String, ByVal value As Object)
    MyBase.New(content, description, value)
    createAll()
  End Sub

  Private Sub createAll()
  End Sub

  Public Overrides Property Value() As Object
    Get
      Return TextProperty.Text()
    End Get
    Set(ByVal Value As Object)
      ' Nothing becomes an empty field. An RTVariable shows its numeric value, not its own
      ' ToString, so a variable holding 2.5 displays as the current culture's text for 2.5.
      If Value Is Nothing Then
        TextProperty.Text() = ""
      ElseIf TypeOf (Value) Is RTVariable Then
        TextProperty.Text() = CType(Value, RTVariable).DoubleValue().ToString()
      Else
        TextProperty.Text() = Value.ToString()
      End If
    End Set
  End Property

End Class


''' <summary>
''' Payload handed to each listener. oldValue stays Nothing when the key was not in the local table,
''' and newValue stays Nothing when the event comes from remove.
''' </summary>
Public Class PropertiesManagerEvent
  Public source As PropertiesManager = Nothing
  Public key As String = Nothing
  Public oldValue As Object = Nothing
  Public newValue As Object = Nothing

  Public Sub New()
  End Sub
End Class


Public Class PropertiesManager

  ''' <summary>
  ''' Set to True, so every exception caught below, and the load progress markers, are written to
  ''' the console.
  ''' </summary>
  Private _debug As Boolean = True

  ''' <summary>
  ''' Local key-to-value table. Values are boxed Strings, numbers, Booleans, drawing structures,
  ''' Fonts or XMLDataStorage objects, matching the types savePropertyXMLSwitch knows how to write.
  ''' </summary>
  Private props As Hashtable = New Hashtable

  ''' <summary>
  ''' Fallback manager consulted by getProperty and contains when a key is absent locally. Lookups
  ''' recurse through the chain, so the chain must not lead back to this manager.
  ''' </summary>
  Private defaultProps As PropertiesManager = Nothing
  Public Property DefaultProperties() As PropertiesManager
    Get
      Return defaultProps
    End Get
    Set(ByVal Value As PropertiesManager)
      defaultProps = Value
    End Set
  End Property

  ''' <summary>
  ''' Registered PropertiesManagerListener objects, kept free of duplicates by
  ''' addPropertiesManagerListener.
  ''' </summary>
  Private listener As New ArrayList

  ''' <summary>
  ''' Gate for firePropertiesManagerEvent. Bulk operations save it, clear it and restore the saved
  ''' value, so nested bulk calls leave the outer setting intact.
  ''' </summary>
  Private enableFireing As Boolean = True
  
  ''' <summary>
  ''' Checks only the root element's name and its four header attributes, without reading the
  ''' properties themselves. A missing file makes FileLen throw, and a missing attribute makes
  ''' Equals fail on Nothing; both are caught and give False, as does an empty file.
  ''' </summary>
  Public Function testPropertiesXML(ByVal fileURL As String) As Boolean
    Dim xmlreader As XmlTextReader = Nothing
    Try
      If FileLen(fileURL) <= 0 Then Return False
      xmlreader = New XmlTextReader(fileURL)
      xmlreader.XmlResolver = Nothing
      xmlreader.MoveToContent()
      If Not xmlreader.Name.Equals("preferences") Then Return False
      If Not xmlreader.GetAttribute("application").Equals("Regelungstechnik") Then Return False
      If Not xmlreader.GetAttribute("version-major").Equals("1") Then Return False
      If Not xmlreader.GetAttribute("version-minor").Equals("0") Then Return False
      If Not xmlreader.GetAttribute("copyright").Equals("Erika Beispiel") Then Return False

      xmlreader.Read()
      xmlreader.Close()
    Catch ex As Exception
      If _debug Then Console.Out.WriteLine(ex.ToString())
      Return False
    Finally
      If xmlreader IsNot Nothing Then xmlreader.Close()
    End Try
    Return True
  End Function


  ''' <summary>
  ''' Replaces the local table with the file's contents. Because firing is off throughout, listeners
  ''' get no event for any key that is loaded or cleared.
  ''' </summary>
  Public Sub loadPropertiesXML(ByVal fileURL As String)
    Dim b As Boolean = enableFireing
    enableFireing = False

    Try
      ' The file is checked before reset runs, so a missing or empty file leaves the current
      ' values untouched.
      If FileLen(fileURL) <= 0 Then
        enableFireing = b
        Return
      End If
    Catch ex As Exception
      If _debug Then Console.Out.WriteLine(ex.ToString())
      enableFireing = b
      Return
    End Try

    Dim xmlreader As XmlTextReader = Nothing
    Try
      xmlreader = New XmlTextReader(fileURL)
      xmlreader.XmlResolver = Nothing
      ' Clearing happens before the header is validated, so a file with a foreign header leaves
      ' the table empty rather than unchanged.
      reset()
      xmlreader.MoveToContent()
      If _debug Then Console.Out.WriteLine("--- XML Reader ---")

      If Not xmlreader.Name.Equals("preferences") Then Return
      If Not xmlreader.GetAttribute("application").Equals("Regelungstechnik") Then Return
      If Not xmlreader.GetAttribute("version-major").Equals("1") Then Return
      If Not xmlreader.GetAttribute("version-minor").Equals("0") Then Return
      If Not xmlreader.GetAttribute("copyright").Equals("Erika Beispiel") Then Return

      ' Moves to the first node after the root. From here each node is visited once; nodes with no
      ' typ attribute, such as whitespace and end tags, fall through the first branch and are
      ' skipped.
      xmlreader.Read()

      Dim typ As String = ""
      Dim key As String = ""
      While Not (xmlreader.EOF())
        ' The per-entry Try confines a bad value to its own entry. For example, value="abc" on an
        ' Integer entry throws in Integer.Parse, is logged, and the loop carries on with the next
        ' node.
        Try
          typ = xmlreader.GetAttribute("typ")
          If typ Is Nothing Then
          ElseIf typ.Equals("String") Then
            setPropertyString(xmlreader.GetAttribute("key"), xmlreader.GetAttribute("value"))
          ElseIf typ.Equals("Integer") Then
            setPropertyInteger(xmlreader.GetAttribute("key"), Integer.Parse(xmlreader.GetAttribute("value")))
          ElseIf typ.Equals("Long") Then
            setPropertyLong(xmlreader.GetAttribute("key"), Long.Parse(xmlreader.GetAttribute("value")))
          ElseIf typ.Equals("Double") Then
            setPropertyDouble(xmlreader.GetAttribute("key"), Double.Parse(xmlreader.GetAttribute("value")))
          ElseIf typ.Equals("Boolean") Then
            setPropertyBoolean(xmlreader.GetAttribute("key"), Boolean.Parse(xmlreader.GetAttribute("value")))
          ElseIf typ.Equals("Point") Then
            setPropertyPoint(xmlreader.GetAttribute("key"), New Point(Integer.Parse(xmlreader.GetAttribute("x")), Integer.Parse(xmlreader.GetAttribute("y"))))
          ElseIf typ.Equals("Size") Then
            setPropertySize(xmlreader.GetAttribute("key"), New Size(Integer.Parse(xmlreader.GetAttribute("width")), Integer.Parse(xmlreader.GetAttribute("height"))))
          ElseIf typ.Equals("Rectangle") Then
            setPropertyRectangle(xmlreader.GetAttribute("key"), New Rectangle(Integer.Parse(xmlreader.GetAttribute("x")), Integer.Parse(xmlreader.GetAttribute("y")), Integer.Parse(xmlreader.GetAttribute("width")), Integer.Parse(xmlreader.GetAttribute("height"))))
          ElseIf typ.Equals("Color") Then
            ' The attributes are read in Color.FromArgb order (alpha first), so red="255"
            ' green="0" blue="0" alpha="128" gives a half-transparent red, matching what
            ' savePropertyXMLSwitch wrote.
            Dim col As Color = Color.FromArgb(Integer.Parse(xmlreader.GetAttribute("alpha")), Integer.Parse(xmlreader.GetAttribute("red")), Integer.Parse(xmlreader.GetAttribute("green")), Integer.Parse(xmlreader.GetAttribute("blue")))
            setPropertyColor(xmlreader.GetAttribute("key"), col)
          ElseIf typ.Equals("Font") Then
            ' The style starts from no flags and ORs in each true attribute; bold="True" with the
            ' other three "False" yields FontStyle.Bold alone.
            Dim style As FontStyle = CType(0, FontStyle)
            If Boolean.Parse(xmlreader.GetAttribute("bold")) Then style = CType(style Or FontStyle.Bold, FontStyle)
            If Boolean.Parse(xmlreader.GetAttribute("italic")) Then style = CType(style Or FontStyle.Italic, FontStyle)
            If Boolean.Parse(xmlreader.GetAttribute("uline")) Then style = CType(style Or FontStyle.Underline, FontStyle)
            If Boolean.Parse(xmlreader.GetAttribute("strikeout")) Then style = CType(style Or FontStyle.Strikeout, FontStyle)
            Dim font As Font = New Font(xmlreader.GetAttribute("name"), Single.Parse(xmlreader.GetAttribute("size")), style)
            setPropertyFont(xmlreader.GetAttribute("key"), font)
          ElseIf typ.Equals("XMLDataStorage") Then
            Dim objectName As String = xmlreader.GetAttribute("object")
            If objectName.Equals("") Then

            End If
          End If

        Catch readerEx As Exception
          If _debug Then Console.Out.WriteLine(readerEx.ToString())
        End Try
        xmlreader.Read()
      End While
      xmlreader.Close()
    Catch ex As Exception
      If _debug Then Console.Out.WriteLine(ex.ToString())
    Finally
      If xmlreader IsNot Nothing Then xmlreader.Close()
      ' The saved firing state is restored here as well, because the header checks above leave
      ' through Return and skip the lines after the Try.
      enableFireing = b
    End Try

    If _debug Then Console.Out.WriteLine("------------------> Ok!")
    enableFireing = b

  End Sub


  ''' <summary>
  ''' Writes one property element for a key. The type test order decides the typ attribute, and each
  ''' typ has the attribute names loadPropertiesXML expects. A value of any other type, or Nothing,
  ''' produces a bare property element with no typ, which the loader skips.
  ''' </summary>
  Public Sub savePropertyXMLSwitch(ByVal key As String, ByVal value As Object, ByVal writer As XmlTextWriter)
    writer.WriteStartElement("property")
    If TypeOf (value) Is String Then
      writer.WriteAttributeString("typ", "String")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("value", CStr(value))
    ElseIf TypeOf (value) Is Integer Then
      writer.WriteAttributeString("typ", "Integer")
      writer.WriteAttributeString("key", key)
      ' Numbers and Booleans are turned into text by string concatenation, which uses the current
      ' culture. Booleans come out as True or False, which Boolean.Parse accepts on load.
      writer.WriteAttributeString("value", "" & CInt(value))
    ElseIf TypeOf (value) Is Long Then
      writer.WriteAttributeString("typ", "Long")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("value", "" & CLng(value))
    ElseIf TypeOf (value) Is Double Then
      writer.WriteAttributeString("typ", "Double")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("value", "" & CDbl(value))
    ElseIf TypeOf (value) Is Boolean Then
      writer.WriteAttributeString("typ", "Boolean")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("value", "" & CBool(value))
    ElseIf TypeOf (value) Is Point Then
      writer.WriteAttributeString("typ", "Point")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("x", "" & CType(value, Point).X)
      writer.WriteAttributeString("y", "" & CType(value, Point).Y)
    ElseIf TypeOf (value) Is Size Then
      writer.WriteAttributeString("typ", "Size")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("width", "" & CType(value, Size).Width)
      writer.WriteAttributeString("height", "" & CType(value, Size).Height)
    ElseIf TypeOf (value) Is Rectangle Then
      writer.WriteAttributeString("typ", "Rectangle")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("x", "" & CType(value, Rectangle).X)
      writer.WriteAttributeString("y", "" & CType(value, Rectangle).Y)
      writer.WriteAttributeString("width", "" & CType(value, Rectangle).Width)
      writer.WriteAttributeString("height", "" & CType(value, Rectangle).Height)
    ElseIf TypeOf (value) Is Color Then
      writer.WriteAttributeString("typ", "Color")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("red", "" & CType(value, Color).R)
      writer.WriteAttributeString("green", "" & CType(value, Color).G)
      writer.WriteAttributeString("blue", "" & CType(value, Color).B)
      writer.WriteAttributeString("alpha", "" & CType(value, Color).A)
    ElseIf TypeOf (value) Is Font Then
      writer.WriteAttributeString("typ", "Font")
      writer.WriteAttributeString("key", key)
      writer.WriteAttributeString("name", "" & CType(value, Font).Name)
      writer.WriteAttributeString("size", "" & CType(value, Font).Size)
      writer.WriteAttributeString("bold", "" & CType(value, Font).Bold)
      writer.WriteAttributeString("italic", "" & CType(value, Font).Italic)
      writer.WriteAttributeString("uline", "" & CType(value, Font).Underline)
      writer.WriteAttributeString("strikeout", "" & CType(value, Font).Strikeout)
    ElseIf TypeOf (value) Is XMLDataStorage Then
      writer.WriteAttributeString("typ", "XMLDataStorage")
      writer.WriteAttributeString("key", key)
      ' The storage object writes its own content inside this property element before it is closed
      ' below.
      CType(value, XMLDataStorage).saveXML(writer)
    End If
    writer.WriteEndElement()
  End Sub


  ''' <summary>
  ''' Returns a copy of the keys, so callers may change the table while walking the list. The order
  ''' is the Hashtable's order, not insertion order.
  ''' </summary>
  Public Function KeyListe() As ArrayList
    Return New ArrayList(props.Keys)
  End Function


  ''' <summary>
  ''' Writes every local key (defaults are not included) under a root element carrying the same
  ''' header attributes testPropertiesXML and loadPropertiesXML check. Errors are only logged, so
  ''' the caller gets no sign that the save failed.
  ''' </summary>
  Public Sub savePropertiesXML(ByVal filePath As String)
    Dim b As Boolean = enableFireing
    enableFireing = False

    Dim xmlwriter As XmlTextWriter = Nothing
    Dim propList As ArrayList = KeyListe()
    Try
      ' A Nothing encoding leaves the choice of encoding to XmlTextWriter's default.
      xmlwriter = New XmlTextWriter(filePath, Nothing)
      xmlwriter.Formatting = Formatting.Indented

      xmlwriter.WriteStartDocument()
      xmlwriter.WriteStartElement("preferences")
      xmlwriter.WriteAttributeString("application", "Regelungstechnik")
      xmlwriter.WriteAttributeString("version-major", "1")
      xmlwriter.WriteAttributeString("version-minor", "0")
      xmlwriter.WriteAttributeString("copyright", "Erika Beispiel")

      For i As Integer = 0 To propList.Count - 1
        savePropertyXMLSwitch(CStr(propList(i)), props(propList(i)), xmlwriter)
      Next

      xmlwriter.WriteEndElement()
      xmlwriter.WriteEndDocument()
      xmlwriter.Flush()
      xmlwriter.Close()
    Catch ex As Exception
      If _debug Then Console.Out.WriteLine(ex.ToString())
    Finally
      If xmlwriter IsNot Nothing Then xmlwriter.Close()
    End Try

    enableFireing = b
  End Sub


  ''' <summary>
  ''' Resolution order is local table, then each default manager in turn; a key found nowhere
  ''' returns Nothing. A key stored locally with a Nothing value still counts as found and hides any
  ''' default.
  ''' </summary>
  Public Function getProperty(ByVal key As String) As Object
    If props.ContainsKey(key) Then Return props(key)
    If defaultProps IsNot Nothing Then Return defaultProps.getProperty(key)
    Return Nothing
  End Function


  ''' <summary>
  ''' The old value is taken before the overwrite and only from the local table, so a key previously
  ''' served by the defaults reports oldValue Nothing. The event is raised after the table is
  ''' updated, so listeners that read the manager see the new value.
  ''' </summary>
  Public Sub setProperty(ByVal key As String, ByVal value As Object)
    Dim e As PropertiesManagerEvent = New PropertiesManagerEvent()
    e.source = Me
    e.key = key
    e.newValue = value
    If props.ContainsKey(key) Then e.oldValue = props(key)

    props(key) = value

    firePropertiesManagerEvent(e)
  End Sub


  Public Function getPropertyString(ByVal key As String) As String
    ' The typed getters convert with CStr, CInt, CType and the like, so a key with no value
    ' anywhere gives that conversion's result for Nothing, and a value of another type throws a
    ' cast exception.
    Return CStr(getProperty(key))
  End Function
  Public Sub setPropertyString(ByVal key As String, ByVal value As String)
    setProperty(key, value)
  End Sub
  Public Function getPropertyInteger(ByVal key As String) As Integer
    Return CInt(getProperty(key))
  End Function
  Public Sub setPropertyInteger(ByVal key As String, ByVal value As Integer)
    setProperty(key, value)
  End Sub
  Public Function getPropertyLong(ByVal key As String) As Long
    Return CLng(getProperty(key))
  End Function
  Public Sub setPropertyLong(ByVal key As String, ByVal value As Long)
    setProperty(key, value)
  End Sub
  Public Function getPropertyPoint(ByVal key As String) As Point
    Return CType(getProperty(key), Point)
  End Function
  Public Sub setPropertyPoint(ByVal key As String, ByVal value As Point)
    setProperty(key, value)
  End Sub
  Public Function getPropertySize(ByVal key As String) As Size
    Return CType(getProperty(key), Size)
  End Function
  Public Sub setPropertySize(ByVal key As String, ByVal value As Size)
    setProperty(key, value)
  End Sub
  Public Function getPropertyRectangle(ByVal key As String) As Rectangle
    Return CType(getProperty(key), Rectangle)
  End Function
  Public Sub setPropertyRectangle(ByVal key As String, ByVal value As Rectangle)
    setProperty(key, value)
  End Sub
  Public Function getPropertyFont(ByVal key As String) As Font
    ' A missing key falls through to the defaults, as in the other typed getters.
    Return CType(getProperty(key), Font)
  End Function
  Public Sub setPropertyFont(ByVal key As String, ByVal value As Font)
    setProperty(key, value)
  End Sub
  Public Function getPropertyColor(ByVal key As String) As Color
    Return CType(getProperty(key), Color)
  End Function
  Public Sub setPropertyColor(ByVal key As String, ByVal value As Color)
    setProperty(key, value)
  End Sub
  Public Function getPropertyDouble(ByVal key As String) As Double
    Return CDbl(getProperty(key))
  End Function
  Public Sub setPropertyDouble(ByVal key As String, ByVal value As Double)
    setProperty(key, value)
  End Sub
  Public Function getPropertyBoolean(ByVal key As String) As Boolean
    Return CBool(getProperty(key))
  End Function
  Public Sub setPropertyBoolean(ByVal key As String, ByVal value As Boolean)
    setProperty(key, value)
  End Sub

  ''' <summary>
  ''' Clears only the local table; values from the default chain stay visible through getProperty.
  ''' </summary>
  Public Sub reset()
    Dim b As Boolean = enableFireing
    enableFireing = False

    props.Clear()
    enableFireing = b
  End Sub

  ''' <summary>
  ''' Raises an event even when the key was absent, with oldValue Nothing in that case.
  ''' </summary>
  Public Sub remove(ByVal key As String)
    Dim e As PropertiesManagerEvent = New PropertiesManagerEvent()
    e.source = Me
    e.key = key
    If props.ContainsKey(key) Then e.oldValue = props(key)

    props.Remove(key)

    firePropertiesManagerEvent(e)
  End Sub
  
  Public Sub removeAllStartingWith(ByVal keyprefix As String)
    ' The keys are copied first because a Hashtable cannot be changed while its Keys collection is
    ' being enumerated. Entries are removed straight from the table, so this method raises no
    ' events.
    Dim keyList As New ArrayList(props.Keys)
    Dim i As Integer
    For i = 0 To keyList.Count - 1
      If CStr(keyList(i)).StartsWith(keyprefix) Then props.Remove(keyList(i))
    Next
  End Sub
  
  ''' <summary>
  ''' Looks only at the local table, unlike contains, which also asks the default chain.
  ''' </summary>
  Public Function containsKey(ByVal key As String) As Boolean
    Return props.ContainsKey(key)
  End Function

  Public Function contains(ByVal key As String) As Boolean
    If props.ContainsKey(key) Then Return True
    If DefaultProperties IsNot Nothing Then Return DefaultProperties.contains(key)
    Return False
  End Function


  Public Sub addPropertiesManagerListener(ByVal l As PropertiesManagerListener)
    If listener.Contains(l) Then Return
    listener.Add(l)
  End Sub
  Public Sub removePropertiesManagerListener(ByVal l As PropertiesManagerListener)
    ' Loops until no reference remains, because ArrayList.Remove takes out only the first match.
    While listener.Contains(l)
      listener.Remove(l)
    End While
  End Sub
  ''' <summary>
  ''' Public, so callers can raise an event themselves. When firing is off the event is dropped, not
  ''' queued. Listeners are called by index in registration order.
  ''' </summary>
  Public Sub firePropertiesManagerEvent(ByVal e As PropertiesManagerEvent)
    If Not enableFireing Then Return
    For i As Integer = 0 To listener.Count - 1
      CType(listener(i), PropertiesManagerListener).propertyChanged(e)
    Next
  End Sub


End Class
