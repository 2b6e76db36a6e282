' Contract for a system-control write: Init takes a node, a subcommand and four data values, and
' GetModbusCommand returns the request text.
Namespace Modbus
Public Interface IModbusCommand_x41_WriteSystemControl

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iNode As Integer, ByVal iSubcommand As Integer, ByVal iData0 As Integer, ByVal iData1 As Integer, ByVal iData2 As Integer, ByVal iData3 As Integer)
    Function GetModbusCommand() As String

End Interface
End Namespace
