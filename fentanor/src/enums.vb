''' <summary>
''' extd.mode values as the trigger reads them, and the dothis code that shows the DAC level.
''' </summary>
Public Enum vpMode
    amFrame = 1
    DisplayV = 10
End Enum
''' <summary>
''' Readout corners; LB doubles as modeRet's Double mode (2).
''' </summary>
Public Enum vpLoc
    LT
    RT
    LB
    RB
End Enum
''' <summary>
''' Channel types as extch.typeE numbers them.
''' </summary>
Public Enum chType
    CHANNEL_DISPLAY_ANALOG = extch.typeE.data
    CHANNEL_DISPLAY_FRAME = extch.typeE.frame
    freqCh = extch.typeE.frame
    decCh = extch.typeE.decode
End Enum
''' <summary>
''' A centred (hidden) channel has coupling off.
''' </summary>
Public Enum AUTODC
    CENTER = extch.couplinge.off
End Enum
''' <summary>
''' Edges of a grid and where its axis labels go.
''' </summary>
Public Structure GridS
    Public left, right, top, bottom, htext, vtext As Integer
End Structure
