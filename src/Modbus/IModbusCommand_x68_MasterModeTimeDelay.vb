' Contract for the master-mode time delay request: Init sets the timeout, which the Timeout
' property also exposes, and GetModbusCommand returns the request text.
Namespace Modbus
Public Interface IModbusCommand_x68_MasterModeTimeDelay

    ' ----- Properties. ---------------------------------------------------------------------------------------------------------------------------------------

    Property Timeout As Integer

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iTimeout As Integer)
    Function GetModbusCommand() As String

End Interface
End Namespace
