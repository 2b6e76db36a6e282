Imports libMELNENO.MELNENO.Modbus

''' <summary>
''' One command object is reused across all frames, and each Init call sets it up for the next
''' expected frame.
''' </summary>
Public Class ModbusTests

    <Fact>
    Public Sub GetModbusCommand_BuildsEachFrameWithItsCrc()
        Dim c As New clsModbusCommand
        c.Initx03_ReadHoldingRegister(0, 2)
        ' The frame reads slave 01, function 03, start register 0000 and count 0002, followed by
        ' the two CRC bytes.
        Assert.Equal("010300000002C40B", c.GetModbusCommand)
        c.Initx06_WriteSingleRegister(1, 42)
        Assert.Equal("01060001002A59D5", CType(c, IModbusCommand_x06_WriteSingleRegister).GetModbusCommand)
        ' The frame holds start 000A, count 0002 and byte count 04, then 10 and 20 as 000A and
        ' 0014, followed by the CRC.
        c.Initx10_WriteMultipleRegisters(10, New List(Of Integer) From {10, 20})
        Assert.Equal("0110000A000204000A001453DD", c.GetModbusCommand)
        ' The Init overload is chosen by argument count, and the frames show function codes 41,
        ' 42, 66 and 67 for these four calls.
        c.Init(2, 3, 1, 2, 3, 4)
        Assert.Equal("0141020304030201A4B1", c.GetModbusCommand)
        c.Init(2, 3, 1, 2, 3)
        Assert.Equal("014202030302014DC6", c.GetModbusCommand)
        c.Init(3, &H10, &H20, 17, 20, 50, 5)
        Assert.Equal("01660300100020110A003205A593", c.GetModbusCommand)
        c.Init(3)
        Assert.Equal("0167034A31", c.GetModbusCommand)
        c.Initx68_MasterModeTimeDelay(10)
        Assert.Equal("01680A8FC7", CType(c, IModbusCommand_x68_MasterModeTimeDelay).GetModbusCommand)
        ' An exception frame carries 83, which is read function 03 with its high bit set, followed
        ' by exception code 02.
        c.Init(ModbusErrorCodes.x83_ReadHoldingRegister, 2)
        Assert.Equal("018302C0F1", CType(c, IModbusCommand_ErrorResponse).GetModbusCommand)
    End Sub

    <Fact>
    Public Sub Parse_RepliesBackIntoCommands()
        ' A read reply holds byte count 04 and then one 16-bit value for each register.
        Dim r = clsModbusCommand.Parse("010304000A0014DA3E")
        Assert.Equal(ModbusCommands.x03_ReadHoldingRegister, r.CommandType)
        Assert.Equal(New List(Of Integer) From {10, 20}, r.RegisterValues)

        r = clsModbusCommand.Parse("01060001002A59D5")
        Assert.Equal(1, r.Register)
        Assert.Equal(42, r.WriteValue)
        Assert.Equal("01060001002A59D5", r.GetModbusCommand)

        r = clsModbusCommand.Parse("0110000A000261CA")
        Assert.Equal(ModbusCommands.x10_WriteMultipleRegisters, r.CommandType)
        Assert.Equal(10, r.Register)
        Assert.Equal(2, r.RegisterCount)

        ' The function 67 reply lays out the same fields as the 66 frame built above, and the
        ' remote ID byte 11 comes back as the text 17.
        r = clsModbusCommand.Parse("01670300100020110A003205A16F")
        Assert.Equal(3, r.MapIndex)
        Assert.Equal(&H20, r.RemoteRegister)
        Assert.Equal("17", r.RemoteID)
        Assert.Equal(20, r.PollTimeout)
        Assert.Equal(50, r.ThresholdPercentage)
        Assert.Equal(5, r.Hysteresis)

        Assert.Equal(10, clsModbusCommand.Parse("01680A8FC7").Timeout)

        r = clsModbusCommand.Parse("018302C0F1")
        Assert.Equal(ModbusCommands.ErrorResponse, r.CommandType)
        Assert.Equal(ModbusErrorCodes.x83_ReadHoldingRegister, r.ErrorCode)
        Assert.Equal(2, r.ExceptionCode)
        Assert.Equal("018302C0F1", r.GetModbusCommand)
    End Sub

    <Fact>
    Public Sub FunctionCodesAndBaseAddress()
        ' ErrorResponse maps to 300 and Undefined maps to -1, neither of which is a real function
        ' code. E7, which has its high bit set, maps back to ErrorResponse.
        Assert.Equal(&H10, clsModbusCommand.ToFunctionCode(ModbusCommands.x10_WriteMultipleRegisters))
        Assert.Equal(300, clsModbusCommand.ToFunctionCode(ModbusCommands.ErrorResponse))
        Assert.Equal(-1, clsModbusCommand.ToFunctionCode(ModbusCommands.Undefined))
        Assert.Equal(ModbusCommands.x67_ReadMasterMap, clsModbusCommand.FromFunctionCode(&H67))
        Assert.Equal(ModbusCommands.ErrorResponse, clsModbusCommand.FromFunctionCode(&HE7))
        Assert.Equal(1, clsModbusCommand.GetBaseAddress(40001))
    End Sub

    <Fact>
    Public Sub Parse_ShortOrBadInput()
        ' Input too short to hold a function code stays Undefined but keeps the raw text.
        Dim r = clsModbusCommand.Parse("01")
        Assert.Equal(ModbusCommands.Undefined, r.CommandType)
        Assert.Equal("01", r.OriginalDataString)
        ' A reply too short for its fields keeps them at zero.
        Assert.Equal(0, clsModbusCommand.Parse("0106").WriteValue)
        ' Non-hex characters fail with InvalidCastException rather than giving an Undefined
        ' result.
        Assert.Throws(Of InvalidCastException)(Function() clsModbusCommand.Parse("01ZZ00"))
    End Sub

End Class
