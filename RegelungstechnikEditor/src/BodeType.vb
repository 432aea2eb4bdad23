''' <summary>
''' Selects which Bode diagram is built: amplitude, phase, or both.
''' </summary>
Public Enum BodeType
    AMPLITUDE
    PHASE
    BOTH
End Enum
