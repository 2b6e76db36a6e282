' Contract for a read-holding-registers request: Init takes the start register and count, and
' GetModbusCommand returns the request text.
Namespace Modbus
Public Interface IModbusCommand_x03_ReadHoldingRegister

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iStartRegister As Integer, ByVal iRegisterCount As Integer)
    Function GetModbusCommand() As String

End Interface
End Namespace
