''' <summary>
''' An edit in a property row: the row fills in newValue; a handler may put the value to show into
''' newValue, and refuses the edit by clearing success.
''' </summary>
Public Class PropertyChangedEvent
    Inherits System.EventArgs
    Public newValue As Object = Nothing
    Public success As Boolean = True
End Class
