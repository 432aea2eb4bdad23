''' <summary>
''' Category of a simulator formula entry, from block and input to plot types.
''' </summary>
Public Enum SimulatorGeomFormulaEntryCategory
    NONE
    BLOCK
    INPUT
    TRANSFERFUNC_CTRLLOOP
    RESPONSE
    NYQUIST
    BODE
    ROOTLOCUS
End Enum
