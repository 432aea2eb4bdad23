' Replaces ComponentOne's C1.C1PrintDocument for this project: records what is rendered, page by
' page, in 1/100 inch from the top left of the printable area, and plays the pages back to a
' printer, to a preview (through a PrintDocument) or into a PDF file (through PDFsharp).
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.IO

Namespace C1.C1PrintDocument

  Public Enum UnitTypeEnum
    Pixel = 0
    Inch = 1
    Mm = 2
    Cm = 3
    Point = 4
    Twip = 5
    Document = 6
    Display = 7
  End Enum

  Public Enum AlignHorzEnum
    Left = 0
    Right = 1
    Center = 2
    Justify = 3
  End Enum

  Public Enum ImageAlignHorzEnum
    Left = 0
    Right = 1
    Center = 2
  End Enum

  Public Enum ImageAlignVertEnum
    Top = 0
    Bottom = 1
    Center = 2
  End Enum

  ''' <summary>A style argument of RenderDirectImage; the default style draws the image as it is.</summary>
  Public Class C1DocStyle
    Public Sub New(ByVal doc As C1PrintDocument)
    End Sub
  End Class

  ''' <summary>How an image is placed in its box: alignment, stretching, aspect ratio, tiling.</summary>
  Public Class ImageAlignDef
    Public AlignHorz As ImageAlignHorzEnum
    Public AlignVert As ImageAlignVertEnum
    Public StretchHorz As Boolean
    Public StretchVert As Boolean
    Public KeepAspectRatio As Boolean
    Public TileHorz As Boolean
    Public TileVert As Boolean

    Public Sub New(ByVal alignHorz As ImageAlignHorzEnum, ByVal alignVert As ImageAlignVertEnum, ByVal stretchHorz As Boolean, ByVal stretchVert As Boolean, ByVal keepAspectRatio As Boolean, ByVal tileHorz As Boolean, ByVal tileVert As Boolean)
      Me.AlignHorz = alignHorz
      Me.AlignVert = alignVert
      Me.StretchHorz = stretchHorz
      Me.StretchVert = stretchVert
      Me.KeepAspectRatio = keepAspectRatio
      Me.TileHorz = tileHorz
      Me.TileVert = tileVert
    End Sub
  End Class

  Public Class C1PrintDocument
    Private _pages As New List(Of List(Of Action(Of Graphics)))()
    Private Shared _measure As Graphics = measureGraphics()

    Public Property PageSettings As PageSettings
    Public Property DefaultUnit As UnitTypeEnum

    ''' <summary>The number of recorded pages.</summary>
    Public ReadOnly Property PageCount() As Integer
      Get
        Return _pages.Count
      End Get
    End Property

    Public Sub StartDoc()
      _pages.Clear()
      _pages.Add(New List(Of Action(Of Graphics))())
    End Sub

    Public Sub EndDoc()
    End Sub

    Public Sub NewPage()
      _pages.Add(New List(Of Action(Of Graphics))())
    End Sub

    Private Sub record(ByVal op As Action(Of Graphics))
      If _pages.Count = 0 Then StartDoc()
      _pages(_pages.Count - 1).Add(op)
    End Sub

    Private Shared Function makePen(ByVal color As Color, ByVal width As Double) As Pen
      Return New Pen(color, CSng(width))
    End Function

    ''' <summary>A rectangle given by two corners, outlined and filled.</summary>
    Public Sub RenderDirectRectangle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal lineColor As Color, ByVal lineWidth As Double, ByVal fillColor As Color)
      Dim r As New RectangleF(CSng(Math.Min(x1, x2)), CSng(Math.Min(y1, y2)), CSng(Math.Abs(x2 - x1)), CSng(Math.Abs(y2 - y1)))
      record(Sub(g)
               Using b As New SolidBrush(fillColor)
                 g.FillRectangle(b, r)
               End Using
               Using p As Pen = makePen(lineColor, lineWidth)
                 g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
               End Using
             End Sub)
    End Sub

    ''' <summary>An ellipse in the box x, y, width, height, outlined and filled.</summary>
    Public Sub RenderDirectEllipse(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double, ByVal lineColor As Color, ByVal lineWidth As Double, ByVal fillColor As Color)
      Dim r As New RectangleF(CSng(x), CSng(y), CSng(width), CSng(height))
      record(Sub(g)
               Using b As New SolidBrush(fillColor)
                 g.FillEllipse(b, r)
               End Using
               Using p As Pen = makePen(lineColor, lineWidth)
                 g.DrawEllipse(p, r)
               End Using
             End Sub)
    End Sub

    Public Sub RenderDirectLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal color As Color, ByVal width As Double)
      record(Sub(g)
               Using p As Pen = makePen(color, width)
                 g.DrawLine(p, CSng(x1), CSng(y1), CSng(x2), CSng(y2))
               End Using
             End Sub)
    End Sub

    Public Sub RenderDirectPolygon(ByVal points As Point(), ByVal lineColor As Color, ByVal lineWidth As Double, ByVal fillColor As Color)
      Dim pts As Point() = CType(points.Clone(), Point())
      record(Sub(g)
               Using b As New SolidBrush(fillColor)
                 g.FillPolygon(b, pts)
               End Using
               Using p As Pen = makePen(lineColor, lineWidth)
                 g.DrawPolygon(p, pts)
               End Using
             End Sub)
    End Sub

    Public Sub RenderDirectPolyline(ByVal points As Point(), ByVal color As Color, ByVal width As Double)
      Dim pts As Point() = CType(points.Clone(), Point())
      record(Sub(g)
               Using p As Pen = makePen(color, width)
                 g.DrawLines(p, pts)
               End Using
             End Sub)
    End Sub

    Private Shared Function makeFormat(ByVal align As AlignHorzEnum) As StringFormat
      Dim f As New StringFormat()
      Select Case align
        Case AlignHorzEnum.Center : f.Alignment = StringAlignment.Center
        Case AlignHorzEnum.Right : f.Alignment = StringAlignment.Far
        Case Else : f.Alignment = StringAlignment.Near
      End Select
      Return f
    End Function

    Private Shared Function measureGraphics() As Graphics
      Return Graphics.FromImage(New Bitmap(1, 1))
    End Function

    ''' <summary>The font sized in document units, so it scales with the page like everything else.</summary>
    Private Shared Function documentFont(ByVal font As Font) As Font
      Return New Font(font.FontFamily, font.SizeInPoints * 100.0F / 72.0F, font.Style, GraphicsUnit.Pixel)
    End Function

    ''' <summary>The size of a text in document units; a width above zero wraps the text.</summary>
    Public Function MeasureDirectText(ByVal text As String, ByVal width As Double, ByVal font As Font) As SizeF
      Dim size As SizeF
      Using f As Font = documentFont(font)
        SyncLock _measure
          If width > 0 Then size = _measure.MeasureString(text, f, CInt(width)) Else size = _measure.MeasureString(text, f)
        End SyncLock
      End Using
      ' Rounded up, so that a text rendered into a box of the measured width is not wrapped.
      Return New SizeF(CSng(Math.Ceiling(size.Width) + 1), CSng(Math.Ceiling(size.Height)))
    End Function

    ''' <summary>A text in a box width wide from x, y, aligned in that box; its height follows the text.</summary>
    Public Sub RenderDirectText(ByVal x As Double, ByVal y As Double, ByVal text As String, ByVal width As Double, ByVal font As Font, ByVal color As Color, ByVal align As AlignHorzEnum)
      Dim f As Font = documentFont(font)
      record(Sub(g)
               Using b As New SolidBrush(color), sf As StringFormat = makeFormat(align)
                 If width > 0 Then
                   g.DrawString(text, f, b, New RectangleF(CSng(x), CSng(y), CSng(width), 100000.0F), sf)
                 Else
                   g.DrawString(text, f, b, CSng(x), CSng(y))
                 End If
               End Using
             End Sub)
    End Sub

    ''' <summary>An image at its natural size, one image pixel to one document unit.</summary>
    Public Sub RenderDirectImage(ByVal x As Double, ByVal y As Double, ByVal img As Image)
      If img Is Nothing Then Return
      RenderDirectImage(x, y, img, img.Width, img.Height, CType(Nothing, C1DocStyle))
    End Sub

    ''' <summary>An image stretched into the box x, y, width, height.</summary>
    Public Sub RenderDirectImage(ByVal x As Double, ByVal y As Double, ByVal img As Image, ByVal width As Double, ByVal height As Double, ByVal style As C1DocStyle)
      If img Is Nothing Then Return
      Dim copy As Image = CType(img.Clone(), Image)
      Dim r As New RectangleF(CSng(x), CSng(y), CSng(width), CSng(height))
      record(Sub(g) g.DrawImage(copy, r))
    End Sub

    ''' <summary>An image placed in the box x, y, width, height as the alignment says.</summary>
    Public Sub RenderDirectImage(ByVal x As Double, ByVal y As Double, ByVal img As Image, ByVal width As Double, ByVal height As Double, ByVal align As ImageAlignDef)
      If img Is Nothing Then Return
      Dim w As Double = img.Width
      Dim h As Double = img.Height
      If align.StretchHorz Then w = width
      If align.StretchVert Then h = height
      If align.KeepAspectRatio AndAlso (align.StretchHorz Or align.StretchVert) AndAlso img.Width > 0 AndAlso img.Height > 0 Then
        Dim scale As Double = Math.Min(w / img.Width, h / img.Height)
        w = img.Width * scale
        h = img.Height * scale
      End If
      Dim left As Double = x
      Dim top As Double = y
      If align.AlignHorz = ImageAlignHorzEnum.Center Then left = x + (width - w) / 2
      If align.AlignHorz = ImageAlignHorzEnum.Right Then left = x + width - w
      If align.AlignVert = ImageAlignVertEnum.Center Then top = y + (height - h) / 2
      If align.AlignVert = ImageAlignVertEnum.Bottom Then top = y + height - h
      RenderDirectImage(left, top, img, w, h, CType(Nothing, C1DocStyle))
    End Sub

    ''' <summary>The paper's size in document units, turned when the page is landscape.</summary>
    Public ReadOnly Property PaperSize() As Size
      Get
        Dim ps As PaperSize = PageSettings.PaperSize
        If PageSettings.Landscape Then Return New Size(ps.Height, ps.Width)
        Return New Size(ps.Width, ps.Height)
      End Get
    End Property

    ''' <summary>
    ''' Draws one page on g with the paper's top left at its origin. What lies outside the margins
    ''' is not drawn.
    ''' </summary>
    Private Sub drawPage(ByVal index As Integer, ByVal g As Graphics)
      Dim m As Margins = PageSettings.Margins
      Dim paper As Size = PaperSize
      g.PageUnit = GraphicsUnit.Pixel
      g.SmoothingMode = SmoothingMode.AntiAlias
      g.ResetTransform()
      g.ScaleTransform(g.DpiX / 100.0F, g.DpiY / 100.0F)
      g.TranslateTransform(m.Left, m.Top)
      g.SetClip(New RectangleF(0, 0, paper.Width - m.Left - m.Right, paper.Height - m.Top - m.Bottom))
      For Each op As Action(Of Graphics) In _pages(index)
        op(g)
      Next
      g.ResetClip()
      g.ResetTransform()
    End Sub

    ''' <summary>A PrintDocument that prints the recorded pages, for printing and for WinForms' preview.</summary>
    Public Function createPrintDocument() As PrintDocument
      Dim pd As New PrintDocument()
      pd.DefaultPageSettings = CType(PageSettings.Clone(), PageSettings)
      pd.PrinterSettings = PageSettings.PrinterSettings
      Dim index As Integer = 0
      AddHandler pd.BeginPrint, Sub(s, e) index = 0
      AddHandler pd.PrintPage, Sub(s, e)
                                 ' Each page goes to the printer as a picture of the paper, in hundredths of an inch
                                 ' from the printable area's corner.
                                 If index < _pages.Count Then
                                   Using bmp As Bitmap = PageAsBitmap(index + 1, 150)
                                     e.Graphics.PageUnit = GraphicsUnit.Display
                                     e.Graphics.DrawImage(bmp, New RectangleF(-e.PageSettings.HardMarginX, -e.PageSettings.HardMarginY, PaperSize.Width, PaperSize.Height))
                                   End Using
                                 End If
                                 index += 1
                                 e.HasMorePages = index < _pages.Count
                               End Sub
      Return pd
    End Function

    ''' <summary>Prints every page on the printer of PageSettings; showDialog asks for a printer first.</summary>
    Public Sub Print(ByVal showDialog As Boolean)
      Dim pd As PrintDocument = createPrintDocument()
      If showDialog Then
        Using dlg As New PrintDialog()
          dlg.Document = pd
          If dlg.ShowDialog() <> DialogResult.OK Then Return
        End Using
      End If
      pd.Print()
    End Sub

    ''' <summary>A picture of page pageNum (from 1) at the given resolution, white where nothing is drawn.</summary>
    Public Function PageAsBitmap(ByVal pageNum As Integer, ByVal dpi As Integer) As Bitmap
      Dim paper As Size = PaperSize
      Dim bmp As New Bitmap(Math.Max(1, CInt(paper.Width * dpi / 100.0)), Math.Max(1, CInt(paper.Height * dpi / 100.0)))
      bmp.SetResolution(dpi, dpi)
      Using g As Graphics = Graphics.FromImage(bmp)
        g.Clear(Color.White)
        drawPage(pageNum - 1, g)
      End Using
      Return bmp
    End Function

    ''' <summary>Writes every page into a PDF file, each page as a picture of the paper's size.</summary>
    Public Sub ExportToPDF(ByVal fileName As String, ByVal showOptions As Boolean)
      Dim paper As Size = PaperSize
      Using pdf As New PdfSharp.Pdf.PdfDocument()
        For i As Integer = 0 To _pages.Count - 1
          Dim page As PdfSharp.Pdf.PdfPage = pdf.AddPage()
          page.Width = PdfSharp.Drawing.XUnit.FromPoint(paper.Width * 0.72)
          page.Height = PdfSharp.Drawing.XUnit.FromPoint(paper.Height * 0.72)
          Using bmp As Bitmap = PageAsBitmap(i + 1, 200), ms As New MemoryStream()
            bmp.Save(ms, Imaging.ImageFormat.Png)
            ms.Position = 0
            Using xg As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page), ximg As PdfSharp.Drawing.XImage = PdfSharp.Drawing.XImage.FromStream(ms)
              xg.DrawImage(ximg, 0, 0, page.Width.Point, page.Height.Point)
            End Using
          End Using
        Next
        pdf.Save(fileName)
      End Using
    End Sub
  End Class

End Namespace
