''' <summary>
''' Classifies an element as controller, controlled part, or other.
''' </summary>
Public Enum RTElementPartType
    CONTROLLER
    CONTROLLED
    OTHER
End Enum
