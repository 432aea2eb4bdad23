' RTPictureBox is a resizable element in a graphic document that shows a bitmap, or an outlined
' box with crossed diagonals when it has no image. The image is chosen through a text-plus-button
' property entry: typing a path or picking a file loads a private copy into _originalImage and
' sizes the element to match. _imagePath records which source is current. Eight round selection
' points sit on the corners and edge midpoints; they are shown only while the element is selected
' and are moved on every resize. Saving embeds the image in the XML as a PNG string; loading
' decodes it, and postLoadingXML then reattaches the handles and refreshes the property text.
Imports GraphicEditorLibIII
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Class RTPictureBox
    Inherits GraphicEditorLibIII.BaseElement

    Private Const INTERN As String = "[Intern]"
    Private Const KEIN As String = "[Kein]"

    ''' <summary>
    ''' Resize handles in element-local coordinates. They may be Nothing until they are created or
    ''' reattached, which is why the Resize handler checks each one.
    ''' </summary>
    Friend topleftSP As RoundSelectionPoint
    Friend topSP As RoundSelectionPoint
    Friend toprightSP As RoundSelectionPoint
    Friend leftSP As RoundSelectionPoint
    Friend rightSP As RoundSelectionPoint
    Friend bottomleftSP As RoundSelectionPoint
    Friend bottomSP As RoundSelectionPoint
    Friend bottomrightSP As RoundSelectionPoint

    ''' <summary>
    ''' Private in-memory picture owned by this element. It is disposed when loadImage replaces it
    ''' or when the element is disposed.
    ''' </summary>
    Friend _originalImage As Image = Nothing
    ''' <summary>
    ''' Holds a file path, INTERN when the image came from a saved document, or KEIN when there is
    ''' no image.
    ''' </summary>
    Friend _imagePath As String = KEIN
    ''' <summary>
    ''' True scales the image to fill the element; False draws it at natural size, clipped to the
    ''' element.
    ''' </summary>
    Friend _strechImage As Boolean = True

    Public Sub New()
        MyBase.New()
        createAll()
    End Sub

    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

    Sub createAll()
        ForeColor = Color.Black
        SelectedForeColor = Color.Black
        HoverForeColor = Color.Black
        BackColor = Color.White
        SelectedBackColor = Color.Yellow
        HoverBackColor = Color.Yellow
        Size = New Size(120, 60)
        Resizable = True

    End Sub

    Sub initializeComponents()
        Dim sp As RoundSelectionPoint

        sp = New RoundSelectionPoint(Document, ResizeDirection.TopLeft, Me)
        sp.MidPoint = New Point(0, 0)
        sp.Visible = True
        GraphicElements.Add(sp)
        topleftSP = sp

        sp = New RoundSelectionPoint(Document, ResizeDirection.Top, Me)
        sp.MidPoint = New Point(CInt(Width / 2), 0)
        sp.Visible = True
        GraphicElements.Add(sp)
        topSP = sp

        sp = New RoundSelectionPoint(Document, ResizeDirection.TopRight, Me)
        sp.MidPoint = New Point(Width, 0)
        sp.Visible = True
        GraphicElements.Add(sp)
        toprightSP = sp

        sp = New RoundSelectionPoint(Document, ResizeDirection.Left, Me)
        sp.MidPoint = New Point(0, CInt(Height / 2))
        sp.Visible = True
        GraphicElements.Add(sp)
        leftSP = sp

        sp = New RoundSelectionPoint(Document, ResizeDirection.Right, Me)
        sp.MidPoint = New Point(Width, CInt(Height / 2))
        sp.Visible = True
        GraphicElements.Add(sp)
        rightSP = sp

        sp = New RoundSelectionPoint(Document, ResizeDirection.BottomLeft, Me)
        sp.MidPoint = New Point(0, Height)
        sp.Visible = True
        GraphicElements.Add(sp)
        bottomleftSP = sp

        sp = New RoundSelectionPoint(Document, ResizeDirection.Bottom, Me)
        sp.MidPoint = New Point(CInt(Width / 2), Height)
        sp.Visible = True
        GraphicElements.Add(sp)
        bottomSP = sp

        sp = New RoundSelectionPoint(Document, ResizeDirection.BottomRight, Me)
        sp.MidPoint = New Point(Width, Height)
        sp.Visible = True
        GraphicElements.Add(sp)
        bottomrightSP = sp

    End Sub

    ''' <summary>
    ''' Rebuilds the handle fields from the first eight child elements after loading or cloning.
    ''' This depends on initializeComponents adding the handles in the order top-left, top,
    ''' top-right, left, right, bottom-left, bottom, bottom-right. With fewer than eight children,
    ''' the fields are left unchanged.
    ''' </summary>
    Friend Sub attachSelectionPoints()
        If (GraphicElements.Count >= 8) Then
            topleftSP = CType(GraphicElements(0), RoundSelectionPoint)
            topSP = CType(GraphicElements(1), RoundSelectionPoint)
            toprightSP = CType(GraphicElements(2), RoundSelectionPoint)
            leftSP = CType(GraphicElements(3), RoundSelectionPoint)
            rightSP = CType(GraphicElements(4), RoundSelectionPoint)
            bottomleftSP = CType(GraphicElements(5), RoundSelectionPoint)
            bottomSP = CType(GraphicElements(6), RoundSelectionPoint)
            bottomrightSP = CType(GraphicElements(7), RoundSelectionPoint)
        End If
    End Sub

    Overrides Sub Dispose()
        topleftSP = Nothing
        topSP = Nothing
        toprightSP = Nothing
        leftSP = Nothing
        rightSP = Nothing
        bottomleftSP = Nothing
        bottomSP = Nothing
        bottomrightSP = Nothing
        If (_originalImage IsNot Nothing) Then
            _originalImage.Dispose()
            _originalImage = Nothing
        End If
        MyBase.Dispose()
    End Sub

    Friend WithEvents _entryImagePath As PropertyTextActionEntry

    Public Property PropertyTextActionEntryImagePath() As PropertyTextActionEntry
        Get
            Return _entryImagePath
        End Get
        Set(ByVal propertyTextActionEntry As PropertyTextActionEntry)
            _entryImagePath = propertyTextActionEntry
        End Set
    End Property

    ''' <summary>
    ''' The file is copied into a new Bitmap and the file image is disposed by Using, which releases
    ''' the file lock that Image.FromFile holds. If FromFile throws, the previous image stays in
    ''' place because it is disposed only after the new one exists.
    ''' </summary>
    Sub loadImage(ByVal path As String)
        Dim oldImage As Image = _originalImage
        Using fileImage As Image = Image.FromFile(path)
            _originalImage = New Bitmap(fileImage)
        End Using
        If (oldImage IsNot Nothing) Then oldImage.Dispose()
        ' The size is one pixel less than the image because painting targets Width + 1 by Height +
        ' 1. For example, a 200×100 image gives a size of 199×99 and a destination of exactly
        ' 200×100.
        Size = New Size(_originalImage.Width - 1, _originalImage.Height - 1)
        _strechImage = True
    End Sub

    ''' <summary>
    ''' Handles typed input. INTERN is accepted only while an image exists; otherwise the text is
    ''' treated as a path. A path must exist and end in .png or .bmp (case ignored). Anything else,
    ''' including an exception from File.Exists, resets the value to KEIN in the field, the entry
    ''' text and the event value. The INTERN branch skips the refresh and the dirty notification.
    ''' </summary>
    Private Sub _entryImagePath_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryImagePath.PropertyChanged
        Dim oldVal As String = _imagePath

        If (CStr(e.newValue).Trim().Equals(INTERN) AndAlso _originalImage IsNot Nothing) Then
            e.newValue = INTERN
            _imagePath = INTERN
        Else

            Dim fileok As Boolean = True

            Try
                fileok = System.IO.File.Exists(CType(e.newValue, String))
            Catch ex As Exception
                fileok = False
            End Try

            If (fileok) Then
                Dim str As String = CType(e.newValue, String)
                fileok = (str.EndsWith(".png", System.StringComparison.OrdinalIgnoreCase) OrElse _
                    str.EndsWith(".bmp", System.StringComparison.OrdinalIgnoreCase))
                If (fileok) Then
                    _imagePath = str
                    Me.loadImage(_imagePath)
                End If
            End If

            If (Not fileok) Then
                _originalImage = Nothing
                _imagePath = KEIN
                _entryImagePath.TextProperty.Text = _imagePath

                e.newValue = _imagePath
            End If

            If (Me.Document IsNot Nothing) Then
                Document.Refresh()
                ' The dirty notification fires only when the path actually changed, so re-entering
                ' the same file does not mark the document modified.
                If (Not oldVal.Equals(_imagePath)) Then
                    Me.Document.fireDirtyChangePropertyChangedEvent("PictureChange")

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads an image through a file dialog. Cancelling leaves the path and image unchanged, so the
    ''' dirty check below then finds no change.
    ''' </summary>
    Private Sub _entryImagePath_ActionClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _entryImagePath.ActionClick
        Dim oldVal As String = _imagePath
        Dim ofd As New OpenFileDialog()
        With ofd
            .Title = "Bild laden"
            .Filter = "Portable Network Graphics *.png|*.png|Bitmap *.bmp|*.bmp"
            .DefaultExt = ".png"
        End With

        Dim result As DialogResult = ofd.ShowDialog(Me.Document)
        If (result = Windows.Forms.DialogResult.OK) Then
            _imagePath = ofd.FileName
            _entryImagePath.TextProperty.Text = _imagePath
            Me.loadImage(_imagePath)
        End If

        ofd.Dispose()

        If (Me.Document IsNot Nothing) Then
            Document.Refresh()
            If (Not oldVal.Equals(_imagePath)) Then
                Me.Document.fireDirtyChangePropertyChangedEvent("PictureChange")
            End If
        End If
    End Sub

    Overrides Sub createProperties()
        MyBase.createProperties()

        ' Adds the image entry to the general category with KEIN as its initial text.
        PropertyTextActionEntryImagePath = New PropertyTextActionEntry _
            (Nothing, "Bild", _
            KEIN)
        With PropertyCategoryAllgemein
            .addElement(PropertyTextActionEntryImagePath)
        End With

    End Sub

    ''' <summary>
    ''' Keeps the handles on the outline. Midpoints use CInt, which rounds half to even; for
    ''' example, a width of 121 gives 60.5, which becomes 60.
    ''' </summary>
    Private Sub RTPictureBox_Resize(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.Resize
        If (topleftSP IsNot Nothing) Then
            topleftSP.MidPoint = New Point(0, 0)
        End If
        If (topSP IsNot Nothing) Then
            topSP.MidPoint = New Point(CInt(Width / 2), 0)
        End If
        If (toprightSP IsNot Nothing) Then
            toprightSP.MidPoint = New Point(Width, 0)
        End If
        If (leftSP IsNot Nothing) Then
            leftSP.MidPoint = New Point(0, CInt(Height / 2))
        End If
        If (rightSP IsNot Nothing) Then
            rightSP.MidPoint = New Point(Width, CInt(Height / 2))
        End If
        If (bottomleftSP IsNot Nothing) Then
            bottomleftSP.MidPoint = New Point(0, Height)
        End If
        If (bottomSP IsNot Nothing) Then
            bottomSP.MidPoint = New Point(CInt(Width / 2), Height)
        End If
        If (bottomrightSP IsNot Nothing) Then
            bottomrightSP.MidPoint = New Point(Width, Height)
        End If
    End Sub

    ''' <summary>
    ''' Restores the image's natural size, using the same minus-one convention as loadImage.
    ''' </summary>
    Private Sub RTElement_DoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.DoubleClick
        If (Me._originalImage IsNot Nothing) Then
            Me.Size = New Size(_originalImage.Width - 1, _originalImage.Height - 1)
        End If
    End Sub

    ''' <summary>
    ''' Shows the child handles and brings the element to the front when it is selected; hides them
    ''' when it is deselected.
    ''' </summary>
    Private Sub RTPictureBox_SelectedChanged(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.SelectedChanged
        If Me.Selected Then
            Dim ele As GraphicElement
            For Each ele In Me.GraphicElements
                ele.Visible = True
            Next
            Document.ToFront(Me)
        Else
            Dim ele As GraphicElement
            For Each ele In GraphicElements
                ele.Visible = False
            Next
        End If
    End Sub


    ''' <summary>
    ''' Used as the DrawImageAbort callback. With no body it returns False, so drawing is never
    ''' cancelled.
    ''' </summary>
    Private Function dummyAbort(ByVal ptr As IntPtr) As Boolean

    End Function

    Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics

        Dim foreCol As Color
        Dim backCol As Color

        ' Hover or dragging takes priority over selection, which takes priority over the normal
        ' colors.
        If (isMouseInside OrElse isDragging) Then
            foreCol = HoverForeColor
            backCol = HoverBackColor
        ElseIf (Selected) Then
            foreCol = SelectedForeColor
            backCol = SelectedBackColor
        Else
            foreCol = ForeColor
            backCol = BackColor
        End If

        Dim myPen As Pen = New System.Drawing.Pen(foreCol, 1)

        Using backBrush As New SolidBrush(backCol)
            g.FillRectangle(backBrush, New Rectangle(0, 0, Width, Height))
        End Using
        If (_originalImage Is Nothing) Then
            g.DrawRectangle(myPen, New Rectangle(0, 0, Width, Height))
            g.DrawLine(myPen, 0, 0, Width, Height)
            g.DrawLine(myPen, 0, Height, Width, 0)
        Else
            ' Clips to the element rectangle plus one pixel, so an unscaled large image cannot
            ' spill over neighbouring elements.
            Using clipRegion As New Region(New Rectangle(0, 0, Width + 1, Height + 1))
                g.Clip = clipRegion
            End Using
            If _strechImage Then
                Dim myImageAttribute As New Imaging.ImageAttributes()
                ' Maps the whole source image onto Width + 1 by Height + 1, matching the size set
                ' in loadImage.
                g.DrawImage(_originalImage, New Rectangle(0, 0, Width + 1, Height + 1), 0, 0, _originalImage.Width, _originalImage.Height, GraphicsUnit.Pixel, myImageAttribute, New Graphics.DrawImageAbort(AddressOf dummyAbort))
                myImageAttribute.Dispose()

            Else
                g.DrawImage(_originalImage, 0, 0)
            End If
            ' A new Region() is infinite, so this removes the clip for later drawing on the same
            ' Graphics.
            Using noClip As New Region()
                g.Clip = noClip
            End Using
        End If
        myPen.Dispose()


    End Sub

    ''' <summary>
    ''' The element's hit and draw region is its plain bounding rectangle.
    ''' </summary>
    Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)

        grPath.AddRectangle(New Rectangle(0, 0, Width, Height))

    End Sub

    Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim foreCol As Color
        Dim backCol As Color


        If (isMouseInside OrElse isDragging) Then
            foreCol = HoverForeColor
            backCol = HoverBackColor
        ElseIf (Selected) Then
            foreCol = SelectedForeColor
            backCol = SelectedBackColor
        Else
            foreCol = ForeColor
            backCol = BackColor
        End If

        ' Print coordinates are relative to the caller's offsets; for example, X = 150 with
        ' offsetX = 100 prints at 50.
        Dim printX As Integer = Me.X - offsetX
        Dim printY As Integer = Me.Y - offsetY

        If (_originalImage Is Nothing) Then

            doc.RenderDirectRectangle(printX, printY, _
                     printX + Width, printY + Height, _
                     foreCol, 1, backCol)
            doc.RenderDirectLine(printX, printY, printX + Width, printY + Height, foreCol, 1)

            doc.RenderDirectLine(printX, printY + Height, printX + Width, printY, foreCol, 1)

        Else
            If _strechImage Then
                ' Renders into a Width×Height bitmap. The Width + 1 destination puts the last row
                ' and column just outside that bitmap.
                Dim strechedOriginalImage As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
                Dim g As Graphics = Graphics.FromImage(strechedOriginalImage)
                Dim myImageAttribute As New Imaging.ImageAttributes()
                g.DrawImage(_originalImage, New Rectangle(0, 0, Width + 1, Height + 1), 0, 0, _originalImage.Width, _originalImage.Height, GraphicsUnit.Pixel, myImageAttribute, New Graphics.DrawImageAbort(AddressOf dummyAbort))

                g.Dispose()
                myImageAttribute.Dispose()
                Dim s As New C1.C1PrintDocument.C1DocStyle(doc)
                doc.RenderDirectImage(printX, printY, strechedOriginalImage, Width, Height, s)
            Else
                ' This Bitmap constructor scales the image to Width×Height, so the printed picture
                ' is sized to the element in this branch too.
                Dim strechedOriginalImage As New Bitmap(_originalImage, Width, Height)
                Dim s As New C1.C1PrintDocument.C1DocStyle(doc)
                doc.RenderDirectImage(printX, printY, strechedOriginalImage)
            End If

        End If

    End Sub

    Function convertStringToImage(ByVal inp As String) As Image
        ' An empty string means no image.
        If (inp.Length = 0) Then Return Nothing

        ' The string holds the PNG bytes mapped one-to-one through code page 1252. It must be
        ' decoded with the same encoding that convertImageToString used.
        Dim b() As Byte = System.Text.Encoding.GetEncoding(1252).GetBytes(inp)
        Dim buf As New System.IO.MemoryStream(b)
        ' The stream stays open; Image.FromStream requires it to remain open for the image's
        ' lifetime.
        Dim img As Image = Image.FromStream(buf)
        Return img
    End Function

    ''' <summary>
    ''' Encodes the image as PNG and turns each byte into one character, so the data fits in an XML
    ''' attribute. Nothing produces an empty string.
    ''' </summary>
    Function convertImageToString(ByVal img As Image) As String
        If (img Is Nothing) Then Return ""

        Dim buff As New System.IO.MemoryStream(10000)
        img.Save(buff, System.Drawing.Imaging.ImageFormat.Png)
        Dim bytearray() As Byte = buff.GetBuffer()
        Return System.Text.Encoding.GetEncoding(1252).GetString(bytearray)

    End Function

    Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)

        ' Only KEIN or INTERN is written, never a file path, because the image itself is embedded
        ' below. A reloaded element therefore refers to its embedded copy.
        If _imagePath.Equals(KEIN) Then
            writer.WriteAttributeString("imagePath", _imagePath)
        Else
            writer.WriteAttributeString("imagePath", INTERN)
        End If

        writer.WriteAttributeString("strechImage", _strechImage.ToString())
        writer.WriteAttributeString("image", convertImageToString(_originalImage))
    End Sub

    Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        ' Starts by assuming an embedded image and falls back to KEIN when none decodes. A missing
        ' strechImage attribute keeps the current value, which defaults to True.
        _imagePath = INTERN

        If Not reader.GetAttribute("strechImage") Is Nothing Then
            _strechImage = Boolean.Parse(reader.GetAttribute("strechImage"))
        End If
        If Not reader.GetAttribute("image") Is Nothing Then
            _originalImage = convertStringToImage(reader.GetAttribute("image"))
        End If
        If (_originalImage Is Nothing) Then _imagePath = KEIN
    End Sub

    Overrides Sub postLoadingXML()
        ' Runs after the attributes are read: reattaches the handles from the loaded children and
        ' shows the restored path in the property entry.
        attachSelectionPoints()
        If (PropertyTextActionEntryImagePath IsNot Nothing) Then
            PropertyTextActionEntryImagePath.TextProperty.Text = _imagePath
        End If
    End Sub

    ''' <summary>
    ''' The element passed in receives this element's data. The image is cloned so that each element
    ''' owns and disposes its own copy. Without an image, the target's existing image is left as it
    ''' is.
    ''' </summary>
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicEditorLibIII.GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim conv As RTPictureBox = DirectCast(master, RTPictureBox)
        With conv
            .attachSelectionPoints()

            ._imagePath = _imagePath

            If (_originalImage IsNot Nothing) Then
                ._originalImage = CType(_originalImage.Clone(), Image)
            End If
            ._strechImage = _strechImage

            If (.PropertyTextActionEntryImagePath IsNot Nothing) Then
                .PropertyTextActionEntryImagePath.TextProperty.Text = _imagePath
            End If
        End With

    End Sub

    Overrides Function Clone() As Object
        ' CloneHolder is set before the data copy, and the new element shares this element's
        ' document.
        Dim ele As New RTPictureBox(Document)
        CloneHolder = ele
        Me.CloneDataImpl(ele)
        Return ele
    End Function

    Overrides Sub postCloning(ByVal doc As GraphicDocument)
        If (doc Is Nothing) Then Exit Sub


    End Sub

End Class
