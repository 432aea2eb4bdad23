''' <summary>
''' Marks a loop as open or closed.
''' </summary>
Public Enum RTLoopType
    OPEN
    CLOSED
End Enum
