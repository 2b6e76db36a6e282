' Contract for writing one master-map entry: Init takes the map index, local and remote registers,
' slave ID, poll timeout, threshold and hysteresis, and GetModbusCommand renders it.
Namespace Modbus
Public Interface IModbusCommand_x66_WriteMasterMap

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iMapIndex As Integer, ByVal iLocalReg As Integer, ByVal iRemoteReg As Integer, ByVal iSlaveID As Integer, ByVal iPollTimeout As Integer, ByVal iThreshold As Integer, ByVal iHysteresis As Integer)
    Function GetModbusCommand() As String

End Interface
End Namespace
