' Implements a diagram path (connection line) that can be marked as a feedback path, shows a plus
' or minus sign near its end when that end sits on an RTSumPoint, and places ID and name labels
' around the midpoint of its first segment. Property-grid entries, connection events and XML
' loading all write the same fields (_showID, _showName, _isFeedbackPath, _pathSumming).
' updateInfoStrings turns the two show settings into four label arrays, which both paintID_Name
' (screen) and printID_Name (C1 print document) read. It also produces markup strings built from
' TransformationIDNumber, ID and Name.
Imports System.Drawing
Imports System.Math
Imports GraphicEditorLibIII
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports C1.C1PrintDocument
Imports C1.Win.C1Command

''' <summary>
''' Every constructor fills the four label arrays with a single empty string, so painting and
''' printing can run before updateInfoStrings is first called.
''' </summary>
Public Class RTPathElement
    Inherits BasePathElement

    ''' <summary>
    ''' Raised only from the PathSumming setter, and only when the value actually changes, after the
    ''' OnPathSummingChanged hook has run.
    ''' </summary>
    Public Event PathSummingChanged(sender As PathElement, e As System.EventArgs)

#Region "Constructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="RTPathElement"/> class.
    ''' </summary>
    Public Sub New()
        ' This is the only constructor that does not call createAll, so the colors, font and show
        ' settings assigned there are left to the base class.
        MyBase.New()

        _isFeedbackPath = False
        _pathSumming = PathSummingType.NONE
        _feedbackForeColor = Color.Blue
        ' A one-element array rather than Nothing lets paintID_Name and printID_Name read Length
        ' without a null check.
        _topStrings = New String() {""}
        _bottomStrings = New String() {""}
        _leftStrings = New String() {""}
        _rightStrings = New String() {""}
        _transformationIDNumber = 0
    End Sub

    Public Sub New(doc As GraphicDocument)
        MyBase.New(doc)

        _isFeedbackPath = False
        _pathSumming = PathSummingType.NONE
        _feedbackForeColor = Color.Blue
        _topStrings = New String() {""}
        _bottomStrings = New String() {""}
        _leftStrings = New String() {""}
        _rightStrings = New String() {""}
        _transformationIDNumber = 0
        ' createAll runs last because it reads _showID and _showName, which are set just above it.
        createAll()
    End Sub

    Public Sub New(doc As GraphicDocument, penSize As Integer)
        MyBase.New(doc, penSize)

        _isFeedbackPath = False
        _pathSumming = PathSummingType.NONE
        _feedbackForeColor = Color.Blue
        _topStrings = New String() {""}
        _bottomStrings = New String() {""}
        _leftStrings = New String() {""}
        _rightStrings = New String() {""}
        _transformationIDNumber = 0
        createAll()
    End Sub

    Public Sub New(doc As GraphicDocument, arrow As ArrowType)
        MyBase.New(doc, arrow)

        _isFeedbackPath = False
        _pathSumming = PathSummingType.NONE
        _feedbackForeColor = Color.Blue
        _topStrings = New String() {""}
        _bottomStrings = New String() {""}
        _leftStrings = New String() {""}
        _rightStrings = New String() {""}
        _transformationIDNumber = 0
        createAll()
    End Sub

    Public Sub New(doc As GraphicDocument, penSize As Integer, arrow As ArrowType)
        MyBase.New(doc, penSize, arrow)

        _isFeedbackPath = False
        _pathSumming = PathSummingType.NONE
        _feedbackForeColor = Color.Blue
        _topStrings = New String() {""}
        _bottomStrings = New String() {""}
        _leftStrings = New String() {""}
        _rightStrings = New String() {""}
        _transformationIDNumber = 0
        createAll()
    End Sub

    Public Sub New(doc As GraphicDocument, penSize As Integer, arrow As ArrowType, dashed As Boolean)
        MyBase.New(doc, penSize, arrow, dashed)

        _isFeedbackPath = False
        _pathSumming = PathSummingType.NONE
        _feedbackForeColor = Color.Blue
        _topStrings = New String() {""}
        _bottomStrings = New String() {""}
        _leftStrings = New String() {""}
        _rightStrings = New String() {""}
        _transformationIDNumber = 0
        createAll()
    End Sub

    ''' <summary>
    ''' Erzeugt alle Standardeigenschaften.
    ''' </summary>
    Private Sub createAll()
        ' Default colors for the normal, selected and hover states. OnPaint and OnPrint choose
        ' among them, with hover taking priority over selection.
        ForeColor = Color.Black
        SelectedForeColor = Color.Black
        HoverForeColor = Color.Red

        BackColor = Color.White
        SelectedBackColor = Color.Yellow
        HoverBackColor = Color.Yellow

        TextColor = Color.Black
        SelectedTextColor = Color.Black
        HoverTextColor = Color.Red

        Font = New Font("Arial", 10, FontStyle.Regular)

        ' Each show setting is used directly as an index into the drop-down items. For the
        ' displayed text to match, the integer value of each TextAlignment must equal the position
        ' of its text in the list Nein, Oben, Unten, Links, Rechts.
        _showID = TextAlignment.None
        _showName = TextAlignment.None
        ' These entries exist only after createProperties has run, so the drop-downs are synced
        ' here only if they already exist.
        If PropertyListEntryShowID IsNot Nothing Then _
            PropertyListEntryShowID.Value = PropertyListEntryShowID.ListProperty.Items(_showID)
        If PropertyListEntryShowName IsNot Nothing Then _
            PropertyListEntryShowName.Value = PropertyListEntryShowName.ListProperty.Items(_showName)
    End Sub

#End Region

    Public Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Declared WithEvents, so assigning a new entry through the matching property unhooks the old
    ''' entry and hooks the Handles methods below to the new one.
    ''' </summary>
    Friend WithEvents _entryPathSumming As PropertyListEntry
    Friend WithEvents _entryFeedbackPath As PropertyBooleanEntry
    Friend WithEvents _entryShowID As PropertyListEntry
    Friend WithEvents _entryShowName As PropertyListEntry

    Public Property PropertyListEntryPathSumming As PropertyListEntry
        Get
            Return _entryPathSumming
        End Get
        Set(value As PropertyListEntry)
            _entryPathSumming = value
        End Set
    End Property

    ''' <summary>
    ''' Acts only while the path's end connection point belongs to an RTSumPoint. "Positiv" or
    ''' "Negativ" set the sign. A null value resets the sign to NONE, refreshes the view and fires
    ''' no dirty event. Any other text leaves PathSumming unchanged and writes the current sign text
    ''' back into e.newValue.
    ''' </summary>
    Private Sub _entryPathSumming_PropertyChanged(sender As GraphicEditorLibIII.PropertyEntryControl, e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryPathSumming.PropertyChanged
        If Me.EndConnectionPoint Is Nothing Then Exit Sub
        If TypeOf EndConnectionPoint.Parent Is RTSumPoint Then
            Dim s = CType(e.newValue, String)
            If s Is Nothing Then
                PathSumming = PathSummingType.NONE
                If Document IsNot Nothing Then Document.Refresh()
                Exit Sub
            End If
            If s.Equals("Positiv") Then
                PathSumming = PathSummingType.POSITIVE
            ElseIf s.Equals("Negativ") Then
                PathSumming = PathSummingType.NEGATIVE
            Else
                ' If PathSumming is NONE here, e.newValue keeps the unrecognized text.
                If PathSumming = PathSummingType.POSITIVE Then
                    e.newValue = "Positiv"
                ElseIf PathSumming = PathSummingType.NEGATIVE Then
                    e.newValue = "Negativ"
                End If
            End If

            If Document IsNot Nothing Then
                Document.Refresh()
                Document.fireDirtyChangePropertyChangedEvent("PathSumming")
            End If
        End If
    End Sub

    Public Property PropertyBooleanEntryFeedbackPath As PropertyBooleanEntry
        Get
            Return _entryFeedbackPath
        End Get
        Set(value As PropertyBooleanEntry)
            _entryFeedbackPath = value
        End Set
    End Property

    Private Sub _entryFeedbackPath_PropertyChanged(sender As GraphicEditorLibIII.PropertyEntryControl, e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryFeedbackPath.PropertyChanged
        ' The new value is applied only when it differs from the stored flag, so re-sending the
        ' same value neither redraws nor marks the document dirty.
        Dim o = CType(e.newValue, Boolean)
        If o <> _isFeedbackPath Then
            _isFeedbackPath = o

            If Document IsNot Nothing Then
                Document.Refresh()
                Document.fireDirtyChangePropertyChangedEvent("FeedbackPath")
            End If
        End If
    End Sub

    Public Property PropertyListEntryShowID As PropertyListEntry
        Get
            Return _entryShowID
        End Get
        Set(value As PropertyListEntry)
            _entryShowID = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the display text to an alignment, and unknown text falls back to None.
    ''' updateInfoStrings then rebuilds the labels and refreshes the view. Unlike the summing and
    ''' feedback handlers, this one fires no dirty-change event.
    ''' </summary>
    Private Sub _entryShowID_PropertyChanged(sender As GraphicEditorLibIII.PropertyEntryControl, e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryShowID.PropertyChanged
        Dim s = CType(e.newValue, String)
        Dim _align = TextAlignment.None
        If s.Equals("Nein") Then
            _align = TextAlignment.None
        ElseIf s.Equals("Oben") Then
            _align = TextAlignment.Top
        ElseIf s.Equals("Unten") Then
            _align = TextAlignment.Bottom
        ElseIf s.Equals("Links") Then
            _align = TextAlignment.Left
        ElseIf s.Equals("Rechts") Then
            _align = TextAlignment.Right
        End If
        _showID = _align
        updateInfoStrings()
    End Sub

    Public Property PropertyListEntryShowName As PropertyListEntry
        Get
            Return _entryShowName
        End Get
        Set(value As PropertyListEntry)
            _entryShowName = value
        End Set
    End Property

    ''' <summary>
    ''' Same text-to-alignment mapping as the ID handler, applied to the name label.
    ''' </summary>
    Private Sub _entryShowName_PropertyChanged(sender As GraphicEditorLibIII.PropertyEntryControl, e As GraphicEditorLibIII.PropertyChangedEvent) Handles _entryShowName.PropertyChanged
        Dim s = CType(e.newValue, String)
        Dim _align = TextAlignment.None
        If s.Equals("Nein") Then
            _align = TextAlignment.None
        ElseIf s.Equals("Oben") Then
            _align = TextAlignment.Top
        ElseIf s.Equals("Unten") Then
            _align = TextAlignment.Bottom
        ElseIf s.Equals("Links") Then
            _align = TextAlignment.Left
        ElseIf s.Equals("Rechts") Then
            _align = TextAlignment.Right
        End If
        _showName = _align
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Adds both show entries and the feedback checkbox to the general category every time. The
    ''' summing entry is always created but is added only when a sign is already set; otherwise
    ''' OnConnected adds it later.
    ''' </summary>
    Public Overrides Sub createProperties()
        MyBase.createProperties()

        PropertyListEntryShowID = New PropertyListEntry(Nothing, "Zeige ID", "Nein")
        With PropertyListEntryShowID
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")

            ' Selects the drop-down text that matches the current show setting, so a loaded or
            ' cloned value appears correctly.
            Dim s = CType(.ListProperty.Items(_showID), String)
            .Value = s
        End With
        Me.PropertyCategoryAllgemein.addElement(PropertyListEntryShowID)

        PropertyListEntryShowName = New PropertyListEntry(Nothing, "Zeige Name", "Nein")
        With PropertyListEntryShowName
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")

            Dim s = CType(.ListProperty.Items(_showName), String)
            .Value = s
        End With
        Me.PropertyCategoryAllgemein.addElement(PropertyListEntryShowName)

        ' The default "Positiv" matches the POSITIVE value that OnConnected assigns when the path
        ' is attached to a sum point.
        PropertyListEntryPathSumming = New PropertyListEntry(Nothing, "Typ", "Positiv")
        With PropertyListEntryPathSumming
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Positiv")
            .addEntry("Negativ")
        End With

        ' The checkbox starts from the current flag and feeds back through
        ' _entryFeedbackPath_PropertyChanged.
        PropertyBooleanEntryFeedbackPath = New PropertyBooleanEntry(Nothing, "Aufschneiden", _isFeedbackPath)

        With Me.PropertyCategoryAllgemein
            If PathSumming <> PathSummingType.NONE Then
                If PathSumming = PathSummingType.POSITIVE Then PropertyListEntryPathSumming.Value = "Positiv"
                If PathSumming = PathSummingType.NEGATIVE Then PropertyListEntryPathSumming.Value = "Negativ"
                .addElement(PropertyListEntryPathSumming)
            End If
            .addElement(PropertyBooleanEntryFeedbackPath)
        End With
    End Sub

    ''' <summary>
    ''' The redraw lets OnPaint switch to the hover colors, which it picks whenever isMouseInside is
    ''' set.
    ''' </summary>
    Private Sub RTPathElement_MouseEnter(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseEnter
        If Document Is Nothing Then Exit Sub
        Document.Refresh()
    End Sub

    ''' <summary>
    ''' The redraw returns the path to its normal, selected or feedback color after hovering ends.
    ''' </summary>
    Private Sub RTPathElement_MouseLeave(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseLeave
        If Document Is Nothing Then Exit Sub
        Document.Refresh()
    End Sub

    ''' <summary>
    ''' Path points are visible only while the path is selected, and selecting it also brings it to
    ''' the front of the document.
    ''' </summary>
    Private Sub RTPathElement_SelectedChanged(sender As GraphicEditorLibIII.GraphicElement, e As System.EventArgs) Handles MyBase.SelectedChanged
        If Selected Then
            For Each p As PathPoint In PathPoints
                p.Visible = True
            Next
            Document.ToFront(Me)
        Else
            For Each p As PathPoint In PathPoints
                p.Visible = False
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gibt <c>True</c> zurück, wenn der Pfad aufgeschnitten ist.
    ''' </summary>
    ''' <returns><code>Boolean</code>, bezüglich des Aufschneidens des Pfades</returns>
    Public Function isFeedbackPath() As Boolean
        Return _isFeedbackPath
    End Function

    ''' <summary>
    ''' Clones the data of a <c>GraphicElement</c>.
    ''' </summary>
    ''' <param name="master"><c>GraphicElement</c> to clone from</param>
    Public Overrides Sub CloneDataImpl(master As GraphicEditorLibIII.GraphicElement)
        ' Copies this element's state onto the element passed as master, which Clone supplies as
        ' the new instance. It also updates the target's property entries wherever they exist,
        ' then rebuilds the target's labels.
        MyBase.CloneDataImpl(master)

        With DirectCast(master, RTPathElement)
            .Name = Me.Name

            ' The sign is copied only when this path's end connection point is selected. Otherwise
            ' the target keeps its own sign, which is NONE for a freshly constructed clone.
            If Me.PathSumming <> PathSummingType.NONE Then
                If Me.EndConnectionPoint.Selected Then
                    .PathSumming = Me.PathSumming
                    If .PropertyListEntryPathSumming IsNot Nothing Then
                        If Me.PathSumming = PathSummingType.POSITIVE Then .PropertyListEntryPathSumming.Value = "Positiv"
                        If Me.PathSumming = PathSummingType.NEGATIVE Then .PropertyListEntryPathSumming.Value = "Negativ"
                        .PropertyCategoryAllgemein.addElement(.PropertyListEntryPathSumming)
                    End If
                End If
            End If

            'Namen anzeigen?
            ._showID = Me._showID
            ' The show settings are copied before the drop-downs are synced, because the
            ' drop-downs are indexed by these values.
            ._showName = Me._showName
            If .PropertyListEntryShowID IsNot Nothing Then _
                .PropertyListEntryShowID.Value = .PropertyListEntryShowID.ListProperty.Items(Me._showID)
            If .PropertyListEntryShowName IsNot Nothing Then _
                .PropertyListEntryShowName.Value = .PropertyListEntryShowName.ListProperty.Items(Me._showName)

            ._isFeedbackPath = isFeedbackPath()
            If .PropertyBooleanEntryFeedbackPath IsNot Nothing Then _
                .PropertyBooleanEntryFeedbackPath.Value = isFeedbackPath()

            ' Rebuilds the target's label arrays from the ID, name and show settings it has just
            ' received.
            .updateInfoStrings()
        End With
    End Sub

    ''' <summary>
    ''' Clones this <c>GraphicElement</c> and the relating connection points.
    ''' </summary>
    ''' <returns>cloned <c>GraphicElement</c></returns>
    Public Overrides Function Clone() As Object
        ' The new element belongs to the same document, is recorded in CloneHolder, and is then
        ' filled by CloneDataImpl.
        Dim cloned = New RTPathElement(doc)
        CloneHolder = cloned
        CloneDataImpl(cloned)
        Return cloned
    End Function

    Private Sub RTPathElement_OpeningContextMenu(sender As GraphicEditorLibIII.GraphicElement, cm As C1.Win.C1Command.C1ContextMenu, x As Integer, y As Integer) Handles MyBase.OpeningContextMenu
        Dim id As String = "Pfad - " & sender.ID
    End Sub

    ''' <summary>
    ''' Gibt den Summationstyp zurück.
    ''' </summary>
    ''' <returns>PathSummType</returns>
    Public Property PathSumming As PathSummingType
        Get
            Return _pathSumming
        End Get
        Set(value As PathSummingType)
            ' The field is updated before either notification runs, so handlers already see the
            ' new value. Assigning the same value again raises nothing.
            Dim old = _pathSumming
            _pathSumming = value
            If old <> value Then
                OnPathSummingChanged(Me, New EventArgs)
                RaiseEvent PathSummingChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empty hook that derived classes can override. It is called just before the
    ''' PathSummingChanged event is raised.
    ''' </summary>
    Public Overridable Sub OnPathSummingChanged(sender As GraphicEditorLibIII.PathElement, e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Reacts only when the connected point belongs to an RTSumPoint and is the end connection
    ''' point of the path that owns pp. It sets a positive sign and then shows the summing entry.
    ''' Without a summing entry, the sign is still set but no property refresh is requested.
    ''' </summary>
    Public Overrides Sub OnConnected(sender As GraphicEditorLibIII.GraphicElement, e As GraphicEditorLibIII.ConnectionEventArgs)
        If e.cp Is Nothing Then Exit Sub
        If TypeOf e.cp.Parent Is RTSumPoint Then
            If DirectCast(e.pp.Parent, PathElement).EndConnectionPoint Is e.cp Then
                PathSumming = PathSummingType.POSITIVE
                If PropertyListEntryPathSumming Is Nothing Then Exit Sub
                PropertyListEntryPathSumming.Value = "Positiv"
                Me.PropertyCategoryAllgemein.addElement(PropertyListEntryPathSumming)
                If Document IsNot Nothing Then Document.propertiesChangedOn(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the sign only when a sign is set and the disconnected path point is the end point. It
    ''' then removes the summing entry that OnConnected added.
    ''' </summary>
    Public Overrides Sub OnDisconnected(sender As GraphicEditorLibIII.GraphicElement, e As GraphicEditorLibIII.ConnectionEventArgs)
        If e.cp Is Nothing Then Exit Sub
        If PathSumming <> PathSummingType.NONE AndAlso e.pp.isEndPoint() Then
            PathSumming = PathSummingType.NONE
            If PropertyListEntryPathSumming Is Nothing Then Exit Sub
            Me.PropertyCategoryAllgemein.removeElement(PropertyListEntryPathSumming)
            If Document IsNot Nothing Then Document.propertiesChangedOn(Me)
        End If
    End Sub

    ''' <summary>
    ''' Line color priority is hover, then selected, then feedback, then normal. For example, a
    ''' selected feedback path is drawn in SelectedForeColor, not the feedback blue.
    ''' </summary>
    Public Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        ' Farbe und Stil des Pfades bei Mausüberfahrung entsprechend ändern
        Dim c As Color
        If isMouseInside Then
            c = HoverForeColor
        ElseIf Selected Then
            c = SelectedForeColor
        ElseIf isFeedbackPath() Then
            c = _feedbackForeColor
        Else
            c = ForeColor
        End If

        ' Art der Linie (gestrichelt bzw. durchgezogen) berücksichtigen
        Dim _pen As New Pen(c, PenSize)
        If Dashed Then _pen.DashStyle = Drawing.Drawing2D.DashStyle.Dash

        Dim g = e.Graphics
        'Pfad mit entsprechender Pfadbreite zeichnen
        drawPathImpl(e, _pen)

        ' Aufgeschnittenen Pfad mit einem Kreuz in der Mitte des ersten Abschnitts kennzeichnen
        If isFeedbackPath() AndAlso PathPoints.Count > 1 Then
            Dim fp1 As PathPoint = PathPoints(0)
            Dim fp2 As PathPoint = PathPoints(1)
            Dim dx As Integer = CInt((fp2.MidPoint.X - fp1.MidPoint.X) / 2)
            Dim dy As Integer = CInt((fp2.MidPoint.Y - fp1.MidPoint.Y) / 2)
            Dim center As New Point(fp1.MidPoint.X + dx, fp1.MidPoint.Y + dy)
            ' Each line joins two relativerPunkt results taken at distance 10 from the center,
            ' with angles 180 degrees apart (-135/45 and -45/135).
            Dim cross1 = relativerPunkt(center, fp2.MidPoint, 10, -135)
            Dim cross2 = relativerPunkt(center, fp2.MidPoint, 10, 45)
            g.DrawLine(_pen, cross1, cross2)
            Dim cross3 = relativerPunkt(center, fp2.MidPoint, 10, -45)
            Dim cross4 = relativerPunkt(center, fp2.MidPoint, 10, 135)
            g.DrawLine(_pen, cross3, cross4)
        End If
        ' The pen is needed only for the line and the cross. Labels and the sign use their own
        ' brushes.
        _pen.Dispose()

        ' Labels use the first two points and the sign uses the last two, so a path with fewer
        ' than two points draws only its line.
        If PathPoints.Count < 2 Then Exit Sub

        'Bezeichner einzeichnen
        Dim pp1 = PathPoints(0)
        Dim pp2 = PathPoints(1)
        Dim x1 = pp1.MidPoint
        Dim x2 = pp2.MidPoint
        ' Length of the first segment. For example, (0,0) to (30,40) gives 50, and the labels are
        ' placed around a 20x20 box centered 25 units along the segment.
        Dim length = Sqrt((x2.X - x1.X) ^ 2 + (x2.Y - x1.Y) ^ 2)
        Dim tmp = relativerPunkt(x1, x2, length / 2, 0)
        ' Labels are drawn in the line color c, while the sign below uses the text colors.
        paintID_Name(g, New Rectangle(tmp.X - 10, tmp.Y - 10, 20, 20), Font, c)

        ' Wenn an den markierten Pfad keine RTSumPoint gekoppelt ist, so ist nichts mehr zu tun
        If PathSumming = PathSummingType.NONE Then Exit Sub

        ' Ansonsten Summationszeichen einzeichnen
        Dim pp3 As PathPoint = PathPoints(PathPoints.Count - 1)
        Dim pp4 As PathPoint = PathPoints(PathPoints.Count - 2)

        Dim p3 = pp3.MidPoint
        Dim p4 = pp4.MidPoint

        Dim pos = relativerPunkt(p3, p4, 20, 45)
        If isMouseInside Then
            c = HoverTextColor
        ElseIf Selected Then
            c = SelectedTextColor
        Else
            c = TextColor
        End If

        Dim text As String = ""
        If Me.PathSumming = PathSummingType.POSITIVE Then
            text = "+"
        ElseIf Me.PathSumming = PathSummingType.NEGATIVE Then
            text = "-"
        End If

        ' Subtracting half the measured size centers the sign on pos.
        Dim size = g.MeasureString(text, Font)
        Dim p = New Point(pos.X - CInt(size.Width / 2), pos.Y - CInt(size.Height / 2))
        Using signBrush As New SolidBrush(c)
            g.DrawString(text, Font, signBrush, p.X, p.Y)
        End Using
    End Sub

    ' Zuweisung der Texte
    ' -------------------
    Friend _topStrings() As String
    Friend _bottomStrings() As String
    Friend _leftStrings() As String
    Friend _rightStrings() As String

    ''' <summary>
    ''' Builds one string per side. The ID is written first and the name second, so when both use
    ''' the same side they are joined by a line break with the ID above. Each string is then split
    ''' at line feeds, which always yields at least one element; for example, ID and name both set
    ''' to Top give two top lines.
    ''' </summary>
    Public Sub updateInfoStrings()
        Dim topString As String = ""
        Dim bottomString As String = ""
        Dim leftString As String = ""
        Dim rightString As String = ""

        Select Case _showID
            Case TextAlignment.None
            Case TextAlignment.Top
                If topString.Length = 0 Then
                    topString = ID
                Else
                    topString = topString & vbNewLine & ID
                End If
            Case TextAlignment.Bottom
                If bottomString.Length = 0 Then
                    bottomString = ID
                Else
                    bottomString = bottomString & vbNewLine & ID
                End If
            Case TextAlignment.Left
                If leftString.Length = 0 Then
                    leftString = ID
                Else
                    leftString = leftString & vbNewLine & ID
                End If
            Case TextAlignment.Right
                If rightString.Length = 0 Then
                    rightString = ID
                Else
                    rightString = rightString & vbNewLine & ID
                End If
        End Select

        Select Case _showName
            Case TextAlignment.None
            Case TextAlignment.Top
                If topString.Length = 0 Then
                    topString = Name
                Else
                    topString = topString & vbNewLine & Name
                End If
            Case TextAlignment.Bottom
                If bottomString.Length = 0 Then
                    bottomString = Name
                Else
                    bottomString = bottomString & vbNewLine & Name
                End If
            Case TextAlignment.Left
                If leftString.Length = 0 Then
                    leftString = Name
                Else
                    leftString = leftString & vbNewLine & Name
                End If
            Case TextAlignment.Right
                If rightString.Length = 0 Then
                    rightString = Name
                Else
                    rightString = rightString & vbNewLine & Name
                End If
        End Select

        ' Split on an empty string returns one empty element, which is why every label array keeps
        ' a Length of at least 1.
        Dim separation() As Char = vbLf.ToCharArray
        _topStrings = topString.Split(separation)
        _bottomStrings = bottomString.Split(separation)
        _leftStrings = leftString.Split(separation)
        _rightStrings = rightString.Split(separation)
        If Document IsNot Nothing Then Document.Refresh()
    End Sub

    ''' <summary>
    ''' Lays the four label arrays out around rect using the element's Font. Top lines are stacked
    ''' upward so the block ends at rect.Y, bottom lines start at the lower edge, and left and right
    ''' blocks are centered vertically on the box. Each line of a top or bottom block is centered
    ''' horizontally on rect.
    ''' </summary>
    Public Sub paintID_Name(g As Graphics, rect As Rectangle, f As Font, col As Color)
        Dim brush As New SolidBrush(col)

        ' This block also runs for the one empty line left when nothing is shown there; drawing an
        ' empty string leaves nothing visible.
        If _topStrings.Length > 0 Then
            Dim h = Font.Height
            ' For example, with Font.Height 16, two lines and rect.Y 90, y0 is 58, so the lines
            ' are drawn at 58 and 74 and the block ends at 90.
            Dim y0 = rect.Y - h * _topStrings.Length
            For i As Integer = 0 To _topStrings.Length - 1
                Dim m = g.MeasureString(_topStrings(i), Font)
                Dim w As Integer = CInt(m.Width)
                g.DrawString(_topStrings(i), Font, brush, rect.X + CInt((rect.Width - w) / 2), y0 + h * i)
            Next
        End If

        If _bottomStrings.Length > 0 Then
            Dim h = Font.Height
            Dim y0 = rect.Y + rect.Height
            For i As Integer = 0 To _bottomStrings.Length - 1
                Dim m = g.MeasureString(_bottomStrings(i), Font)
                Dim w As Integer = CInt(m.Width)
                g.DrawString(_bottomStrings(i), Font, brush, rect.X + CInt((rect.Width - w) / 2), y0 + h * i)
            Next
        End If

        If _leftStrings.Length > 0 Then
            Dim h = Font.Height
            ' For example, with rect.Y 90, Height 20, h 16 and three lines, y0 = 90 + 10 - 24 =
            ' 76, so the lines are at 76, 92 and 108 around the box center at 100.
            Dim y0 As Integer = rect.Y + CInt(rect.Height / 2) - CInt(h * _leftStrings.Length / 2)
            Dim x0 As Integer = rect.X
            For i As Integer = 0 To _leftStrings.Length - 1
                Dim m = g.MeasureString(_leftStrings(i), Font)
                Dim w As Integer = CInt(m.Width)
                ' x0 moves left to fit the widest line, and all lines then start at x0. For
                ' example, with rect.X 100 and widths 30 and 50, x0 = 50.
                If rect.X - w < x0 Then x0 = rect.X - w
            Next
            For i As Integer = 0 To _leftStrings.Length - 1
                g.DrawString(_leftStrings(i), Font, brush, x0, y0 + h * i)
            Next
        End If

        If _rightStrings.Length > 0 Then
            Dim h = Font.Height
            Dim y0 = rect.Y + CInt(rect.Height / 2) - CInt(h * _rightStrings.Length / 2)
            ' Right-side lines all start at the right edge of the box, so no widths are needed.
            Dim x0 = rect.X + rect.Width
            For i As Integer = 0 To _rightStrings.Length - 1
                g.DrawString(_rightStrings(i), Font, brush, x0, y0 + h * i)
            Next
        End If
        brush.Dispose()
    End Sub

    ''' <summary>
    ''' The base class prints the line. This override adds the labels and the sign, moving element
    ''' coordinates onto the page by adding the element's X and Y and subtracting the offsets.
    ''' Labels use the text colors here, and this override renders no feedback cross.
    ''' </summary>
    Public Overrides Sub OnPrint(doc As C1.C1PrintDocument.C1PrintDocument, Optional offsetX As Integer = 0, Optional offsetY As Integer = 0)
        MyBase.OnPrint(doc, offsetX, offsetY)

        ' Farbe des Bezeichners bei Mausüberfahrung entsprechend ändern
        If PathPoints.Count < 2 Then Exit Sub
        Dim c As Color
        If isMouseInside Then
            c = HoverTextColor
        ElseIf Selected Then
            c = SelectedTextColor
        Else
            c = TextColor
        End If

        ' Bezeichner einzeichnen
        Dim pp1 = PathPoints(0)
        Dim pp2 = PathPoints(1)
        Dim p1 = pp1.MidPoint
        Dim p2 = pp2.MidPoint
        ' Only copies are shifted, because MidPoint is read into local structures and the path
        ' points are left unchanged.
        p1.X = p1.X + X - offsetX
        p1.Y = p1.Y + Y - offsetY
        p2.X = p2.X + X - offsetX
        p2.Y = p2.Y + Y - offsetY
        Dim length = Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2)
        Dim tmp2 = relativerPunkt(p1, p2, length / 2, 0)
        printID_Name(doc, New Rectangle(tmp2.X - 10, tmp2.Y - 10, 20, 20), Font, c)

        ' Wenn an den markierten Pfad keine RTSumPoint gekoppelt ist, so ist nichts mehr zu tun
        If PathSumming = PathSummingType.NONE Then Exit Sub

        ' Summationszeichen einzeichnen
        Dim pp3 As PathPoint = PathPoints(PathPoints.Count - 1)
        Dim pp4 As PathPoint = PathPoints(PathPoints.Count - 2)

        Dim p3 = pp3.MidPoint
        Dim p4 = pp4.MidPoint
        p3.X = p3.X + X - offsetX
        p3.Y = p3.Y + Y - offsetY
        p4.X = p4.X + X - offsetX
        p4.Y = p4.Y + Y - offsetY

        Dim pos = relativerPunkt(p3, p4, 20, 45)

        Dim text As String = ""
        If Me.PathSumming = PathSummingType.POSITIVE Then
            text = "+"
        ElseIf Me.PathSumming = PathSummingType.NEGATIVE Then
            text = "-"
        End If

        ' A screen Graphics from the document is used only to measure the sign, so the centering
        ' matches OnPaint. It is disposed after rendering.
        Dim g = Document.CreateGraphics
        Dim size = g.MeasureString(text, Font)

        Dim p = New Point(pos.X - CInt(size.Width / 2), pos.Y - CInt(size.Height / 2))
        doc.RenderDirectText(p.X, p.Y, text, size.Width, Font, c, 0)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Print counterpart of paintID_Name, using the same layout rules. It measures with
    ''' MeasureDirectText instead of a Graphics object and passes the measured width to
    ''' RenderDirectText.
    ''' </summary>
    Public Sub printID_Name(doc As C1.C1PrintDocument.C1PrintDocument, rect As Rectangle, f As Font, col As Color)
        If _topStrings.Length > 0 Then
            Dim h = f.Height
            Dim y0 = rect.Y - h * _topStrings.Length
            For i As Integer = 0 To _topStrings.Length - 1
                Dim w As Integer = CInt(doc.MeasureDirectText(_topStrings(i), Nothing, f).Width)
                doc.RenderDirectText(rect.X + CInt((rect.Width - w) / 2), _
                                     y0 + h * i, _topStrings(i), w, f, col, 2)
            Next
        End If

        If _bottomStrings.Length > 0 Then
            Dim h = f.Height
            Dim y0 = rect.Y + rect.Height
            For i As Integer = 0 To _bottomStrings.Length - 1
                Dim w As Integer = CInt(doc.MeasureDirectText(_bottomStrings(i), Nothing, f).Width)
                doc.RenderDirectText(rect.X + CInt((rect.Width - w) / 2), _
                                     y0 + h * i, _bottomStrings(i), w, f, col, 2)
            Next
        End If

        If _leftStrings.Length > 0 Then
            Dim h = Font.Height
            Dim y0 As Integer = rect.Y + CInt(rect.Height / 2) - CInt(h * _leftStrings.Length / 2)
            Dim x0 As Integer = rect.X
            For i As Integer = 0 To _leftStrings.Length - 1
                Dim w As Integer = CInt(doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width)
                If rect.X - w < x0 Then x0 = rect.X - w
            Next
            For i As Integer = 0 To _leftStrings.Length - 1
                ' The width is measured again because the first loop kept only the leftmost start
                ' position.
                Dim w As Integer = CInt(doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width)
                doc.RenderDirectText(x0, y0 + h * i, _leftStrings(i), w, f, col, 0)
            Next
        End If

        If _rightStrings.Length > 0 Then
            Dim h = Font.Height
            Dim y0 = rect.Y + CInt(rect.Height / 2) - CInt(h * _rightStrings.Length / 2)
            Dim x0 = rect.X + rect.Width
            For i As Integer = 0 To _rightStrings.Length - 1
                Dim w As Integer = CInt(doc.MeasureDirectText(_rightStrings(i), Nothing, f).Width)
                doc.RenderDirectText(x0, y0 + h * i, _rightStrings(i), w, f, col, 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stored and saved as integers, and used as indexes into the show drop-downs.
    ''' </summary>
    Friend _showID As TextAlignment
    Friend _showName As TextAlignment

    Friend _isFeedbackPath As Boolean
    Friend _pathSumming As PathSummingType

    ''' <summary>
    ''' Used only when the path is a feedback path and is neither hovered nor selected.
    ''' </summary>
    Friend _feedbackForeColor As Color

    Public Overrides Sub saveXMLAttributes(writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)
        ' The enums are written as their integer values, which loadXMLAttributes parses back with
        ' Integer.Parse.
        writer.WriteAttributeString("showID", CType(_showID, Integer).ToString)
        writer.WriteAttributeString("showName", CType(_showName, Integer).ToString)
        writer.WriteAttributeString("name", Name)
        ' A NONE sign is not written, so on loading the attribute is missing and the constructor's
        ' NONE remains.
        If PathSumming <> PathSummingType.NONE Then
            writer.WriteAttributeString("summing", CType(PathSumming, Integer).ToString)
        End If
        writer.WriteAttributeString("transformationIDNum", "" & TransformationIDNumber)
        ' Boolean.ToString writes "True" or "False", which Boolean.Parse in loadXMLAttributes
        ' accepts.
        writer.WriteAttributeString("isFeedbackPath", isFeedbackPath().ToString)
    End Sub

    Public Overrides Sub postLoadingXML()
        ' Keeps the sign read from XML across the base call, whatever that call does to it, and
        ' restores it through the setter.
        Dim s = PathSumming
        MyBase.postLoadingXML()
        PathSumming = s
        ' Rebuilds the label arrays from the loaded ID, name and show settings.
        updateInfoStrings()
    End Sub

    Public Overrides Sub loadXMLAttributes(reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        ' Each attribute is optional, and a missing one keeps the constructor default.
        ' Integer.Parse and Boolean.Parse throw on malformed text.
        If reader.GetAttribute("showID") IsNot Nothing Then _
            _showID = CType(Integer.Parse(reader.GetAttribute("showID")), TextAlignment)
        If reader.GetAttribute("showName") IsNot Nothing Then _
            _showName = CType(Integer.Parse(reader.GetAttribute("showName")), TextAlignment)
        If reader.GetAttribute("name") IsNot Nothing Then Name = reader.GetAttribute("name")
        ' Assigned through the property, so a non-NONE value raises PathSummingChanged while
        ' loading.
        If reader.GetAttribute("summing") IsNot Nothing Then PathSumming = CType(Integer.Parse(reader.GetAttribute("summing")), PathSummingType)
        If reader.GetAttribute("transformationIDNum") IsNot Nothing Then TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))
        ' Only the field is set here, and the feedback checkbox is not updated.
        If reader.GetAttribute("isFeedbackPath") IsNot Nothing Then _isFeedbackPath = Boolean.Parse(reader.GetAttribute("isFeedbackPath"))
    End Sub

    Friend _transformationIDNumber As Integer
    ''' <summary>
    ''' Saved as transformationIDNum and used as the index in getInnerTransformationID.
    ''' </summary>
    Public Property TransformationIDNumber As Integer
        Get
            Return _transformationIDNumber
        End Get
        Set(value As Integer)
            _transformationIDNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt als String theoretisch den Namen der internen Beschreibung der über den Pfad
    ''' transportierten Änderung an. Ausgegeben wird es in der Form <c>\!\(p\_i\)</c>, 
    ''' wobei <c>i</c> die ID des Pfades ist. Damit kann die Transformation auch in 
    ''' Ausdrücken direkt eingebaut werden.
    ''' </summary>
    ''' <returns><code>String</code>.</returns>
    Public Function getInnerTransformationID() As String
        ' For example, TransformationIDNumber 3 gives \!\(p\_3\).
        Dim name As String = "\!\(p\_" & TransformationIDNumber & "\)"
        Return name
    End Function

    ''' <summary>
    ''' Gibt als String die Ersetzung der Variable der Transformation mit der ID des 
    ''' Pfades im Format <c>\!\(p\_i\) /. c&lt;i&gt; -> \!\(p\_j\)</c> an, wobei <c>i</c> 
    ''' die aktuelle ID des Pfades ist. Damit kann man nach der Ausgabe der Transformation
    ''' auch den Namen des Pfades einsetzen.
    ''' </summary>
    ''' <returns><code>String</code>.</returns>
    Public Function getSubstitutionFromInnerTransformationIDToID() As String
        ' For example, number 3 and ID 7 give \!\(p\_3\) -> 7.
        Dim name As String = getInnerTransformationID() & " -> " & ID
        Return name
    End Function

    ''' <summary>
    ''' Gibt als String die Ersetzung der Variable der Transformation mit dem Namen des 
    ''' Pfades im Format <c>\!\(p\_i\) /. c&lt;i&gt; -> name</c> an, wobei <c>name</c> 
    ''' der aktuelle Name des Pfades ist. Wenn der Name des Pfades nicht definiert ist 
    ''' oder die Länge 0 hat, so wird als Name die aktuelle ID des Pfades genommen.
    ''' Damit kann man nach der Ausgabe der Transformation auch den Namen des Pfades 
    ''' einsetzen.
    ''' </summary>
    ''' <returns><code>String</code>.</returns>
    Public Function getSubstitutionFromInnerTransformationIDToName() As String
        Dim name As String = getInnerTransformationID() & " -> "
        ' If the name is Nothing or empty, the ID is wrapped in the same markup instead. For
        ' example, number 3 and ID 7 give \!\(p\_3\) -> \!\(p\_7\).
        If Me.Name IsNot Nothing AndAlso Me.Name.Length > 0 Then
            name = name & Me.Name
        Else
            name = name & "\!\(p\_" & ID & "\)"
        End If
        Return name
    End Function

    ''' <summary>
    ''' Rebuilding after an ID change keeps the displayed ID label current.
    ''' </summary>
    Public Overrides Sub OnIDChanged(sender As GraphicEditorLibIII.GraphicElement, e As System.EventArgs)
        MyBase.OnIDChanged(sender, e)
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Rebuilding after a name change keeps the displayed name label current.
    ''' </summary>
    Public Overrides Sub OnNameChanged(sender As GraphicEditorLibIII.GraphicElement, e As System.EventArgs)
        MyBase.OnNameChanged(sender, e)
        updateInfoStrings()
    End Sub
End Class
