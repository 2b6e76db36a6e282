' Contract for a Modbus exception reply: Init stores the error and exception codes, which the two
' properties then hold, and GetModbusCommand renders the reply as a string.
Namespace Modbus
Public Interface IModbusCommand_ErrorResponse

    ' ----- Properties. ---------------------------------------------------------------------------------------------------------------------------------------

    Property ErrorCode As MODBUSErrorCodes
    Property ExceptionCode As Integer

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iErrorCode As MODBUSErrorCodes, ByVal iExceptionCode As Integer)
    Function GetModbusCommand() As String

End Interface
End Namespace
