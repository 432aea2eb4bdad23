''' <summary>
''' Implicit values run 0 to 20 in order. Append new types at the end to keep existing numbers.
''' </summary>
Public Enum RTElementType
    P
    I
    D
    PI
    PD
    PID
    PT1
    PT2
    I_2
    PI_2
    PD_2
    PID_2IDEAL_ADD
    PID_2IDEAL_MUL
    PID_2REAL_ADD
    PID_2REAL_MUL
    PT2_2
    DT1
    PDT1
    PPT1
    PTt
    PTa
End Enum
