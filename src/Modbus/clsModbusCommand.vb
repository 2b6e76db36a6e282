' Builds and reads Modbus frames as hex text for a fixed set of command kinds. A caller makes an
' instance, calls one Init overload, directly or through one of the command interfaces, and then
' calls GetModbusCommand. That method writes the ID, a function or error code, and the fields for
' the current kind, then passes the text to Shares.AppendCRC. Parse works the other way: it reads
' the ID and function code from the front of a received string, picks a kind with
' FromFunctionCode, and fills the matching properties. Every kind shares one set of fields, and
' _Type alone decides which of them the builder writes.
Option Explicit On
Imports System.Text

Namespace Modbus
    Public Class clsModbusCommand
        Implements IModbusCommand_ErrorResponse
        Implements IModbusCommand_x03_ReadHoldingRegister
        Implements IModbusCommand_x06_WriteSingleRegister
        Implements IModbusCommand_x10_WriteMultipleRegisters
        Implements IModbusCommand_x41_WriteSystemControl
        Implements IModbusCommand_x42_ReadSystemControl
        Implements IModbusCommand_x66_WriteMasterMap
        Implements IModbusCommand_x67_ReadMasterMap
        Implements IModbusCommand_x68_MasterModeTimeDelay

#Region " Fields (Private) "
        ''' <summary>
        ''' Selects both the field layout in GetModbusCommand and the function code that
        ''' ToFunctionCode derives from this value's enum name. Undefined until an Init call or the
        ''' CommandType setter changes it.
        ''' </summary>
        Private _Type As ModbusCommands
        Private sOrig As String
        Private sID As String
        Private iIndex As Integer
        Private iReg As Integer
        Private iRemReg As Integer
        Private sIDRem As String
        ''' <summary>
        ''' Kept at double the value sent on the wire. GetModbusCommand halves it, and Parse doubles
        ''' it after reading.
        ''' </summary>
        Private iPoll As Integer
        Private iThresh As Integer
        Private iHyst As Integer
        Private iTimeout As Integer
        Private iErrCode As ModbusErrorCodes
        Private iException As Integer
        Private iRegCnt As Integer
        Private iValue As Integer
        ''' <summary>
        ''' Assigned by reference in Initx10_WriteMultipleRegisters and in the RegisterValues
        ''' setter, so this can be the caller's own list.
        ''' </summary>
        Private iValues As New List(Of Integer)
        Private iNode As Integer
        Private iSubcommand As Integer
        ''' <summary>
        ''' Declared with upper bound 4, which gives five slots, 0 to 4. The Init overloads fill
        ''' only slots 0 to 3, and any index above 4 passed to Data throws.
        ''' </summary>
        Private iData(4) As Integer
#End Region ' Fields 

#Region " Methods (Public) "
        Public Sub New()
            _Type = ModbusCommands.Undefined
            iErrCode = ModbusErrorCodes.Undefined
            ' This ID becomes the first two characters of every frame that GetModbusCommand
            ' builds.
            sID = "01"
        End Sub
        ''' <summary>
        ''' Stores the error code and the exception code. GetModbusCommand writes the error code
        ''' where other kinds write their function code.
        ''' </summary>
        Public Sub Init(ByVal iInError As ModbusErrorCodes, ByVal iInException As Integer) Implements IModbusCommand_ErrorResponse.Init
            _Type = ModbusCommands.ErrorResponse
            iErrCode = iInError
            iException = iInException
        End Sub

        Public Sub Initx03_ReadHoldingRegister(ByVal iStartRegister As Integer, ByVal iRegisterCount As Integer) Implements IModbusCommand_x03_ReadHoldingRegister.Init
            _Type = ModbusCommands.x03_ReadHoldingRegister
            iReg = iStartRegister
            iRegCnt = iRegisterCount
        End Sub
        Public Sub Initx06_WriteSingleRegister(ByVal iWriteRegister As Integer, ByVal iWriteValue As Integer) Implements IModbusCommand_x06_WriteSingleRegister.Init
            _Type = ModbusCommands.x06_WriteSingleRegister
            iReg = iWriteRegister
            iValue = iWriteValue
        End Sub
        ''' <summary>
        ''' Takes the register count from the list's length, so a Nothing list throws here. Later
        ''' changes to the caller's list still appear in the built frame.
        ''' </summary>
        Public Sub Initx10_WriteMultipleRegisters(ByVal iStartRegister As Integer, ByVal iValueList As List(Of Integer)) Implements IModbusCommand_x10_WriteMultipleRegisters.Init
            _Type = ModbusCommands.x10_WriteMultipleRegisters
            iReg = iStartRegister
            iRegCnt = iValueList.Count
            iValues = iValueList
        End Sub
        ''' <summary>
        ''' The four data bytes are stored in index order here, but GetModbusCommand writes them in
        ''' reverse order, from Data(3) down to Data(0).
        ''' </summary>
        Public Sub Init(ByVal iInNode As Integer, ByVal iInSubcommand As Integer, ByVal iData0 As Integer, ByVal iData1 As Integer, ByVal iData2 As Integer, ByVal iData3 As Integer) Implements IModbusCommand_x41_WriteSystemControl.Init
            _Type = ModbusCommands.x41_WriteSystemControl
            iNode = iInNode
            iSubcommand = iInSubcommand
            Data(0) = iData0
            Data(1) = iData1
            Data(2) = iData2
            Data(3) = iData3
        End Sub
        Public Sub Init(ByVal iInNode As Integer, ByVal iInSubcommand As Integer, ByVal iData0 As Integer, ByVal iData1 As Integer, ByVal iData2 As Integer) Implements IModbusCommand_x42_ReadSystemControl.Init
            _Type = ModbusCommands.x42_ReadSystemControl
            iNode = iInNode
            iSubcommand = iInSubcommand
            Data(0) = iData0
            Data(1) = iData1
            Data(2) = iData2
        End Sub
        ''' <summary>
        ''' The slave ID is kept as its decimal text, for example 17 becomes "17". Hex converts it
        ''' back to a number when the frame is built, giving "11".
        ''' </summary>
        Public Sub Init(ByVal iInMapIndex As Integer, ByVal iInLocalReg As Integer, ByVal iInRemoteReg As Integer, ByVal iInSlaveID As Integer, ByVal iInPollTimeout As Integer, ByVal iInThreshold As Integer, ByVal iInHysteresis As Integer) Implements IModbusCommand_x66_WriteMasterMap.Init
            _Type = ModbusCommands.x66_WriteMasterMap
            iIndex = iInMapIndex
            iRemReg = iInRemoteReg
            iReg = iInLocalReg
            sIDRem = iInSlaveID.ToString
            iPoll = iInPollTimeout
            iThresh = iInThreshold
            iHyst = iInHysteresis
        End Sub
        Public Sub Init(ByVal iInMapIndex As Integer) Implements IModbusCommand_x67_ReadMasterMap.Init
            _Type = ModbusCommands.x67_ReadMasterMap
            iIndex = iInMapIndex
        End Sub
        Public Sub Initx68_MasterModeTimeDelay(ByVal iInTimeout As Integer) Implements IModbusCommand_x68_MasterModeTimeDelay.Init
            _Type = ModbusCommands.x68_MasterModeTimeDelay
            iTimeout = iInTimeout
        End Sub

        ''' <summary>
        ''' Builds the text frame in this order: ID, a two-digit code, the fields for the current
        ''' kind, and then whatever Shares.AppendCRC adds. Each number goes through Hex and then
        ''' Shares.Pad with a width of 2 or 4. The resulting field layout is the one that Parse
        ''' reads back by character position.
        ''' </summary>
        Public Function GetModbusCommand() As String
            Dim oS As New StringBuilder
            oS.Append(sID)
            Select Case _Type
                Case ModbusCommands.ErrorResponse
                    ' An error response carries its stored error code in the function-code
                    ' position, not a code derived from the enum name.
                    oS.Append(Shares.Pad(Hex(iErrCode), True, 2, "0"c))
                Case Else
                    oS.Append(Shares.Pad(Hex(clsModbusCommand.ToFunctionCode(_Type)), True, 2, "0"c))
            End Select
            ' Computed for every kind but used only by x66. The division by / yields a Double, and
            ' CInt then rounds half to even. So a stored 20 gives 10 (0A), 5 gives 2, and 7 gives
            ' 4.
            Dim iPollLocal As Integer = CInt(iPoll / 2)
            Select Case _Type
                Case ModbusCommands.ErrorResponse
                    oS.Append(Shares.Pad(Hex(iException), True, 2, "0"c))
                Case ModbusCommands.x03_ReadHoldingRegister
                    oS.Append(Shares.Pad(Hex(iReg), True, 4, "0"c))
                    oS.Append(Shares.Pad(Hex(iRegCnt), True, 4, "0"c))
                Case ModbusCommands.x06_WriteSingleRegister
                    oS.Append(Shares.Pad(Hex(iReg), True, 4, "0"c))
                    oS.Append(Shares.Pad(Hex(iValue), True, 4, "0"c))
                Case ModbusCommands.x10_WriteMultipleRegisters
                    oS.Append(Shares.Pad(Hex(iReg), True, 4, "0"c))
                    oS.Append(Shares.Pad(Hex(iRegCnt), True, 4, "0"c))
                    ' Byte count of the payload, at two bytes per register. For example, three
                    ' values give "06" after the count "0003".
                    oS.Append(Shares.Pad(Hex(iRegCnt * 2), True, 2, "0"c))
                    ' When the list is empty, the frame ends after the byte count "00".
                    If Not iValues Is Nothing Then
                        For Each iV As Integer In iValues
                            oS.Append(Shares.Pad(Hex(iV), True, 4, "0"c))
                        Next
                    End If
                Case ModbusCommands.x41_WriteSystemControl
                    oS.Append(Shares.Pad(Hex(iNode), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(iSubcommand), True, 2, "0"c))
                    ' Data bytes are written highest index first. With Data(0 to 3) holding 1, 2,
                    ' 3, 4, the output is "04030201".
                    oS.Append(Shares.Pad(Hex(Data(3)), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(Data(2)), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(Data(1)), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(Data(0)), True, 2, "0"c))
                Case ModbusCommands.x42_ReadSystemControl
                    oS.Append(Shares.Pad(Hex(iNode), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(iSubcommand), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(Data(2)), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(Data(1)), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(Data(0)), True, 2, "0"c))
                ' Layout after ID and code is index(2), local register(4), remote register(4),
                ' slave ID(2), halved poll(2), threshold(4), hysteresis(2). Parse reads the x67
                ' reply with these same character positions.
                Case ModbusCommands.x66_WriteMasterMap
                    oS.Append(Shares.Pad(Hex(iIndex), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(iReg), True, 4, "0"c))
                    oS.Append(Shares.Pad(Hex(iRemReg), True, 4, "0"c))
                    oS.Append(Shares.Pad(Hex(sIDRem), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(iPollLocal), True, 2, "0"c))
                    oS.Append(Shares.Pad(Hex(iThresh), True, 4, "0"c))
                    oS.Append(Shares.Pad(Hex(iHyst), True, 2, "0"c))
                Case ModbusCommands.x67_ReadMasterMap
                    oS.Append(Shares.Pad(Hex(iIndex), True, 2, "0"c))
                Case ModbusCommands.x68_MasterModeTimeDelay
                    ' Reads through the Timeout property, which returns the value stored by
                    ' Initx68_MasterModeTimeDelay.
                    oS.Append(Shares.Pad(Hex(Timeout), True, 2, "0"c))
            End Select
            Return Shares.AppendCRC(oS.ToString)
        End Function
        ''' <summary>
        ''' Each interface method calls the shared builder, so the frame follows _Type rather than
        ''' which interface the caller used. An x03 reference to an object last set up by an x06
        ''' Init returns an x06 frame.
        ''' </summary>
        Private Function GetModbusCommand_x03_ReadHoldingRegister() As String Implements IModbusCommand_x03_ReadHoldingRegister.GetModbusCommand
            Return GetModbusCommand()
        End Function
        Private Function GetModbusCommand_x06_WriteSingleRegister() As String Implements IModbusCommand_x06_WriteSingleRegister.GetModbusCommand
            Return GetModbusCommand()
        End Function
        Private Function GetModbusCommand_x10_WriteMultipleRegisters() As String Implements IModbusCommand_x10_WriteMultipleRegisters.GetModbusCommand
            Return GetModbusCommand()
        End Function
        Private Function GetModbusCommand_x41_WriteSystemControl() As String Implements IModbusCommand_x41_WriteSystemControl.GetModbusCommand
            Return GetModbusCommand()
        End Function
        Private Function GetModbusCommand_x42_ReadSystemControl() As String Implements IModbusCommand_x42_ReadSystemControl.GetModbusCommand
            Return GetModbusCommand()
        End Function
        Private Function GetModbusCommand_x66_WriteMasterMap() As String Implements IModbusCommand_x66_WriteMasterMap.GetModbusCommand
            Return GetModbusCommand()
        End Function
        Private Function GetModbusCommand_x67_ReadMasterMap() As String Implements IModbusCommand_x67_ReadMasterMap.GetModbusCommand
            Return GetModbusCommand()
        End Function
        Private Function GetModbusCommand_x68_MasterModeTimeDelay() As String Implements IModbusCommand_x68_MasterModeTimeDelay.GetModbusCommand
            Return GetModbusCommand()
        End Function

        Private Function GetModbusCommand_ErrorResponse() As String Implements IModbusCommand_ErrorResponse.GetModbusCommand
            Return GetModbusCommand()
        End Function
#End Region ' Methods 

#Region " Module Scope Procedures "
        ''' <summary>
        ''' Derives the code from the enum member's name, not its numeric value. The first character
        ''' must be "x", and the next two characters are read as hex. So x10_WriteMultipleRegisters
        ''' gives &amp;H10, which is 16, and x66_WriteMasterMap gives 102. Names that do not start
        ''' with "x", such as Undefined, return -1.
        ''' </summary>
        Public Shared Function ToFunctionCode(ByVal InType As ModbusCommands) As Integer
            Dim rC As Integer = -1

            Dim sN As String = InType.ToString
            Select Case InType
                Case ModbusCommands.ErrorResponse
                    ' ErrorResponse has no hex code in its name, so its own enum value is returned
                    ' instead.
                    rC = ModbusCommands.ErrorResponse
                Case Else
                    If Len(sN) > 2 Then
                        If Mid(sN, 1, 1).ToLower = "x" Then
                            sN = "&H" & Mid(sN, 2, 2)
                            rC = CInt(sN)
                        End If
                    End If
            End Select

            Return rC
        End Function

        ''' <summary>
        ''' Maps a received function byte back to a kind. The listed error codes, including every
        ''' ModbusErrorCodes value numerically inside the two ranges, become ErrorResponse. Any
        ''' other code is cast straight to ModbusCommands.
        ''' </summary>
        Public Shared Function FromFunctionCode(ByVal iCode As Integer) As ModbusCommands
            Dim rC As ModbusCommands = ModbusCommands.Undefined
            Try
                Select Case iCode
                    Case ModbusErrorCodes.x83_ReadHoldingRegister
                        rC = ModbusCommands.ErrorResponse
                    Case ModbusErrorCodes.x86_WriteSingleRegister
                        rC = ModbusCommands.ErrorResponse
                    Case ModbusErrorCodes.x90_WriteMultipleRegisters
                        rC = ModbusCommands.ErrorResponse
                    Case ModbusErrorCodes.xC1_WriteSystemControl To ModbusErrorCodes.xC3_UnsolicitedResponse
                        rC = ModbusCommands.ErrorResponse
                    Case ModbusErrorCodes.xC6_SystemStatus
                        rC = ModbusCommands.ErrorResponse
                    Case ModbusErrorCodes.xE4_WriteIOPointLink To ModbusErrorCodes.xE8_MasterModeTimeDelay
                        rC = ModbusCommands.ErrorResponse
                    Case Else
                        ' CType does not check that the number is a defined member. Codes with no
                        ' matching member come back as bare numeric values rather than Undefined.
                        rC = CType(iCode, ModbusCommands)
                End Select
            Catch
            End Try
            Return rC
        End Function

        ''' <summary>
        ''' Keeps the last three decimal digits, so 40001 gives 1 and 41234 gives 234. VB Mod keeps
        ''' the sign of the dividend, so -1500 gives -500.
        ''' </summary>
        Public Shared Function GetBaseAddress(ByVal iAddress As Integer) As Integer
            Return iAddress Mod 1000
        End Function

        ''' <summary>
        ''' Treats the input as hex text. Characters 1-2 are the ID and 3-4 are the function code;
        ''' CInt throws if those two are not hex digits. Strings of three characters or fewer yield
        ''' an object with only OriginalDataString set.
        ''' </summary>
        Public Shared Function Parse(ByVal sInput As String) As clsModbusCommand
            Dim rC As New clsModbusCommand
            rC.OriginalDataString = sInput
            If Len(sInput) > 3 Then
                Dim iCmd As Integer = CInt("&H" & Mid(sInput, 3, 2))

                rC.ID = Mid(sInput, 1, 2)
                rC.CommandType = clsModbusCommand.FromFunctionCode(iCmd)
                Select Case rC.CommandType
                    Case ModbusCommands.ErrorResponse
                        If Len(sInput) > 5 Then
                            ' Keeps the raw function byte as the error code, so a later
                            ' GetModbusCommand writes the same byte back out.
                            rC.ErrorCode = CType(iCmd, ModbusErrorCodes)
                            rC.ExceptionCode = CInt("&H" & Mid(sInput, 5, 2))
                        End If
                    Case ModbusCommands.x03_ReadHoldingRegister
                        If Len(sInput) > 7 Then
                            ' Characters 5-6 are a byte count, and halving it gives registers.
                            ' "04" means two registers. The Double result is rounded half to even
                            ' when stored in the Integer, so an odd count such as 3 becomes 2.
                            Dim iRegsExpected As Integer = Val("&H" & Mid(sInput, 5, 2)) / 2
                            ' Sets the start register to 0 because a read reply holds values, not
                            ' an address. Inside this method the local iReg hides the field of the
                            ' same name.
                            rC.Initx03_ReadHoldingRegister(0, iRegsExpected)
                            Dim sSub As String = Mid(sInput, 7)
                            Dim iReg As Integer
                            rC.RegisterValues = New List(Of Integer)
                            ' Each register is four hex digits from character 7 on. The data must
                            ' hold 4 times the count of digits or the conversion throws.
                            For iReg = 1 To iRegsExpected
                                rC.RegisterValues.Add(CInt("&H" & Mid(sSub, (iReg - 1) * 4 + 1, 4)))
                            Next
                        End If
                    Case ModbusCommands.x06_WriteSingleRegister
                        ' Needs at least 12 characters: register at 5-8 and value at 9-12, each
                        ' four hex digits.
                        If Len(sInput) > 11 Then
                            rC.Register = CInt("&H" & Mid(sInput, 5, 4))
                            rC.WriteValue = CInt("&H" & Mid(sInput, 9, 4))
                        End If
                    Case ModbusCommands.x10_WriteMultipleRegisters
                        ' Reads only the start register and count from a reply. RegisterValues
                        ' keeps whatever list the constructor created.
                        If Len(sInput) > 11 Then
                            rC.Register = CInt("&H" & Mid(sInput, 5, 4))
                            rC.RegisterCount = CInt("&H" & Mid(sInput, 9, 4))
                        End If
                    Case ModbusCommands.x41_WriteSystemControl

                    Case ModbusCommands.x42_ReadSystemControl

                    Case ModbusCommands.x66_WriteMasterMap

                    Case ModbusCommands.x67_ReadMasterMap
                        ' Needs at least 24 characters and uses the same positions that the x66
                        ' builder writes. The remote ID is read as hex and stored as decimal text,
                        ' so "11" becomes "17".
                        If Len(sInput) > 23 Then
                            rC.MapIndex = CInt("&H" & Mid(sInput, 5, 2))
                            rC.Register = CInt("&H" & Mid(sInput, 7, 4))
                            rC.RemoteRegister = CInt("&H" & Mid(sInput, 11, 4))
                            rC.RemoteID = CInt("&H" & Mid(sInput, 15, 2)).ToString
                            rC.PollTimeout = CInt("&H" & Mid(sInput, 17, 2))
                            rC.ThresholdPercentage = CInt("&H" & Mid(sInput, 19, 4))
                            rC.Hysteresis = CInt("&H" & Mid(sInput, 23, 2))
                        End If
                    Case ModbusCommands.x68_MasterModeTimeDelay
                        ' This branch has no length guard. A four- or five-character input leaves
                        ' fewer than two digits after "&H", and CInt throws on an empty remainder.
                        rC.Timeout = CInt("&H" & Mid(sInput, 5, 2))
                End Select
                ' Runs for every parsed kind, undoing the halving done by the builder. A poll byte
                ' 0A (10) is stored as 20, and kinds that never set the poll stay at 0.
                rC.PollTimeout *= 2
            End If
            Return rC
        End Function
#End Region ' Module Scope Procedures 

#Region " Properties "
        ''' <summary>
        ''' Changing this alone re-labels the object. GetModbusCommand then writes whatever fields
        ''' belong to the new kind, using whatever values they already hold.
        ''' </summary>
        Public Property CommandType() As ModbusCommands
            Get
                Return _Type
            End Get
            Set(ByVal Value As ModbusCommands)
                _Type = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the exact text passed to Parse; frames built by GetModbusCommand do not set it.
        ''' </summary>
        Public Property OriginalDataString() As String
            Get
                Return sOrig
            End Get
            Set(ByVal Value As String)
                sOrig = Value
            End Set
        End Property

        Public Property ID() As String
            Get
                Return sID
            End Get
            Set(ByVal Value As String)
                sID = Value
            End Set
        End Property
        Public Property MapIndex() As Integer
            Get
                Return iIndex
            End Get
            Set(ByVal Value As Integer)
                iIndex = Value
            End Set
        End Property
        Public Property Register() As Integer
            Get
                Return iReg
            End Get
            Set(ByVal Value As Integer)
                iReg = Value
            End Set
        End Property
        Public Property RemoteRegister() As Integer
            Get
                Return iRemReg
            End Get
            Set(ByVal Value As Integer)
                iRemReg = Value
            End Set
        End Property
        Public Property RemoteID() As String
            Get
                Return sIDRem
            End Get
            Set(ByVal Value As String)
                sIDRem = Value
            End Set
        End Property
        ''' <summary>
        ''' Holds the doubled form; see the halving in GetModbusCommand.
        ''' </summary>
        Public Property PollTimeout() As Integer
            Get
                Return iPoll
            End Get
            Set(ByVal Value As Integer)
                iPoll = Value
            End Set
        End Property
        Public Property ThresholdPercentage() As Integer
            Get
                Return iThresh
            End Get
            Set(ByVal Value As Integer)
                iThresh = Value
            End Set
        End Property
        Public Property Hysteresis() As Integer
            Get
                Return iHyst
            End Get
            Set(ByVal Value As Integer)
                iHyst = Value
            End Set
        End Property
        Public Property Timeout() As Integer Implements IModbusCommand_x68_MasterModeTimeDelay.Timeout
            Get
                Return iTimeout
            End Get
            Set(ByVal Value As Integer)
                iTimeout = Value
            End Set
        End Property
        Public Property ErrorCode() As ModbusErrorCodes Implements IModbusCommand_ErrorResponse.ErrorCode
            Get
                Return iErrCode
            End Get
            Set(ByVal Value As ModbusErrorCodes)
                iErrCode = Value
            End Set
        End Property
        Public Property ExceptionCode() As Integer Implements IModbusCommand_ErrorResponse.ExceptionCode
            Get
                Return iException
            End Get
            Set(ByVal Value As Integer)
                iException = Value
            End Set
        End Property
        Public Property RegisterCount() As Integer
            Get
                Return iRegCnt
            End Get
            Set(ByVal Value As Integer)
                iRegCnt = Value
            End Set
        End Property
        Public Property WriteValue() As Integer Implements IModbusCommand_x06_WriteSingleRegister.WriteValue
            Get
                Return iValue
            End Get
            Set(ByVal Value As Integer)
                iValue = Value
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the stored list itself, so changes made by callers affect later
        ''' frames.
        ''' </summary>
        Public Property RegisterValues() As List(Of Integer) Implements IModbusCommand_x10_WriteMultipleRegisters.RegisterValues
            Get
                Return iValues
            End Get
            Set(ByVal Value As List(Of Integer))
                iValues = Value
            End Set
        End Property
        Public Property Node() As Integer
            Get
                Return iNode
            End Get
            Set(ByVal Value As Integer)
                iNode = Value
            End Set
        End Property
        Public Property SubCommand() As Integer
            Get
                Return iSubcommand
            End Get
            Set(ByVal Value As Integer)
                iSubcommand = Value
            End Set
        End Property
        ''' <summary>
        ''' As the default property, it allows indexing the object directly, as in cmd(2). Indices 0
        ''' to 4 are valid.
        ''' </summary>
        Default Public Property Data(ByVal iIndex As Integer) As Integer
            Get
                Return iData(iIndex)
            End Get
            Set(ByVal Value As Integer)
                iData(iIndex) = Value
            End Set
        End Property
#End Region ' Properties 

    End Class
End Namespace
