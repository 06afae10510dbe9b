''' <summary>
''' Identifies scan applications by fixed numbers, with Unknown as the zero default.
''' </summary>
Public Enum enmScanApp
    Unknown = 0
    DS2 = 1
    RPP = 2
    IPF = 3
    R3D = 4
    RAD = 5
    DPM = 6
    TLI = 7
End Enum
