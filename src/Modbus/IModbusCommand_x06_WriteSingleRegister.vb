' Contract for writing one register: Init sets the target register and value, only the value is
' also exposed as a property, and GetModbusCommand renders the request as a string.
Namespace Modbus
Public Interface IModbusCommand_x06_WriteSingleRegister

    ' ----- Properties. ---------------------------------------------------------------------------------------------------------------------------------------

    Property WriteValue As Integer

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iWriteRegister As Integer, ByVal iWriteValue As Integer)
    Function GetModbusCommand() As String

End Interface
End Namespace
