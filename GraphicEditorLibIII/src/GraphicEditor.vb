' The GraphicEditor control hosts one GraphicDocument as its child control and carries a
' horizontal and a vertical ruler. Most public members forward to that document, then refresh it
' or fire its dirty or selection events. Setting Document rewires everything: the old child is
' cleared, the WithEvents field is swapped so the Handles methods follow the new document, the
' clipboard list and both rulers are handed over, and DocumentChanged is raised. The document's
' dirty, description and file-name events are relayed first through overridable On hooks and then
' re-raised. Loading, importing, saving and exporting go through the document's XML and rendering
' methods. The canApplyMetaData flag, answered in the MetaDataLoaded handler, decides whether a
' file's metadata may be applied.
Imports C1.C1PrintDocument

''' <summary>
''' zentrale Kontrolle
''' </summary>
''' <remarks></remarks>
Partial Public Class GraphicEditor

    ''' <summary>
    ''' Runs InitializeComponent before createAll, so designer-created children already exist when
    ''' createAll runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        createAll()
    End Sub

    ''' <summary>
    ''' Empty; the constructor calls it after InitializeComponent.
    ''' </summary>
    Private Sub createAll()
    End Sub

    Overridable Sub Dispose2(ByVal disposing As Boolean)
    End Sub


    ''' <summary>
    ''' enthält die PaintEC, die in GE.ABC einkopiert wurde
    ''' </summary>
    ''' <remarks></remarks>
    Protected _clipboard As New PaintJobArrayList
    ''' <summary>
    ''' Setting the clipboard also pushes the same list into the attached document, so the editor
    ''' and the document share one list. The Document setter repeats this for every newly attached
    ''' document.
    ''' </summary>
    Public Property Clipboard() As PaintJobArrayList
        Get
            Return _clipboard
        End Get
        Set(ByVal Value As PaintJobArrayList)
            _clipboard = Value
            If Document IsNot Nothing Then
                Document.Clipboard = Value
            End If
        End Set
    End Property


    ' Contained GraphicDocument
    Protected WithEvents doc As GraphicDocument
    ''' <summary>
    ''' These events relay the attached document's own events. The sender is the document, except
    ''' for DocumentChanged, where it is the editor.
    ''' </summary>
    Public Event DescriptionChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    Public Event FileNameChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    Public Event DocumentChanged(ByVal sender As GraphicEditor, ByVal e As System.EventArgs)
    Public Event DirtyChanged(ByVal sender As GraphicDocument, ByVal e As DirtyChangeEventArgs)
    Public Property Document() As GraphicDocument
        Get
            Return doc
        End Get
        Set(ByVal newdoc As GraphicDocument)
            ' Clearing Controls detaches the old document, and any other child control, from this
            ' container.
            Controls.Clear()               ' remove from old container
            ' Because doc is WithEvents, setting it to Nothing unhooks the Handles methods from
            ' the old document. Assigning newdoc below hooks them to the new one.
            doc = Nothing                  ' remove EH old document

            ' add to new container
            If newdoc IsNot Nothing Then
                newdoc.Editor = Me
                Controls.Add(newdoc)
                doc = newdoc              ' Add New EH
                ' The new document gets this editor's clipboard list and both rulers point at it.
                ' When newdoc is Nothing, the rulers keep their previous document.
                doc.Clipboard = Clipboard
                HRuler.Document = doc
                VRuler.Document = doc
            End If

            ' The overridable hook runs before the public event. Both also fire when the document
            ' is cleared to Nothing.
            OnDocumentChanged(Me, New System.EventArgs)
            RaiseEvent DocumentChanged(Me, New System.EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' Empty override point, called by the Document setter before DocumentChanged is raised.
    ''' </summary>
    Public Overridable Sub OnDocumentChanged(ByVal sender As GraphicEditor, ByVal e As System.EventArgs)

    End Sub



    ' Ruler
    ''' <summary>
    ''' horizonatlweb
    ''' </summary>
    Friend WithEvents _hRuler As RulerControl = New RulerControl(RulerOrientation.HORIZONTAL)
    ''' <summary>
    ''' Replacing a ruler binds the new control to this editor and, if a document is attached, to
    ''' that document as its horizontal ruler.
    ''' </summary>
    Public Property HRuler() As RulerControl
        Get
            Return _hRuler
        End Get
        Set(ByVal value As RulerControl)
            _hRuler = value
            If value IsNot Nothing Then
                value.Editor = Me
            End If
            If Document IsNot Nothing Then
                Document.HRulerControl = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' vertikalweb
    ''' </summary>
    Friend WithEvents _vRuler As RulerControl = New RulerControl(RulerOrientation.VERTICAL)
    ''' <summary>
    ''' Mirrors HRuler for the vertical ruler.
    ''' </summary>
    Public Property VRuler() As RulerControl
        Get
            Return _vRuler
        End Get
        Set(ByVal value As RulerControl)
            _vRuler = value
            If value IsNot Nothing Then
                value.Editor = Me
            End If
            If Document IsNot Nothing Then
                Document.VRulerControl = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports True only when both rulers are visible. Setting it applies the same value to both.
    ''' </summary>
    Public Property RulerVisible() As Boolean
        Get
            Return HRuler.Visible AndAlso VRuler.Visible
        End Get
        Set(ByVal value As Boolean)
            HRuler.Visible = value
            VRuler.Visible = value
        End Set
    End Property


    ' scrolling

    Public Property VScrollVisible() As Boolean
        Get
            Return VScroll
        End Get
        Set(ByVal value As Boolean)
            VScroll = value
        End Set
    End Property
    Public Property HScrollVisible() As Boolean
        Get
            Return HScroll
        End Get
        Set(ByVal value As Boolean)
            HScroll = value
        End Set
    End Property

    ' dirty
    Public Property Dirty() As Boolean
        Get
            ' With no document, the editor reports clean and ignores writes. Nothing is passed as
            ' the argument of the document's Dirty property.
            If Document Is Nothing Then Return False
            Return Document.Dirty(Nothing)
        End Get
        Set(ByVal value As Boolean)
            If Document Is Nothing Then Return
            Document.Dirty(Nothing) = value
        End Set
    End Property
    ''' <summary>
    ''' Relays the document's DirtyChanged with the same sender and arguments, hook first, then the
    ''' public event. The description and file-name handlers below follow the same order.
    ''' </summary>
    Private Sub doc_DirtyChanged(ByVal sender As GraphicDocument, ByVal e As DirtyChangeEventArgs) Handles doc.DirtyChanged
        OnDirtyChanged(sender, e)
        RaiseEvent DirtyChanged(sender, e)
    End Sub
    Public Overridable Sub OnDirtyChanged(ByVal sender As GraphicDocument, ByVal e As DirtyChangeEventArgs)

    End Sub

    Public Property Description() As String
        Get
            ' Returns an empty string, and ignores writes, while no document is attached. FileName
            ' behaves the same way.
            If Document Is Nothing Then Return ""
            Return Document.Description
        End Get
        Set(ByVal value As String)
            If Document Is Nothing Then Return
            Document.Description = value
        End Set
    End Property
    Private Sub doc_DescriptionChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs) Handles doc.DescriptionChanged
        OnDescriptionChanged(sender, e)
        RaiseEvent DescriptionChanged(sender, e)
    End Sub
    Public Overridable Sub OnDescriptionChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)

    End Sub

    Public Property FileName() As String
        Get
            If Document Is Nothing Then Return ""
            Return Document.FileName
        End Get
        Set(ByVal value As String)
            If Document Is Nothing Then Return
            Document.FileName = value
        End Set
    End Property
    Private Sub doc_FileNameChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs) Handles doc.FileNameChanged
        OnFileNameChanged(sender, e)
        RaiseEvent FileNameChanged(sender, e)
    End Sub
    Public Overridable Sub OnFileNameChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)

    End Sub

    ' PageSetup
    Public Sub PageSetup()
        Dim p As New PageSetupForm
        With p
            .Document = Document
        End With
        ' Shows the dialog modally. On OK, the form applies its own settings first, then the
        ' document re-applies its page setup and fires a metadata dirty change tagged "PageSetup".
        Dim result As DialogResult = p.ShowDialog()
        If result = DialogResult.OK Then
            p.applyPageSetup()
            Document.applyPageSetup()
            Document.fireDirtyChangeMetaDataChangedEvent("PageSetup")
        End If
        ' The form is disposed whether or not the user confirmed.
        p.Dispose()
    End Sub

    ' PrintPreview
    Friend WithEvents _printPreview As PrintPreviewForm
    ''' <summary>
    ''' Creates a new preview form on each call and stores it in the WithEvents field, so
    ''' PageSettingsChanged events from the most recent preview reach the handler below. The caller
    ''' shows the returned form.
    ''' </summary>
    Public Function PrintPreview() As PrintPreviewForm
        _printPreview = New PrintPreviewForm
        With _printPreview
            .Client = doc
            ' Reads .Client, so it must come after Client is set to doc on the line before.
            .Document = .Client.documentRenderer()
        End With
        Return _printPreview
    End Function

    ''' <summary>
    ''' Changes made in the preview are applied back to the document and marked dirty, the same way
    ''' PageSetup does after OK.
    ''' </summary>
    Private Sub _printPreview_PageSettingsChanged(ByVal sender As PrintPreviewForm, ByVal e As System.EventArgs) Handles _printPreview.PageSettingsChanged
        Document.applyPageSetup()
        Document.fireDirtyChangeMetaDataChangedEvent("PageSetup")
    End Sub

    ' printing
    Public Sub Print()
        ' Renders a fresh C1PrintDocument from the current document on each call. Export to PDF
        ' and the page-bitmap copy use the same renderer.
        Dim primiDoc As C1.C1PrintDocument.C1PrintDocument = Document.documentRenderer
        primiDoc.Print(False)
    End Sub

    ' new document, close document, load, save, save as
    Public Sub NewDocument()
        ' Closing first raises DocumentChanged with no document attached; assigning the new
        ' document raises it a second time.
        CloseDocument()
        Dim newDoc As New GraphicDocument(Me)
        With newDoc
            ' New documents start with a 10x10 grid, the same default as
            ' MetaDataLoadedEventArgs.gridSize.
            .GridSize = New Size(10, 10)
        End With
        Document = newDoc
    End Sub
    Public Sub CloseDocument()
        ' Returns before the setter when nothing is open, so DocumentChanged fires only if a
        ' document was attached.
        If Document Is Nothing Then Return
        Document = Nothing

    End Sub

    ' gridstyle
    Public Property GridSize() As Size
        Get
            ' Needs an attached document; SnapToGrid below has the same requirement.
            Return Document.GridSize
        End Get
        Set(ByVal value As Size)
            Document.GridSize() = value
        End Set
    End Property
    Public Property SnapToGrid() As Boolean
        Get
            Return Document.SnapToGrid()
        End Get
        Set(ByVal value As Boolean)
            Document.SnapToGrid() = value
        End Set
    End Property

    ' loading and saving
    Friend canApplyMetaData As Boolean = True
    Public Sub LoadDocument(ByVal filePath As String)

        ' Existing content is cleared in place. The same GraphicDocument stays attached, so no
        ' DocumentChanged is raised.
        Document.clear()

        ' Set to True so that the MetaDataLoaded handler at the end of the class lets the file's
        ' metadata be applied during loadXML.
        canApplyMetaData = True
        ' loadXML returns the read elements as a separate list. The "Dokument", 1, 0 arguments
        ' match every saveXML call in this class.
        Dim newPJ As PaintJobArrayList = doc.loadXML(filePath, "Dokument", 1, 0)
        ' A Nothing or empty result skips copying, but FileName is still set and the document is
        ' still marked clean.
        If newPJ IsNot Nothing AndAlso newPJ.Count > 0 Then
            newPJ.selectAll()
            With Document
                .deselectAll()
                .Copy(newPJ, .PaintJobs)
                ' SuppessDestroyID is True only while the temporary loaded list is disposed, and
                ' is reset right after.
                .SuppessDestroyID = True
                newPJ.Dispose()
                .SuppessDestroyID = False
                .deselectAll()
                .Refresh()
            End With
        End If
        Document.FileName = filePath
        ' Marking the document clean last overrides any dirty state raised while its content was
        ' copied in.
        Document.Dirty(Nothing) = False


    End Sub
    Public Sub SaveDocument()
        ' Passes Nothing as the element list, where exportXML passes the selection. The document
        ' then goes back to clean.
        Document.saveXML(Document.FileName, Nothing, "Dokument", 1, 0)
        Document.Dirty(Nothing) = False

    End Sub
    Public Sub SaveDocumentAs(ByVal filePath As String)
        ' FileName and the clean state change only after saveXML returns, so a save that throws
        ' leaves the old name and dirty state.
        Document.saveXML(filePath, Nothing, "Dokument", 1, 0)
        Document.FileName = filePath
        Document.Dirty(Nothing) = False
    End Sub
    Public Sub Import(ByVal filePath As String)
        ' Makes the MetaDataLoaded handler report canApply False. The flag stays False until
        ' LoadDocument sets it again.
        canApplyMetaData = False
        Dim newPJ As PaintJobArrayList = doc.loadXML(filePath, "Dokument", 1, 0)
        If newPJ IsNot Nothing AndAlso newPJ.Count > 0 Then
            newPJ.selectAll()
            With Document
                .deselectAll()
                ' pruefe ob etwas zum insertieren da ist
                Dim tempColl As New PaintJobArrayList
                ' Copies of the selected loaded elements go into tempColl instead of straight into
                ' PaintJobs. This way only the new copies are selected and moved afterwards.
                .CopySelectedImpl(newPJ, tempColl)
                ' This is the editor's own deselectAll, which also fires a selection-changed event
                ' and refreshes. It runs before the copies join PaintJobs.
                deselectAll()
                .PaintJobs.AddRange(tempColl)
                For Each g As GraphicElement In tempColl
                    g.SelectAll()
                Next
                ' Every copy is fully selected and then handed to ForceMoveOf, the same step the
                ' hover-add methods use.
                .ForceMoveOf(tempColl.PaintJobs)
                .Refresh()
                ' Unlike LoadDocument, an import leaves the document dirty through a
                ' structure-changed event and does not touch FileName.
                .fireDirtyChangeStructureChangedEvent()
            End With
        End If
    End Sub


    Public Sub exportXML(ByVal filePath As String)
        Dim nodes As ArrayList = Document.getSelectedElements
        ' Writes only the selected elements; a Nothing selection list writes no file.
        If nodes Is Nothing Then Return
        Document.saveXML(filePath, nodes, "Dokument", 1, 0)
    End Sub

    Public Sub exportImage(ByVal filePath As String, ByVal imgFormat As System.Drawing.Imaging.ImageFormat, ByVal backColor As Color)
        ' The image has the document control's pixel size: an 800x600 document gives an 800x600
        ' 32bpp ARGB bitmap. backColor is filled first, then drawOn paints the elements over it
        ' through a PaintEventArgs clipped to the whole area.
        Dim bitmap As Bitmap = New Bitmap(Document.Width, Document.Height, Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bitmap)
        Dim pe As PaintEventArgs = New PaintEventArgs(g, New Rectangle(0, 0, Document.Width, Document.Height))
        Using br As New SolidBrush(backColor)
            g.FillRectangle(br, pe.ClipRectangle)
        End Using
        Document.drawOn(pe)
        bitmap.Save(filePath, imgFormat)
        g.Dispose()
        bitmap.Dispose()
    End Sub
    Public Sub exportPDF(ByVal filePath As String)
        Dim primiDoc As C1.C1PrintDocument.C1PrintDocument = Document.documentRenderer
        ' Uses the same documentRenderer output as Print and the print preview.
        primiDoc.ExportToPDF(filePath, False)
    End Sub

    Public Sub addElement(ByVal ge As GraphicElement)
        ' Each add method calls doEscape before changing PaintJobs. It then appends, snaps if
        ' SnapToGrid is on, fires the structure-changed dirty event and repaints.
        Document.doEscape()
        Document.PaintJobs.Add(ge)
        If SnapToGrid Then ge.doSnapToGrid()
        Document.fireDirtyChangeStructureChangedEvent()
        Refresh()
    End Sub
    Public Sub addElements(ByVal arr As ArrayList)
        Document.doEscape()
        Document.PaintJobs.AddRange(arr)
        If SnapToGrid Then
            For Each ge As GraphicElement In arr
                ge.doSnapToGrid()
            Next
        End If
        Document.fireDirtyChangeStructureChangedEvent()
        Refresh()
    End Sub
    ''' <summary>
    ''' Works like addElement, but the new element becomes the only selection and is handed to
    ''' ForceMoveOf. The selection event also names it.
    ''' </summary>
    Public Sub addElementHover(ByVal ge As GraphicElement)
        Document.doEscape()
        Document.PaintJobs.Add(ge)
        If SnapToGrid Then ge.doSnapToGrid()
        Dim arr As New ArrayList
        arr.Add(ge)
        Document.deselectAll()
        Document.selectElementsIn(arr)
        Document.ForceMoveOf(arr)
        Dim sel As New SelectionChangedEventArgs
        ' Only this method fills element; the other selection events in this class leave it
        ' Nothing.
        sel.element = ge
        Document.fireSelectionChangedEvent(sel)
        Document.fireDirtyChangeStructureChangedEvent()
        Refresh()
    End Sub
    ''' <summary>
    ''' The list version of addElementHover. Its selection event leaves element Nothing because
    ''' several elements are added.
    ''' </summary>
    Public Sub addElementsHover(ByVal arr As ArrayList)
        Document.doEscape()
        Document.PaintJobs.AddRange(arr)
        If SnapToGrid Then
            For Each ge As GraphicElement In arr
                ge.doSnapToGrid()
            Next
        End If
        Document.deselectAll()
        Document.selectElementsIn(arr)
        Document.ForceMoveOf(arr)
        Dim sel As New SelectionChangedEventArgs
        Document.fireSelectionChangedEvent(sel)
        Document.fireDirtyChangeStructureChangedEvent()
        Refresh()
    End Sub
    Public Sub removeElement(ByVal ge As GraphicElement)
        Document.PaintJobs.Remove(ge)
        Document.fireDirtyChangeStructureChangedEvent()
        Refresh()
    End Sub
    Public Sub removeElements(ByVal arr As ArrayList)
        ' Fires one structure event and one refresh for the whole list rather than one per
        ' element.
        For Each ge As GraphicElement In arr
            Document.PaintJobs.Remove(ge)
        Next
        Document.fireDirtyChangeStructureChangedEvent()
        Refresh()
    End Sub
    Public Function getElementByID(ByVal id As String) As GraphicElement
        Return Document.getElementByID(id)
    End Function

    Public Sub addPathPointTo(ByVal path As PathElement, ByVal pathClientPt As Point, ByVal pp As PathPoint)
        ' Finds the path segment under pathClientPt and inserts pp at that index in
        ' GraphicElements. A negative index means no segment was hit, and nothing changes.
        Dim index As Integer = path.getPathSegmentIndexAt(pathClientPt.X, pathClientPt.Y)
        If index < 0 Then Return
        path.GraphicElements.Insert(index, pp)
        With pp
            ' MidPoint is set after the insert, at the clicked position. Snapping below may then
            ' move the point onto the grid.
            .MidPoint() = pathClientPt
        End With

        ' snap
        If doc.SnapToGrid Then
            pp.doSnapToGrid()
        End If

        path.Refresh()
        Document.Refresh()
    End Sub
    Public Sub removePathPoint(ByVal pp As PathPoint)
        ' Points whose Parent is not a PathElement are ignored.
        If Not (TypeOf (pp.Parent()) Is PathElement) Then Return
        Dim path As PathElement = CType(pp.Parent, PathElement)
        pp.removeFromPathElement()
        ' A path left with fewer than two points is dissolved. For example, removing one point of
        ' two leaves one, which is detached, and then the path itself is removed from the
        ' document.
        If path.PathPoints.Count < 2 Then
            ' The loop relies on removeFromPathElement shrinking PathPoints, so index 0 is always
            ' the next remaining point.
            While path.PathPoints.Count > 0
                Dim pp2 As PathPoint = path.PathPoints(0)
                pp2.removeFromPathElement()
            End While
            removeElement(path)
        Else
            path.Refresh()
        End If
        Document.Refresh()
    End Sub


    ' context-menu
    Public Sub addPathPoint()
        ' Acts only when a context menu was opened on a PathElement; otherwise it returns without
        ' doing anything.
        If doc Is Nothing Then Return
        If doc.ContextMenuCallerContext Is Nothing Then Return
        If Not (TypeOf (doc.ContextMenuCallerContext.caller) Is PathElement) Then Return

        ' parse
        Dim pathClientPt As Point = New Point(doc.ContextMenuCallerContext.clientX, doc.ContextMenuCallerContext.clinetY)
        Dim path As PathElement = CType(doc.ContextMenuCallerContext.caller, PathElement)
        Dim e As New PathEventArgs
        ' Handlers of the document's create-point event supply the new PathPoint in e.pp; the
        ' editor does not construct it.
        Document.fireCreateNewPathPointEvent(e)
        Dim pp As PathPoint = e.pp
        addPathPointTo(path, pathClientPt, pp)
    End Sub

    Public Sub removePathPoint()
        If doc Is Nothing Then Return
        If doc.ContextMenuCallerContext Is Nothing Then Return
        ' Acts only when the context menu's caller is a PathPoint.
        If Not (TypeOf (doc.ContextMenuCallerContext.caller) Is PathPoint) Then Return

        ' parse
        Dim pp As PathPoint = CType(doc.ContextMenuCallerContext.caller, PathPoint)
        removePathPoint(pp)
    End Sub
    Public Sub reversePath(Optional ByVal path As PathElement = Nothing)
        ' When path is omitted, the context-menu caller is used if it is a PathElement; otherwise
        ' nothing happens.
        If path Is Nothing Then
            If TypeOf (Document.ContextMenuCallerContext.caller) Is PathElement Then
                path = CType(Document.ContextMenuCallerContext.caller, PathElement)
            Else
                Return
            End If
        End If

        ' do it
        path.ReversePath()
    End Sub

    ' !!!!   SELECTION   !!!!

    ' --------------------------------------------------------------------------------
    ' get

    Public Function getSelectedElements() As ArrayList
        Return Document.getSelectedElements()
    End Function
    Public Function getNonSelectedElements() As ArrayList
        Return Document.getNonSelectedElements()
    End Function
    Public Function getSelectedPathElements() As ArrayList
        ' Path filtering goes through PaintJobs, while the other two getters go through the
        ' document.
        Return Document.PaintJobs.getSelectedPathElements()
    End Function
    Public Function getSelectedNonPathElements() As ArrayList
        Return Document.PaintJobs.getSelectedNonPathElements()
    End Function

    ' --------------------------------------------------------------------------------
    ' invoke

    Public Sub selectAll()
        ' selectAll, deselectAll and inverseSelection each fire a selection event with element
        ' left Nothing and then repaint the editor.
        Document.selectAll()
        Dim e As New SelectionChangedEventArgs
        Document.fireSelectionChangedEvent(e)
        Refresh()
    End Sub

    Public Sub deselectAll()
        Document.deselectAll()
        Dim e As New SelectionChangedEventArgs
        Document.fireSelectionChangedEvent(e)
        Refresh()
    End Sub

    Public Sub inverseSelection()
        Document.inverseSelection()
        Dim e As New SelectionChangedEventArgs
        Document.fireSelectionChangedEvent(e)
        Refresh()
    End Sub
    Public Sub selectElementsIn(ByVal arr As ArrayList)
        ' Unlike the three methods above, these fire no selection event and do not refresh.
        Document.selectElementsIn(arr)
    End Sub
    Public Sub deselectElementsIn(ByVal arr As ArrayList)
        Document.deselectElementsIn(arr)
    End Sub

    Public Sub ToFront(ByVal ge As GraphicElement)
        ' Z-order changes refresh the document and then mark it dirty through the ZSerie event.
        ' The list overloads do the same for several elements.
        Document.ToFront(ge)
        Document.Refresh()
        Document.fireDirtyChangeZSerieChangedEvent()
    End Sub
    Public Sub ToFront(ByVal arr As ArrayList)
        Document.ToFront(arr)
        Document.Refresh()
        Document.fireDirtyChangeZSerieChangedEvent()
    End Sub
    Public Sub ToBack(ByVal ge As GraphicElement)
        Document.ToBack(ge)
        Document.Refresh()
        Document.fireDirtyChangeZSerieChangedEvent()
    End Sub
    Public Sub ToBack(ByVal arr As ArrayList)
        Document.ToBack(arr)
        Document.Refresh()
        Document.fireDirtyChangeZSerieChangedEvent()
    End Sub

    ' !!!!   CLIPBOARD   !!!!
    Public Sub Cut()
        ' Clipboard commands run in the document, which holds the list shared through the
        ' Clipboard property.
        Document.Cut()
    End Sub
    Public Sub Copy()
        Document.Copy()
    End Sub
    Public Sub Paste()
        Document.Paste(True)
    End Sub
    Public Sub Delete()
        Document.Delete()
    End Sub

    Public Sub copyBitmapToClipboard(Optional ByVal pageNum As Integer = 0, Optional ByVal resolution As Integer = 300)
        ' A pageNum below 1, such as the default 0, copies the document as drawn on screen, at
        ' control size with its BackColor. A pageNum of 1 or more copies that rendered page; for
        ' example, 2 asks PageAsBitmap for page 2 at the default resolution of 300.
        If pageNum < 1 Then
            Dim bitmap As Bitmap = New Bitmap(Document.Width, Document.Height, Imaging.PixelFormat.Format32bppArgb)
            Dim g As Graphics = Graphics.FromImage(bitmap)
            Dim pe As PaintEventArgs = New PaintEventArgs(g, New Rectangle(0, 0, Document.Width, Document.Height))
            Using br As New SolidBrush(Document.BackColor)
                g.FillRectangle(br, pe.ClipRectangle)
            End Using
            Document.drawOn(pe)
            g.Dispose()
            ' Only the Graphics is disposed; the bitmap itself is handed to the clipboard.
            Windows.Forms.Clipboard.SetDataObject(bitmap)
        Else
            Dim bitmap As Bitmap = Document.documentRenderer.PageAsBitmap(pageNum, resolution)
            Windows.Forms.Clipboard.SetDataObject(bitmap)
        End If

    End Sub

    ' !!!!   DRAWING   !!!!
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Each repaint of the editor also repaints both rulers, before the base painting runs.
        If HRuler IsNot Nothing Then
            HRuler.Refresh()
        End If
        If VRuler IsNot Nothing Then
            VRuler.Refresh()
        End If
        MyBase.OnPaint(e)
    End Sub

    ' !!!!   CURSOR ESCAPE   !!!!
    Public Sub doEscape()
        ' Does nothing when no document is attached.
        If Document Is Nothing Then Return
        Document.doEscape()
    End Sub

    ''' <summary>
    ''' verhindert, dass das metadata upon loading angewendet wird
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub doc_MetaDataLoaded(ByVal sender As GraphicDocument, ByVal e As MetaDataLoadedEventArgs) Handles doc.MetaDataLoaded
        ' Answers the document's MetaDataLoaded query from the flag last set by LoadDocument
        ' (True) or Import (False).
        e.canApply = canApplyMetaData
    End Sub

End Class

''' <summary>
''' Raised through fireSelectionChangedEvent; element names the affected element only for a single
''' hover-added element.
''' </summary>
Public Class SelectionChangedEventArgs : Inherits System.EventArgs
    Public element As GraphicElement
    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Carries page, description, grid and ruler settings for MetaDataLoaded. The editor's handler
''' writes only canApply.
''' </summary>
Public Class MetaDataLoadedEventArgs : Inherits System.EventArgs
    
    ''' <summary>
    ''' Defaults give one page across and one page down, a 10x10 grid without snapping, and visible
    ''' centimetre rulers.
    ''' </summary>
    Public horizontalPageCount As Integer = 1
    Public verticalPageCount As Integer = 1
    Public PageSettings As System.Drawing.Printing.PageSettings

    ''' <summary>
    ''' Starts True; the editor's handler overwrites it with canApplyMetaData.
    ''' </summary>
    Public canApply As Boolean = True
    Public invalidPrinterLoaded As Boolean = False
    Public invalidPaperSizeLoaded As Boolean = False

    Public description As String = ""

    Public gridSize As Size = New Size(10, 10)
    Public snapToGrid As Boolean = False

    Public hRulerVisible As Boolean = True
    Public hRulerUnit As RulerUnits = RulerUnits.CM

    Public vRulerVisible As Boolean = True
    Public vRulerUnit As RulerUnits = RulerUnits.CM

    Public Sub New()
        MyBase.New()
    End Sub
End Class
