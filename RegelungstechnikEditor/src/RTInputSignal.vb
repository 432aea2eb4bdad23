''' <summary>
''' Enumerates the selectable input signal shapes, including NONE for no signal.
''' </summary>
Public Enum RTInputSignal
    NONE
    IMPULSE
    JUMP
    RAMP
    SINUS
    COSINUS
    IMPULSE2
    JUMP2
    RAMP2
    SINUS2
    COSINUS2
    RAMP3
    SAW
    TRIANGLE
    SQUARE
End Enum
