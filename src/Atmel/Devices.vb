Namespace Atmel

''' <summary>
''' Flag values combine, e.g. RfMicro Or LcdMicro = 3.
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

Public Module modDevices
    ''' <summary>
    ''' The ATmega329 (1E 95 03) and ATmega649 (1E 96 03) are the LCD micro, the ATmega64
    ''' (1E 96 02) the RF micro; any other signature gives 0.
    ''' </summary>
    Public Function GetDeviceTypeFromSignature(ByVal bSignature() As Byte) As DeviceTypes
        Select Case BitConverter.ToString(bSignature)
            Case "1E-95-03", "1E-96-03"
                Return DeviceTypes.LcdMicro
            Case "1E-96-02"
                Return DeviceTypes.RfMicro
        End Select
        Return 0
    End Function

    Public Function IsDeviceType(ByVal enValue As DeviceTypes, ByVal enType As DeviceTypes) As Boolean
        Return (enValue And enType) = enType
    End Function
End Module
End Namespace
