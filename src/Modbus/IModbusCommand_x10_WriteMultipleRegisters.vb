' Contract for writing consecutive registers: Init takes a start register and a value list, which
' RegisterValues also exposes, and GetModbusCommand returns the request text.
Namespace Modbus
Public Interface IModbusCommand_x10_WriteMultipleRegisters

    ' ----- Properties. ---------------------------------------------------------------------------------------------------------------------------------------

    Property RegisterValues As List(Of Integer)

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iStartRegister As Integer, ByVal iValueList As List(Of Integer))
    Function GetModbusCommand() As String

End Interface
End Namespace
