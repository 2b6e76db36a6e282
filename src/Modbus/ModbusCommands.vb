' Numeric codes for Modbus function codes and their error replies, with Undefined as -1 in both
' enums.
Namespace Modbus
Public Enum ModbusErrorCodes
    Undefined = -1
    ''' <summary>
    ''' Each error code is its function code with bit &amp;H80 set: x03 becomes &amp;H83, x10
    ''' becomes &amp;H90 and x41 becomes &amp;HC1.
    ''' </summary>
    x83_ReadHoldingRegister = &H83
    x86_WriteSingleRegister = &H86
    x90_WriteMultipleRegisters = &H90
    xC1_WriteSystemControl = &HC1
    xC2_WriteSystemControl = &HC2
    xC3_UnsolicitedResponse = &HC3
    xC6_SystemStatus = &HC6
    xE4_WriteIOPointLink = &HE4
    xE5_ReadIOPointLink = &HE5
    xE6_WriteMasterMap = &HE6
    xE7_ReadMasterMap = &HE7
    xE8_MasterModeTimeDelay = &HE8
End Enum

Public Enum ModbusCommands
    Undefined = -1
    ''' <summary>
    ''' 300 lies above any one-byte function code, so this value cannot clash with a real one.
    ''' </summary>
    ErrorResponse = 300
    x03_ReadHoldingRegister = 3
    x06_WriteSingleRegister = 6
    x10_WriteMultipleRegisters = 16
    x40_SiteSurveyMode = &H40
    x41_WriteSystemControl = &H41
    x42_ReadSystemControl = &H42
    x43_UnsolicitedResponse = &H43
    x44_DebugFunctionCode = &H44
    x45_RWGatewayConfigMap = &H45
    x46_SystemStatus = &H46
    x64_WriteIOPointLink = &H64
    x65_ReadIOPointLink = &H65
    x66_WriteMasterMap = &H66
    x67_ReadMasterMap = &H67
    x68_MasterModeTimeDelay = &H68
End Enum

End Namespace
