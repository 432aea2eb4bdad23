''' <summary>
''' Print preview of the diagram: the library's preview form, which prints the pages and opens the
''' page setup for its Client, the document.
''' </summary>
Public Class RtPrintPreviewForm
    Inherits GraphicEditorLibIII.PrintPreviewForm
End Class
