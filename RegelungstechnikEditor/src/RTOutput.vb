' Defines a fixed-size 40x40 diagram element drawn as a frame with two nested inner rectangles,
' with four hidden connection points at its edge midpoints and optional ID and name labels on a
' chosen side. The two dropdowns built in createProperties set _showID and _showName. Every such
' change, and every load, clone, ID or name change, goes through updateInfoStrings, which rebuilds
' the four per-side line arrays that paintID_Name and printID_Name read. Connection points show
' while the element is selected, hovered or dragged over, and a one-second timer hides them after
' a drag leaves. After XML loading or cloning, attachConnectionPoints rebinds the four point
' fields so Resize can move them, and string functions build substitution texts from
' TransformationIDNumber, ID and Name.
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Command
Imports C1.C1PrintDocument
Imports GraphicEditorLibIII

Public Class RTOutput
	Inherits BaseElementConnectable

    ''' <summary>
    ''' One-shot delay: started when a drag leaves or ends and stopped on its first Tick, so
    ''' connection points vanish about 1000 ms later unless a new drag enters first.
    ''' </summary>
    Protected WithEvents connectionPointTimer As New Timer

    ''' <summary>
    ''' Dropdown entries for the label sides. They are WithEvents so their PropertyChanged events
    ''' reach the handlers below, and they stay Nothing until createProperties runs.
    ''' </summary>
    Friend WithEvents _entryShowID As PropertyListEntry
    Friend WithEvents _entryShowName As PropertyListEntry
	''' <summary>
	''' Edge-midpoint connection points in the order top, left, right, bottom, which is also the
	''' index order attachConnectionPoints reads back from ConnectionPoints.
	''' </summary>
	Friend topCP As RTConnectionPoint
	Friend leftCP As RTConnectionPoint
	Friend rightCP As RTConnectionPoint
	Friend bottomCP As RTConnectionPoint

	''' <summary>
	''' Side on which the ID and the name are drawn; both default to Bottom in createAll and are
	''' saved as their integer values.
	''' </summary>
	Friend _showID As TextAlignment
	Friend _showName As TextAlignment
	''' <summary>
	''' Label lines per side, rebuilt by updateInfoStrings. Each array holds at least one element,
	''' possibly an empty string, because the constructors start each with one empty entry and
	''' String.Split never returns an empty array.
	''' </summary>
	Friend _topStrings As String(), _bottomStrings As String(), _leftStrings As String(), _rightStrings As String()
	Friend _transformationIDNumber As Integer = 0

#Region "Konstruktor / create / initialize / attach / dispose"

	''' <summary>
	''' Fills the label arrays before createAll so that painting before the first updateInfoStrings
	''' finds one empty line per side.
	''' </summary>
	Public Sub New()
		MyBase.New()
        ReDim _topStrings(0)
        _topStrings(0) = ""
		ReDim _bottomStrings(0)
		_bottomStrings(0) = ""
		ReDim _leftStrings(0)
		_leftStrings(0) = ""
		ReDim _rightStrings(0)
		_rightStrings(0) = ""
		createAll()
	End Sub

	''' <summary>
	''' Same setup as the parameterless constructor, with the element attached to doc; Clone uses
	''' this overload.
	''' </summary>
	Public Sub New(ByVal doc As GraphicDocument)
		MyBase.New(doc)
		ReDim _topStrings(0)
		_topStrings(0) = ""
		ReDim _bottomStrings(0)
		_bottomStrings(0) = ""
		ReDim _leftStrings(0)
		_leftStrings(0) = ""
		ReDim _rightStrings(0)
		_rightStrings(0) = ""
		createAll()
	End Sub

	''' <summary>
	''' Sets the fixed appearance and the default label sides. The property entries may still be
	''' Nothing here if createProperties has not run, hence the guards; when they do exist, each
	''' dropdown moves to the item whose index equals the enum value.
	''' </summary>
	Public Sub createAll()
        connectionPointTimer.Interval = 1000
		Me.Size = New Size(40, 40)

		' Vordergrundfarbe des Elementes
		Me.ForeColor = Color.Black
		' Vordergrundfarbe des Elementes, wenn es selektiert ist
		Me.SelectedForeColor = Color.Black
		' Vordergrundfarbe des Elementes, wenn es unter dem Mauszeiger liegt
		Me.HoverForeColor = Color.Black
		' Hintergrundfarbe des Elementes
		Me.BackColor = Color.White
		' Hintergrundfarbe des Elementes, wenn es selektiert ist
		Me.SelectedBackColor = Color.Yellow
		' Hintergrundfarbe des Elementes, wenn es unter dem Mauszeiger liegt
		Me.HoverBackColor = Color.Yellow
		'Das Element kann in der Größe verändert werden (nicht durch Ziehen, aber als Eigenschaft width und height)
		Me.Resizable = False
		' Zu verwendende Schriftart
		Me.Font = New Font("Arial", 10, FontStyle.Regular)

		_showID = TextAlignment.Bottom
		_showName = TextAlignment.Bottom

		If (Not PropertyListEntryShowID Is Nothing) Then
			PropertyListEntryShowID.Value = PropertyListEntryShowID.ListProperty.Items.Item(_showID)
		End If
		If (Not PropertyListEntryShowName Is Nothing) Then
			PropertyListEntryShowName.Value = PropertyListEntryShowName.ListProperty.Items.Item(_showName)
		End If
	End Sub

    Public Sub initializeComponents()
        Dim cp As RTConnectionPoint
        cp = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New Point(Me.Width / 2, 0)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        topCP = cp

        cp = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New Point(0, Me.Height / 2)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        leftCP = cp

        cp = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New Point(Me.Width, Me.Height / 2)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        rightCP = cp

        cp = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New Point(Me.Width / 2, Me.Height)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        bottomCP = cp
    End Sub

	''' <summary>
	''' Rebinds the four point fields after loading or cloning, where the points already sit in
	''' ConnectionPoints instead of coming from initializeComponents. It relies on the same top,
	''' left, right, bottom order, and with fewer than four points the fields are left unchanged.
	''' </summary>
	Friend Sub attachConnectionPoints()
		If (Me.ConnectionPoints.Count >= 4) Then
			topCP = CType(ConnectionPoints(0), RTConnectionPoint)
			leftCP = CType(ConnectionPoints(1), RTConnectionPoint)
			rightCP = CType(ConnectionPoints(2), RTConnectionPoint)
			bottomCP = CType(ConnectionPoints(3), RTConnectionPoint)
		End If
	End Sub

	''' <summary>
	''' Drops the references to the child points before the base class disposes the element.
	''' </summary>
	Public Overrides Sub Dispose()
        topCP = Nothing
        leftCP = Nothing
        rightCP = Nothing
        bottomCP = Nothing
		MyBase.Dispose()
	End Sub

#End Region

#Region "Properties"

	Public Property PropertyListEntryShowID() As PropertyListEntry
		Get
			Return _entryShowID
		End Get
		Set(ByVal Value As PropertyListEntry)
			_entryShowID = Value
		End Set
	End Property

    ''' <summary>
    ''' Maps the German dropdown text to a side and rebuilds the labels. Any text other than the
    ''' five entries falls back to None, which hides the ID.
    ''' </summary>
    Private Sub _entryShowID_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowID.PropertyChanged
        Dim s As String = CStr(e.newValue)
        Dim algn As TextAlignment = TextAlignment.None
        If s.Equals("Nein") Then
            algn = TextAlignment.None
        ElseIf s.Equals("Oben") Then
            algn = TextAlignment.Top
        ElseIf s.Equals("Unten") Then
            algn = TextAlignment.Bottom
        ElseIf s.Equals("Links") Then
            algn = TextAlignment.Left
        ElseIf s.Equals("Rechts") Then
            algn = TextAlignment.Right
        End If
        _showID = algn
        updateInfoStrings()
    End Sub

    Public Property PropertyListEntryShowName() As PropertyListEntry
        Get
            Return _entryShowName
        End Get
        Set(ByVal Value As PropertyListEntry)
            _entryShowName = Value
        End Set
    End Property

    ''' <summary>
    ''' Same mapping as for the ID, stored in _showName.
    ''' </summary>
    Private Sub _entryShowName_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowName.PropertyChanged
        Dim s As String = CStr(e.newValue)
        Dim algn As TextAlignment = TextAlignment.None
        If s.Equals("Nein") Then
            algn = TextAlignment.None
        ElseIf s.Equals("Oben") Then
            algn = TextAlignment.Top
        ElseIf s.Equals("Unten") Then
            algn = TextAlignment.Bottom
        ElseIf s.Equals("Links") Then
            algn = TextAlignment.Left
        ElseIf s.Equals("Rechts") Then
            algn = TextAlignment.Right
        End If
        _showName = algn
        updateInfoStrings()
    End Sub

	''' <summary>
	''' Builds both dropdowns with the entries in the order Nein, Oben, Unten, Links, Rechts and
	''' selects the item at the index of the current enum value. This order must match the numeric
	''' order of None, Top, Bottom, Left, Right for the displayed choice to agree with the stored
	''' one.
	''' </summary>
	Public Overrides Sub createProperties()
		MyBase.createProperties()
		PropertyListEntryShowID = New PropertyListEntry(Nothing, "Zeige ID", _
		 "Nein")
		With PropertyListEntryShowID
			.ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
			.addEntry("Nein")
			.addEntry("Oben")
			.addEntry("Unten")
			.addEntry("Links")
			.addEntry("Rechts")
			Dim s As String = CStr(.ListProperty.Items(_showID))
			.Value = s
		End With

		PropertyCategoryAllgemein.addElement(PropertyListEntryShowID)

		PropertyListEntryShowName = New PropertyListEntry(Nothing, "Zeige Name", _
		 "Nein")
		With PropertyListEntryShowName
			.ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
			.addEntry("Nein")
			.addEntry("Oben")
			.addEntry("Unten")
			.addEntry("Links")
			.addEntry("Rechts")
			Dim s As String = CStr(.ListProperty.Items(_showName))
			.Value = s
		End With

		PropertyCategoryAllgemein.addElement(PropertyListEntryShowName)
	End Sub

#End Region

#Region "Drawing"

    ''' <summary>
    ''' Hover or drag takes priority over selection, so a selected element under the mouse is drawn
    ''' in the hover colours.
    ''' </summary>
    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim fCol As Color, bCol As Color
        Dim fText As Color

        If isMouseInside OrElse isDragging Then
            fCol = HoverForeColor
            bCol = HoverBackColor
            fText = HoverTextColor
        Else
            If Selected Then
                fCol = SelectedForeColor
                bCol = SelectedBackColor
                fText = SelectedTextColor
            Else
                fCol = ForeColor
                bCol = BackColor
                fText = TextColor
            End If
        End If

		' The outer frame is drawn with a 2-pixel pen over a filled rectangle that covers the
		' whole element.
		Dim framePen As New Pen(fCol, 2)
		Using fillBrush As New SolidBrush(bCol)
			g.FillRectangle(fillBrush, New Rectangle(0, 0, Width, Height))
		End Using
		g.DrawRectangle(framePen, New Rectangle(0, 0, Width, Height))

		' The inner rectangle is inset by a fifth of each side. For 40x40, leftX = topY = 8 and
		' rightX = bottomY = 32, giving a 24x24 square; the second rectangle lies 3 pixels further
		' in, 18x18, from 11 to 29.
		Dim leftX As Integer = Width / 5
		Dim rightX As Integer = Width - leftX
		Dim topY As Integer = Height / 5
		Dim bottomY As Integer = Height - topY

		framePen.Dispose()
		framePen = New Pen(fCol)
		g.DrawRectangle(framePen, leftX, topY, rightX - leftX, bottomY - topY)

		Dim border As Integer = 3
		g.DrawRectangle(framePen, leftX + border, topY + border, rightX - leftX - 2 * border, bottomY - topY - 2 * border)
		framePen.Dispose()

		' Labels are laid out around a rectangle padded by 10 pixels on every side, so the text
		' stays clear of the frame.
		paintID_Name(g, New Rectangle(-10, -10, Width + 20, Height + 20), Font, fText)
	End Sub

	''' <summary>
	''' Collects ID and name into one string per side, joining them with a line break (ID first)
	''' when both go to the same side, then splits each side on line feed into the arrays used for
	''' painting and printing. For example, ID and name both at Bottom give two bottom lines and one
	''' empty line on each other side. Ends by refreshing the document so the new labels appear.
	''' </summary>
	Public Sub updateInfoStrings()
		Dim s_top As String = ""
		Dim s_bottom As String = ""
		Dim s_left As String = ""
		Dim s_right As String = ""

		' ID
		Select Case _showID
			Case TextAlignment.None
			Case TextAlignment.Top
                If s_top.Length = 0 Then
                    s_top = ID
                Else
                    s_top += vbNewLine + ID
                End If

			Case TextAlignment.Bottom
                If s_bottom.Length = 0 Then
                    s_bottom = ID
                Else
                    s_bottom += vbNewLine + ID
                End If

			Case TextAlignment.Left
                If s_left.Length = 0 Then
                    s_left = ID
                Else
                    s_left += vbNewLine + ID
                End If

			Case TextAlignment.Right
                If s_right.Length = 0 Then
                    s_right = ID
                Else
                    s_right += vbNewLine + ID
                End If

		End Select

		' Name
		Select Case _showName
			Case TextAlignment.None
			Case TextAlignment.Top
                If s_top.Length = 0 Then
                    s_top = Name
                Else
                    s_top += vbNewLine + Name
                End If

			Case TextAlignment.Bottom
                If s_bottom.Length = 0 Then
                    s_bottom = Name
                Else
                    s_bottom += vbNewLine + Name
                End If

			Case TextAlignment.Left
                If s_left.Length = 0 Then
                    s_left = Name
                Else
                    s_left += vbNewLine + Name
                End If

			Case TextAlignment.Right
                If s_right.Length = 0 Then
                    s_right = Name
                Else
                    s_right += vbNewLine + Name
                End If

		End Select

		' Splitting turns an empty side into a one-element array holding an empty string, so the
		' drawing code never receives an empty array.
		Dim a As String = Microsoft.VisualBasic.vbLf
		Dim b As Char() = a.ToCharArray()
		_topStrings = s_top.Split(b)
		_bottomStrings = s_bottom.Split(b)
		_leftStrings = s_left.Split(b)
		_rightStrings = s_right.Split(b)

        If Not Document Is Nothing Then
            Document.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Draws the label lines around rect in element coordinates. Top lines end just above rect and
    ''' bottom lines start just below it, both centred on the element width; left and right blocks
    ''' are centred vertically on rect. With rect (-10,-10,60,60) and one line of height 16, the top
    ''' line starts at y = -26, the bottom line at y = 50 and a side line at y = 12.
    ''' </summary>
    Public Sub paintID_Name(ByVal g As Graphics, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
        Dim textBrush As New SolidBrush(col)
        'Sizing und Textausrichtung: Jeder einzelne String wird zentriert, der Name an der 
        'seite des längsten Strings zentriert
        '[13102009]

        If (_topStrings.Length > 0) Then
            Dim lineHeight As Integer
            Dim posY As Integer
            Dim i As Integer
            Dim sz As SizeF
            Dim textWidth As Integer

            lineHeight = Font.Height
            posY = rect.Y - lineHeight * _topStrings.Length
            For i = 0 To _topStrings.Length - 1
                sz = g.MeasureString(_topStrings(i), Font)
                textWidth = CInt(sz.Width)
                g.DrawString(_topStrings(i), Font, textBrush, CInt((Width - textWidth) / 2), posY + lineHeight * i)
            Next i
        End If

        If (_bottomStrings.Length > 0) Then
            Dim lineHeight As Integer
            Dim posY As Integer
            Dim i As Integer
            Dim sz As SizeF
            Dim textWidth As Integer

            lineHeight = Font.Height
            posY = rect.Y + rect.Height
            For i = 0 To _bottomStrings.Length - 1
                sz = g.MeasureString(_bottomStrings(i), Font)
                textWidth = CInt(sz.Width)
                g.DrawString(_bottomStrings(i), Font, textBrush, CInt((Width - textWidth) / 2), posY + lineHeight * i)
            Next i
        End If

        If (_leftStrings.Length > 0) Then
            Dim lineHeight As Integer
            Dim posY As Integer
            Dim posX As Integer
            Dim i As Integer
            Dim sz As SizeF
            Dim strWidth As Integer

            lineHeight = Font.Height
            posY = rect.Y + CInt(rect.Height / 2) - CInt(lineHeight * _leftStrings.Length / 2)
            posX = rect.X
            For i = 0 To _leftStrings.Length - 1
                sz = g.MeasureString(_leftStrings(i), Font)
                strWidth = CInt(sz.Width)
                If (rect.X - strWidth < posX) Then
                    posX = rect.X - strWidth
                End If
            Next i
            For i = 0 To _leftStrings.Length - 1
                g.DrawString(_leftStrings(i), Font, textBrush, posX, posY + lineHeight * i)
            Next i
        End If

        ' The right block starts at the right edge of rect, so it needs no width measurement.
        If (_rightStrings.Length > 0) Then
            Dim lineHeight As Integer
            Dim posY As Integer
            Dim posX As Integer
            Dim i As Integer

            lineHeight = Font.Height
            posY = rect.Y + CInt(rect.Height / 2) - CInt(lineHeight * _rightStrings.Length / 2)
            posX = rect.X + rect.Width
            For i = 0 To _rightStrings.Length - 1
                g.DrawString(_rightStrings(i), Font, textBrush, posX, posY + lineHeight * i)
            Next i
        End If
        textBrush.Dispose()
    End Sub

	''' <summary>
	''' The hit region covers only the element body; labels outside it do not belong to it.
	''' </summary>
	Public Overrides Sub OnDrawRegion(ByVal grPath As GraphicsPath)
		grPath.AddRectangle(New Rectangle(0, 0, Width, Height))
	End Sub

	''' <summary>
	''' Print counterpart of OnPaint, with the same colour choice and proportions, shifted by the
	''' element position minus the page offset. Each RenderDirectRectangle call receives two
	''' opposite corners, a pen width and a fill colour, so the inner rectangles are filled with the
	''' background colour as well.
	''' </summary>
	Public Overrides Sub OnPrint(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
		Dim fCol As Color, bCol As Color
		Dim fText As Color

		If isMouseInside OrElse isDragging Then
			fCol = HoverForeColor
			bCol = HoverBackColor
			fText = HoverTextColor
		Else
			If Selected Then
				fCol = SelectedForeColor
				bCol = SelectedBackColor
				fText = SelectedTextColor
			Else
				fCol = ForeColor
				bCol = BackColor
				fText = TextColor
			End If
		End If
		doc.RenderDirectRectangle(X - offsetX, Y - offsetY, X - offsetX + Width, Y - offsetY + Height, fCol, 2, bCol)

		Dim leftX As Integer = CInt(Width / 5)
		Dim rightX As Integer = Width - leftX
		Dim topY As Integer = CInt(Height / 5)
		Dim bottomY As Integer = Height - topY

		doc.RenderDirectRectangle(X - offsetX + leftX, Y - offsetY + topY, X - offsetX + rightX, Y - offsetY + bottomY, fCol, 1, bCol)

		Dim border As Integer = 3
		doc.RenderDirectRectangle(X - offsetX + leftX + border, Y - offsetY + topY + border, X - offsetX + rightX - border, Y - offsetY + bottomY - border, fCol, 1, bCol)

		' Same 10-pixel padding as on screen, now in page coordinates.
		printID_Name(doc, New Rectangle(X - offsetX - 10, Y - offsetY - 10, Width + 20, Height + 20), Font, fText)
	End Sub

	''' <summary>
	''' Follows the layout rules of paintID_Name, but centres top and bottom lines on rect itself.
	''' Since rect is padded equally on both sides, rect.X + (Width + 20 - textWidth) / 2 equals X -
	''' offsetX + (Width - textWidth) / 2, the same centre as on screen. Each text call receives its
	''' measured width.
	''' </summary>
	Public Sub printID_Name(ByVal doc As C1PrintDocument, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
		'Sizing und Textausrichtung: Jeder einzelne String wird zentriert, der Name an der 
		'seite des längsten Strings zentriert
		'[13102009]

		If (_topStrings.Length > 0) Then
			Dim lineHeight As Integer
			Dim posY As Integer
			Dim i As Integer
			Dim textWidth As Integer

			lineHeight = f.Height
			posY = rect.Y - lineHeight * _topStrings.Length
			For i = 0 To _topStrings.Length - 1
				textWidth = doc.MeasureDirectText(_topStrings(i), Nothing, f).Width
				doc.RenderDirectText(rect.X + CInt(((rect.Width - textWidth) / 2)), posY + lineHeight * i, _topStrings(i), textWidth, f, col, 2)
			Next i
		End If

		If (_bottomStrings.Length > 0) Then
			Dim lineHeight As Integer
			Dim posY As Integer
			Dim i As Integer
			Dim textWidth As Integer

			lineHeight = f.Height
			posY = rect.Y + rect.Height
			For i = 0 To _bottomStrings.Length - 1
				textWidth = doc.MeasureDirectText(_bottomStrings(i), Nothing, f).Width
				doc.RenderDirectText(rect.X + CInt(((rect.Width - textWidth) / 2)), posY + lineHeight * i, _bottomStrings(i), textWidth, f, col, 2)
			Next i
		End If

		If (_leftStrings.Length > 0) Then
			Dim lineHeight As Integer
			Dim posY As Integer
			Dim posX As Integer
			Dim i As Integer
			Dim strWidth As Integer

			lineHeight = Font.Height
			posY = rect.Y + CInt(rect.Height / 2) - CInt(lineHeight * _leftStrings.Length / 2)
			posX = rect.X
			For i = 0 To _leftStrings.Length - 1
				strWidth = doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width
				If (rect.X - strWidth < posX) Then
					posX = rect.X - strWidth
				End If
			Next i
			For i = 0 To _leftStrings.Length - 1
				strWidth = doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width
				doc.RenderDirectText(posX, posY + lineHeight * i, _leftStrings(i), strWidth, f, col, 0)
			Next i
		End If

		If (_rightStrings.Length > 0) Then
			Dim lineHeight As Integer
			Dim posY As Integer
			Dim i As Integer
			Dim posX As Integer
			Dim strWidth As Integer

			lineHeight = Font.Height
			posY = rect.Y + CInt(rect.Height / 2) - CInt(lineHeight * _rightStrings.Length / 2)
			posX = rect.X + rect.Width
			For i = 0 To _rightStrings.Length - 1
				strWidth = doc.MeasureDirectText(_rightStrings(i), Nothing, f).Width
				doc.RenderDirectText(posX, posY + lineHeight * i, _rightStrings(i), strWidth, f, col, 0)
			Next i
		End If
	End Sub

#End Region

#Region "Ereignisbehandlung"

    ''' <summary>
    ''' Selecting the element shows every child element and brings it to the front; deselecting
    ''' hides the children again.
    ''' </summary>
    Private Sub RTSumPoint_SelectedChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.SelectedChanged
        If Selected Then
            For Each ge As GraphicElement In GraphicElements
                ge.Visible = True
            Next
            If Not Document Is Nothing Then
                Document.ToFront(Me)
            End If
        Else
            For Each ge As GraphicElement In GraphicElements
                ge.Visible = False
            Next
        End If
    End Sub

	''' <summary>
	''' Hover shows the connection points only when the element is not selected, since selection
	''' already shows them; the refresh makes the change visible at once.
	''' </summary>
	Private Sub RTSumPoint_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseEnter
		If Not Selected Then
			For Each cp As ConnectionPoint In ConnectionPoints
				cp.Visible = True
			Next
            If Not Document Is Nothing Then
                Document.Refresh()
            End If
        End If
    End Sub

	''' <summary>
	''' Hides the points again when the mouse leaves, unless the element is selected.
	''' </summary>
	Private Sub RTSumPoint_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseLeave
		If Not Selected Then
			For Each cp As ConnectionPoint In ConnectionPoints
				cp.Visible = False
			Next
            If Not Document Is Nothing Then
                Document.Refresh()
            End If
        End If
    End Sub

    Private Sub RTSumPoint_Connecting(ByVal sender As Object, ByVal e As GraphicEditorLibIII.ConnectionEventArgs) Handles MyBase.Connecting
        Dim edge As PathElement = CType(e.pp.Parent, PathElement)
    End Sub

    ''' <summary>
    ''' A drag over the element cancels any pending hide from the timer and shows the points so a
    ''' connection can be dropped on them.
    ''' </summary>
    Private Sub RTSumPoint_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.DragEnter
        connectionPointTimer.Stop()
        If Not Selected Then
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = True
            Next
            If Not Document Is Nothing Then
                Document.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts the delay instead of hiding at once; a DragEnter within the interval stops it and
    ''' keeps the points visible.
    ''' </summary>
    Private Sub RTSumPoint_DragLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.DragLeave
        If Not Selected Then
            connectionPointTimer.Start()
        End If
    End Sub

    Private Sub RTSumPoint_DragEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal exclude As GraphicEditorLibIII.GraphicElement) Handles MyBase.DragEnd
        If Not Selected Then
            connectionPointTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stops the timer first so it fires only once per start, then hides the points unless the
    ''' element has been selected in the meantime.
    ''' </summary>
    Private Sub connectionPointTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles connectionPointTimer.Tick
        connectionPointTimer.Stop()
        If Not Selected Then
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = False
            Next
            Document.Refresh()
        End If
    End Sub

    Private Sub RTSumPoint_OpeningContextMenu(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal cm As C1.Win.C1Command.C1ContextMenu, ByVal menuX As Integer, ByVal menuY As Integer) Handles MyBase.OpeningContextMenu
        Dim s As String = "RTOutput - " + sender.ID

    End Sub
#End Region

#Region "Save / Load"

    ''' <summary>
    ''' After the base attributes, writes the label sides as enum integers and the transformation
    ''' number as text.
    ''' </summary>
    Public Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)
        writer.WriteAttributeString("showID", CInt(_showID).ToString)
        writer.WriteAttributeString("showName", CInt(_showName).ToString)
        writer.WriteAttributeString("transformationIDNum", "" + CStr(TransformationIDNumber))
    End Sub

    ''' <summary>
    ''' Absent attributes keep their current values. Present ones must be integer text, because
    ''' Integer.Parse throws otherwise. The label arrays are not stored, so postLoadingXML rebuilds
    ''' them.
    ''' </summary>
    Public Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        If Not reader.GetAttribute("showID") Is Nothing Then
            _showID = CType(Integer.Parse(reader.GetAttribute("showID")), TextAlignment)
        End If
        If Not reader.GetAttribute("showName") Is Nothing Then
            _showName = CType(Integer.Parse(reader.GetAttribute("showName")), TextAlignment)
        End If
        If Not reader.GetAttribute("transformationIDNum") Is Nothing Then
            TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))
        End If
    End Sub

    ''' <summary>
    ''' Runs once loading is done. It binds the point fields to the loaded connection points so
    ''' Resize can move them, then rebuilds the label lines from the loaded sides, ID and name.
    ''' </summary>
    Public Overrides Sub postLoadingXML()
        attachConnectionPoints()
        updateInfoStrings()
    End Sub

#End Region

#Region "Klonen"

    ''' <summary>
    ''' Copies this element's settings onto the element passed as master; Clone passes the new copy
    ''' here. It rebinds that element's points, sets both sides and their dropdowns, rebuilds its
    ''' labels and copies the transformation number.
    ''' </summary>
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicEditorLibIII.GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim rtmaster As RTOutput = CType(master, RTOutput)
        With rtmaster
            .attachConnectionPoints()
            ._showID = _showID
            ._showName = _showName
            If Not .PropertyListEntryShowID Is Nothing Then
                .PropertyListEntryShowID.Value = .PropertyListEntryShowID.ListProperty.Items(_showID)
            End If
            If Not .PropertyListEntryShowName Is Nothing Then
                .PropertyListEntryShowName.Value = .PropertyListEntryShowName.ListProperty.Items(_showName)
            End If
            .updateInfoStrings()
            .TransformationIDNumber = TransformationIDNumber
        End With
    End Sub

    ''' <summary>
    ''' Creates the copy in the same document, registers it as CloneHolder, then fills it through
    ''' CloneDataImpl.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim newGe As New RTOutput(Document)
        CloneHolder = newGe
        CloneDataImpl(newGe)
        Return newGe
    End Function

#End Region

    ''' <summary>
    ''' Keeps the points on the edge midpoints and skips points that are not yet bound. The halves
    ''' are converted to Integer with banker's rounding: Width 41 gives 20.5, which becomes 20,
    ''' while Width 43 gives 21.5, which becomes 22.
    ''' </summary>
    Private Sub RTOutput_Resize(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Not topCP Is Nothing Then
            topCP.MidPoint = New Point(Width / 2, 0)
        End If
        If Not leftCP Is Nothing Then
            leftCP.MidPoint = New Point(0, Height / 2)
        End If
        If Not rightCP Is Nothing Then
            rightCP.MidPoint = New Point(Width, Height / 2)
        End If
        If Not bottomCP Is Nothing Then
            bottomCP.MidPoint = New Point(Width / 2, Height)
        End If
    End Sub

    Public Property TransformationIDNumber() As Integer
        Get
            Return _transformationIDNumber
        End Get
        Set(ByVal Value As Integer)
            _transformationIDNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the inner transformation ID by placing TransformationIDNumber between a fixed prefix
    ''' and suffix; the other functions below start from this string.
    ''' </summary>
    Public Function getInnerTransformationID() As String
        Dim s As String
        s = "\!\(y\_" + CStr(TransformationIDNumber) + "\)"
        Return s
    End Function

    ''' <summary>
    ''' Produces the inner ID, then " -&gt; ", then the element ID.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToID() As String
        Dim s As String
        s = getInnerTransformationID() + " -> " + ID

        Return s
    End Function

    ''' <summary>
    ''' Uses the name when it is set and non-empty. Otherwise it falls back to the inner ID's prefix
    ''' and suffix wrapped around the element ID instead of the number.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToName() As String
        Dim s As String
        s = getInnerTransformationID() + " -> "
        If Not Name Is Nothing AndAlso Name.Length > 0 Then
            s += Name
        Else
            s += "\!\(y\_" + ID + "\)"
        End If
        Return s
    End Function

    ''' <summary>
    ''' Maps the inner ID to a fixed-format string built around the element ID.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToTransferFunctionID() As String
        Dim s As String
        s = getInnerTransformationID() + " -> " + "\!\(Y" + _
        "\+_\_" + ID + "\)"
        Return s
    End Function

    ''' <summary>
    ''' The labels show ID and name, so this handler and OnNameChanged rebuild them after the base
    ''' handling.
    ''' </summary>
    Public Overrides Sub OnIDChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs)
        MyBase.OnIDChanged(sender, e)

        updateInfoStrings()
    End Sub

    Public Overrides Sub OnNameChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs)
        MyBase.OnNameChanged(sender, e)

        updateInfoStrings()
    End Sub

End Class
