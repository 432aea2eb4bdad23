''' <summary>
''' Holds the element a context menu was opened on, plus its document and client coordinates.
''' </summary>
Public Class ContextMenuCallerContext
    Public caller As GraphicElement = Nothing
    Public documentX As Integer = 0
    Public docuemntY As Integer = 0
    Public clientX As Integer = 0
    Public clinetY As Integer = 0
End Class
