Imports System.Drawing.Printing

''' <summary>
''' Shows the pages of the Client's print document, prints them, and opens the page setup. After a
''' changed page setup the Client applies it, PageSettingsChanged is raised and the document is
''' rendered again.
''' </summary>
Public Class PrintPreviewForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised after the client has applied the new setup and been marked dirty, but before the
    ''' preview is rendered again, so handlers still see the old Document.
    ''' </summary>
    Public Event PageSettingsChanged(ByVal sender As PrintPreviewForm, ByVal e As System.EventArgs)

    Protected Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ButtonPrint As ToolStripButton
    Friend WithEvents ButtonPageSetup As ToolStripButton
    Friend WithEvents ButtonPrevious As ToolStripButton
    Friend WithEvents ButtonNext As ToolStripButton
    Friend WithEvents LabelPage As ToolStripLabel
    Friend WithEvents PrintPreviewControl1 As PrintPreviewControl

    Public Sub New()
        MyBase.New()
        ToolStrip1 = New ToolStrip
        ButtonPrint = New ToolStripButton("Drucken...")
        ButtonPageSetup = New ToolStripButton("Seite einrichten...")
        ButtonPrevious = New ToolStripButton("<")
        ButtonNext = New ToolStripButton(">")
        LabelPage = New ToolStripLabel
        ' The page label sits between the previous and next buttons, so it reads "< Seite n von m
        ' >".
        ToolStrip1.Items.AddRange(New ToolStripItem() {ButtonPrint, ButtonPageSetup, New ToolStripSeparator, ButtonPrevious, LabelPage, ButtonNext})
        PrintPreviewControl1 = New PrintPreviewControl
        PrintPreviewControl1.Dock = DockStyle.Fill
        PrintPreviewControl1.AutoZoom = True
        Me.Controls.Add(PrintPreviewControl1)
        ' Adding the top-docked toolbar after the fill-docked preview lets the toolbar take its
        ' strip first, so the preview fills only the rest of the form.
        Me.Controls.Add(ToolStrip1)
        Me.Text = "Druckvorschau"
        Me.Size = New Size(800, 600)
        ' With Manual, the form opens at its Location instead of a position Windows picks.
        Me.StartPosition = FormStartPosition.Manual
    End Sub

    Protected _client As PrintPreviewFormInterface
    Public Property Client() As PrintPreviewFormInterface
        Get
            Return _client
        End Get
        Set(ByVal Value As PrintPreviewFormInterface)
            _client = Value
        End Set
    End Property

    Protected _document As C1.C1PrintDocument.C1PrintDocument
    Public Property Document() As C1.C1PrintDocument.C1PrintDocument
        Get
            Return _document
        End Get
        Set(ByVal Value As C1.C1PrintDocument.C1PrintDocument)
            _document = Value
            If Value Is Nothing Then
                PrintPreviewControl1.Document = Nothing
            Else
                ' The preview shows a PrintDocument built by createPrintDocument, not the C1
                ' document itself, and each assignment builds a fresh one.
                PrintPreviewControl1.Document = Value.createPrintDocument()
            End If
            ' The preview renders its pages again and goes back to the first page, so a page index
            ' from an earlier document is never kept past the new page count.
            PrintPreviewControl1.InvalidatePreview()
            PrintPreviewControl1.StartPage = 0
            showPageNumber()
        End Set
    End Property

    Private Sub showPageNumber()
        Dim count As Integer = 0
        If _document IsNot Nothing Then count = _document.PageCount
        ' StartPage counts from zero and the label from one: StartPage 2 of a 5-page document
        ' shows "Seite 3 von 5". With no document the label shows "Seite 1 von 0".
        LabelPage.Text = "Seite " & (PrintPreviewControl1.StartPage + 1) & " von " & count
    End Sub

    Private Sub ButtonPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPrevious.Click
        If PrintPreviewControl1.StartPage > 0 Then PrintPreviewControl1.StartPage -= 1
        showPageNumber()
    End Sub

    Private Sub ButtonNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNext.Click
        ' The upper bound comes from the C1 document's PageCount: with 5 pages, stepping stops at
        ' StartPage 4. Without a document the page never moves.
        If _document IsNot Nothing AndAlso PrintPreviewControl1.StartPage < _document.PageCount - 1 Then PrintPreviewControl1.StartPage += 1
        showPageNumber()
    End Sub

    Private Sub ButtonPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPrint.Click
        If _document IsNot Nothing Then _document.Print(True)
    End Sub

    Private Sub ButtonPageSetup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPageSetup.Click
        If _client Is Nothing Then Exit Sub
        ' Without a client, or when showPageSetup returns False, nothing is applied, no dirty flag
        ' is set and no event is raised.
        If showPageSetup() = False Then Exit Sub
        _client.applyPageSetup()
        Dim de As New DirtyChangeEventArgs
        de.action = DirtyChangeAction.METADATACHANGE
        de.userData = "PageSetup"
        de.dirty = True
        ' Marks the client dirty with a metadata change tagged "PageSetup", so whoever watches the
        ' dirty state can tell what kind of change it was.
        _client.Dirty(de) = True
        RaiseEvent PageSettingsChanged(Me, New EventArgs)
        ' Going through the Document setter rebuilds the preview from the newly rendered document
        ' and returns to page 1.
        Me.Document = _client.documentRenderer()
    End Sub

    ''' <summary>
    ''' Opens the page setup for the Client and writes the result into it; False when cancelled.
    ''' </summary>
    Protected Overridable Function showPageSetup() As Boolean
        ' Only a GraphicDocument client can be set up here, so for any other client the button
        ' does nothing. Subclasses can override this.
        If Not TypeOf _client Is GraphicDocument Then Return False
        Dim p As New PageSetupForm
        p.Document = CType(_client, GraphicDocument)
        If p.ShowDialog(Me) <> DialogResult.OK Then Return False
        ' The dialog's settings are written to the document only after OK. Cancelling leaves the
        ' document untouched.
        p.applyPageSetup()
        Return True
    End Function

End Class
