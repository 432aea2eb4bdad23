''' <summary>
''' Asks for an in-place editor at a document point; a handler leaves the control in editor.
''' </summary>
Public Class EditorEvent
    Inherits System.EventArgs
    Public x As Integer
    Public y As Integer
    Public editor As Control = Nothing
End Class
