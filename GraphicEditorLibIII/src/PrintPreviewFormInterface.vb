' Contract a print-preview form meets: a C1PrintDocument renderer, page and printer settings,
' applying page setup, and a dirty flag.
Imports System.Drawing.Printing

Public Interface PrintPreviewFormInterface
	Function documentRenderer() As C1.C1PrintDocument.C1PrintDocument
	Property PageSettings() As PageSettings
	Property PrinterSettings() As PrinterSettings
	Sub applyPageSetup()

	Property Dirty(Optional ByVal e As DirtyChangeEventArgs = Nothing) As Boolean
End Interface
