''' <summary>
''' Enumerations shared across the program; iCommandEnum codes go into the command files, with Busy
''' equal to 3, Cancel 7 and CloseMonitor 10.
''' </summary>
Public Enum Boolean3
    [True] = -1
    [False] = 0
    Null = 1
End Enum

Public Enum MoveModeXRDEnum

    [Step]
    Scan

End Enum

Public Enum SimulationMCA
    Normal
    MeasureHV
    MeasurePHA
    MeasureXRD
    MeasureSC
End Enum

Public Enum iModeJALRATO
    Normal
    Omega
End Enum

Public Enum iCommandEnum
    Check = 1
    Execute
    Busy
    Abort = 6
    Cancel
    ShowMonitor = 9
    CloseMonitor
End Enum
