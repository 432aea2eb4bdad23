''' <summary>
''' Distinguishes a reference input from a disturbance input.
''' </summary>
Public Enum RTInputType
    REFERENCE
    DISTURBANCE
End Enum
