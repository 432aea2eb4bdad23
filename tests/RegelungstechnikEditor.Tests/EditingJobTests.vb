Imports System.Reflection

''' <summary>
''' The Bearbeiten and Werkzeuge jobs of the main window, with the mouse and keys as the canvas
''' receives them.
''' </summary>
Public Class EditingJobTests

    ''' <summary>
    ''' Builds a mouse event at document coordinates with a click count of one and no wheel delta.
    ''' The left button is used unless another is given.
    ''' </summary>
    Private Shared Function at(ByVal x As Integer, ByVal y As Integer, Optional ByVal button As MouseButtons = MouseButtons.Left) As MouseEventArgs
        Return New MouseEventArgs(button, 1, x, y, 0)
    End Function

    ''' <summary>
    ''' OnKeyDown is protected on Control, so reflection calls it on the form directly. The form
    ''' then handles the key combination as if it had arrived from the keyboard, whichever control
    ''' has focus.
    ''' </summary>
    Private Shared Sub pressKeys(ByVal form As EditorForm, ByVal keys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {New KeyEventArgs(keys)})
    End Sub

    ''' <summary>
    ''' Integer division floors the half sizes. For example, a block at X 200 that is 101 pixels
    ''' wide gives a middle X of 250.
    ''' </summary>
    Private Shared Function midOf(ByVal ge As GraphicElement) As Point
        Return New Point(ge.X + ge.Width \ 2, ge.Y + ge.Height \ 2)
    End Function

    <Fact>
    Public Sub DragMovesAndDoubleClickTurnsABlock()
        Dim form As EditorForm = newEditorForm()
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        Dim block As RTElement = place(form, form.C1CommandToolsElement, 200, 150)
        ' Cleared, so that only the drag can set the flag again.
        doc.Dirty = False
        Dim before As Point = block.Location
        Dim m As Point = midOf(block)
        ' A press on the block's middle, a move of (50, 30) and a release must shift the block's
        ' location by exactly that offset.
        doc.fireMouseDownEvent(doc, at(m.X, m.Y))
        doc.fireMouseMoveEvent(doc, at(m.X + 50, m.Y + 30))
        doc.fireMouseUpEvent(doc, at(m.X + 50, m.Y + 30))
        Assert.Equal(New Point(before.X + 50, before.Y + 30), block.Location)
        Assert.True(doc.Dirty)

        ' A double-click with the X server's pointer, after a click elsewhere on the canvas.
        form.Show()
        Dim orientation As RTOrientation = block.Orientation
        m = midOf(block)
        ' The last argument is the click count: first a single click below the block at Y 400,
        ' then a double click on its middle. The turn is checked only as a change of Orientation,
        ' not as a particular new value.
        xclick(doc, New Point(m.X, 400), 1)
        xclick(doc, m, 2)
        Assert.NotEqual(orientation, block.Orientation)
    End Sub

    <Fact>
    Public Sub SelectAllAndInvertSelection()
        Dim form As EditorForm = newEditorForm()
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        place(form, form.C1CommandToolsElement, 200, 150)
        place(form, form.C1CommandToolsSumPoint, 400, 150)
        form.C1CommandEditSelectAll.PerformClick()
        ' Both placed elements are selected after Select All, and inverting a full selection
        ' leaves none.
        Assert.Equal(2, doc.getSelectedElements().Count)
        form.C1CommandEditInvertSelection.PerformClick()
        Assert.Empty(doc.getSelectedElements())
    End Sub

    <Fact>
    Public Sub CopyAndPasteByKeysMakeOneCopyWithANewId()
        Dim form As EditorForm = newEditorForm()
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        Dim block As RTElement = place(form, form.C1CommandToolsElement, 200, 150)
        ' The copy is made with Ctrl+C and Ctrl+V through the form's key handling, not through the
        ' menu commands.
        pressKeys(form, Keys.Control Or Keys.C)
        pressKeys(form, Keys.Control Or Keys.V)
        ' The paste is finished by a left release on the canvas, and only after it are two paint
        ' jobs expected.
        doc.fireMouseUpEvent(doc, at(400, 300))
        Assert.Equal(2, doc.PaintJobs.Count)
        ' The copy is appended after the original, at paint index 1.
        Dim copy As RTElement = doc.PaintJobs.PaintJobs(1)
        Assert.NotEqual(block.ID, copy.ID)
        ' getElementByID must return the copy under its new ID, so the copy is registered by ID
        ' and not only added to the paint list.
        Assert.Same(copy, doc.getElementByID(copy.ID))

        ' Cut leaves one element, so exactly one element is selected once the paste is finished.
        form.C1CommandEditCut.PerformClick()
        Assert.Equal(1, doc.PaintJobs.Count)
        form.C1CommandEditPaste.PerformClick()
        doc.fireMouseUpEvent(doc, at(400, 300))
        Assert.Equal(2, doc.PaintJobs.Count)
    End Sub

    <Fact>
    Public Sub DeleteAndFrontBackOrder()
        Dim form As EditorForm = newEditorForm()
        Dim doc As GraphicDocument = form.RtEditorControl1.RTEditor.Document
        Dim first As GraphicElement = place(form, form.C1CommandToolsElement, 200, 150)
        Dim second As GraphicElement = place(form, form.C1CommandToolsSumPoint, 400, 150)
        ' Only the first element is selected, so the order commands and Delete act on it alone.
        doc.deselectAll()
        first.Selected = True
        form.C1CommandEditToFront.PerformClick()
        ' With two elements, To Front moves the selection to the last index, which is painted on
        ' top. To Back returns it to index 0.
        Assert.Same(first, doc.PaintJobs.PaintJobs(1))
        form.C1CommandEditToBack.PerformClick()
        Assert.Same(first, doc.PaintJobs.PaintJobs(0))
        form.C1CommandEditDelete.PerformClick()
        Assert.Equal(1, doc.PaintJobs.Count)
        Assert.Same(second, doc.PaintJobs.PaintJobs(0))
    End Sub

    <Fact>
    Public Sub PathContextMenuAddsAndRemovesPointsAndReverses()
        Dim form As EditorForm = newEditorForm()
        Dim ctl As RTEditorControl = form.RtEditorControl1
        Dim doc As GraphicDocument = ctl.RTEditor.Document
        Dim block As RTElement = place(form, form.C1CommandToolsElement, 200, 150)
        Dim branch As RTBranchPoint = place(form, form.C1CommandToolsBranchPoint, 450, 150)
        Dim path As RTPathElement = connect(form, block, branch)
        ' The middles of the path's start and end points in document coordinates. Their midpoint
        ' lies on the straight path: for example, (250, 175) and (450, 175) give (350, 175).
        Dim a As Point = path.StartPathPoint.PointToDocument(New Point(path.StartPathPoint.Width \ 2, path.StartPathPoint.Height \ 2))
        Dim b As Point = path.EndPathPoint.PointToDocument(New Point(path.EndPathPoint.Width \ 2, path.EndPathPoint.Height \ 2))
        Dim mid As New Point((a.X + b.X) \ 2, (a.Y + b.Y) \ 2)
        ' The screen cursor is put on the same spot as the synthetic events, so any code that
        ' reads Cursor.Position sees the click position.
        Cursor.Position = doc.PointToScreen(mid)
        ' A right press, release and click on the path open its context menu.
        ' ContextMenuCallerContext.caller records what was hit.
        doc.fireMouseDownEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        doc.fireMouseUpEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        doc.fireMouseClickEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        Assert.Same(path, doc.ContextMenuCallerContext.caller)
        ctl.C1CommandAddPathPoint.PerformClick()
        ' Adding a point at the clicked spot gives three path points. The same right-click
        ' afterwards hits that new PathPoint instead of the path, which is why the delete command
        ' removes it again.
        Assert.Equal(3, path.PathPoints.Count)
        doc.fireMouseDownEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        doc.fireMouseUpEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        doc.fireMouseClickEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        Assert.IsAssignableFrom(Of PathPoint)(doc.ContextMenuCallerContext.caller)
        ctl.C1CommandDeletePathPoint.PerformClick()
        Assert.Equal(2, path.PathPoints.Count)

        Dim startCp As ConnectionPoint = path.StartConnectionPoint
        doc.fireMouseDownEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        doc.fireMouseUpEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        doc.fireMouseClickEvent(doc, at(mid.X, mid.Y, MouseButtons.Right))
        ctl.C1CommandReversePath.PerformClick()
        ' Reversing swaps the ends, so the former start connection point becomes the end.
        Assert.Same(startCp, path.EndConnectionPoint)
    End Sub

    <Fact>
    Public Sub GridCommandsAndTheirCheckMarks()
        Dim form As EditorForm = newEditorForm()
        Dim ctl As RTEditorControl = form.RtEditorControl1
        Dim doc As GraphicDocument = ctl.RTEditor.Document
        form.C1CommandToolsShowGrid.PerformClick()
        ' The grid is shown at start, so the first Show Grid click hides it and the size drops to
        ' 0 by 0. The check marks are read after the context menu is shown, where they follow the
        ' document's grid state.
        Assert.Equal(New Size(0, 0), doc.GridSize)
        ctl.C1ContextMenuDoc.ShowContextMenu(doc, New Point(10, 10))
        Assert.False(ctl.C1CommandShowGrid.Checked)
        form.C1CommandToolsShowGrid.PerformClick()
        form.C1CommandToolsSnapToGrid.PerformClick()
        ctl.C1ContextMenuDoc.ShowContextMenu(doc, New Point(10, 10))
        Assert.True(ctl.C1CommandShowGrid.Checked)
        Assert.True(ctl.C1CommandSnapToGrid.Checked)
        ' Showing the grid again restores a 10 by 10 grid, and snapping is checked as well.
        Assert.Equal(New Size(10, 10), doc.GridSize)
    End Sub

End Class
