Namespace Atmel

''' <summary>
''' Flag values combine, e.g. Flash Or Eeprom = 3.
''' </summary>
<Flags()> Public Enum DeviceTypes
    RfMicro = 1
    LcdMicro = 2
End Enum

Public Enum Devices
    Unknown = 0
    Mega329 = 1
    Mega64 = 2
    Mega649 = 3
End Enum

<Flags()> Public Enum MemoryTypes
    Flash = 1
    Eeprom = 2
End Enum
End Namespace
