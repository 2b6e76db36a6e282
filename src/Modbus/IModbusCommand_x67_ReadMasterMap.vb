' Contract for reading one master-map entry by its index; GetModbusCommand returns the request
' text.
Namespace Modbus
Public Interface IModbusCommand_x67_ReadMasterMap

    ' ----- Functions. ----------------------------------------------------------------------------------------------------------------------------------------

    Sub Init(ByVal iMapIndex As Integer)
    Function GetModbusCommand() As String

End Interface
End Namespace
