' Output formats for device values; None is 0 and the rest count upward in declaration order.
Namespace DX80
Public Enum DeviceOutputTypes
    None = 0
    RawValue
    mA_420
    mA_020
    Discrete
    Volts
    RelativeHumidity
    TempC
    TempF
    TempCLowRes
    TempFLowRes
    DoubleType
    Analog
End Enum
End Namespace
