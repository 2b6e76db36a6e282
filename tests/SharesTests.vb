''' <summary>
''' Checks the shared helper routines: hex conversion, CRC and 8-bit checksums, signed and
''' percentage conversions, padding and bracket handling, tooltip wrapping, date and time strings,
''' and settings serialization through a temporary file. Bad hex input raises a prompt form, so one
''' test runs a WinForms timer that closes every open form while str2hex waits. The date test
''' repeats its reads until the clock second is unchanged, so all the compared strings come from the
''' same second.
''' </summary>
Public Class SharesTests

    <Fact>
    Public Sub HexAndChecksumHelpers()
        Assert.Equal(&HE181, Shares.CRC(New Byte() {1, 2}, 2))
        ' AppendCRC yields the same frame that the Modbus tests expect for a read of two
        ' registers.
        Assert.Equal("010300000002C40B", Shares.AppendCRC("010300000002"))
        Assert.Equal(New Byte() {&H1A, &HFF}, Shares.str2hex("1aFF"))
        ' A character that is not hex is prompted about (the prompt is closed here) and read as 1
        ' in its own place, not in another byte's.
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub() Application.OpenForms.Cast(Of Form).ToList.ForEach(Sub(f) f.Close())
            tmr.Start()
            Assert.Equal(New Byte() {0, 0, &H10}, Shares.str2hex("0000G0"))
            Assert.Empty(Shares.str2hex("G"))
        End Using
        ' The leading colon is skipped. 01 plus 02 is 03, whose 8-bit two's complement is FD.
        Assert.Equal("FD", Shares.CheckSum8Bit(":0102"))
        Assert.Equal(&HFD, Shares.TwosComplement(3, 8))
        Assert.Equal(-2, Shares.ToSigned16(&HFFFE))
        ' Only the low 16 bits count, so 17FFF becomes 7FFF.
        Assert.Equal(32767, Shares.ToSigned16(&H17FFF))
        ' 512 out of a 10-bit range of 1024 is 50 percent.
        Assert.Equal(50.0, Shares.AsPercentage(512, 10))
    End Sub

    <Fact>
    Public Sub TwosComplement_StaysWithinItsWidth()
        ' FF plus 01 overflows to 100, and its complement wraps to 00 within eight bits.
        Assert.Equal("00", Shares.CheckSum8Bit("FF01"))
        Assert.Equal(0, Shares.TwosComplement(&H100, 8))
        Assert.Equal(-32768, Shares.ToSigned16(&H8000))
        Assert.Null(Shares.CheckSum8Bit(""))
    End Sub

    <Fact>
    Public Sub TextHelpers()
        Assert.True(Shares.ToBoolean(" Yes "))
        Assert.False(Shares.ToBoolean("no", True))
        ' Unrecognised text falls back to the given default.
        Assert.True(Shares.ToBoolean("maybe", True))
        Assert.Equal("007", Shares.Pad("7", True, 3))
        Assert.Equal("7  ", Shares.Pad("7", False, 3, " "c))
        Assert.Equal("[abc]", Shares.Surround("abc", Shares.SurroundTypes.SquareBraces))
        Assert.Equal("{}", Shares.Surround("", Shares.SurroundTypes.SquigglyBraces))
        Assert.Equal("''", Shares.Surround(Nothing))
        Assert.Equal("""x""", Shares.Surround("x", """"))
        Assert.Equal(New String() {"", ""}, Shares.GetSurrounds(0))
        Assert.Equal("abc", Shares.SurroundRemove("(abc", Shares.SurroundTypes.Braces))
        Assert.Equal("<", Shares.SurroundRemove("<", Shares.SurroundTypes.AngleBraces))
        Dim sTip = Shares.SplitToolTip("one two three four five six", 10)
        ' A line breaks once it passes 10 characters, after the word that crosses that limit, and
        ' every word keeps its trailing space.
        Assert.Equal("one two three " & vbNewLine & "four five six ", sTip)
        Assert.NotEmpty(Shares.GetIpAddress())
    End Sub

    <Fact>
    Public Sub DateAndTimeStrings()
        Dim sBefore, sTime, sDate As String
        Do
            sBefore = Now.ToString("yyyyMMdd HHmmss")
            sTime = Shares.TimeString()
            sDate = Shares.DateString(True, "_")
        Loop Until sBefore = Now.ToString("yyyyMMdd HHmmss")
        Assert.Equal(sBefore.Substring(9), sTime)
        Assert.Equal(sBefore.Replace(" ", "_"), sDate)
        Assert.Equal(sBefore.Substring(0, 8), Shares.DateString(False))
    End Sub

    Public Class Sample
        Public Name As String
        Public Values As New List(Of Integer)
    End Class

    <Fact>
    Public Sub Serialization_WritesAndReadsSettingsFiles()
        Dim sFile = Path.GetTempFileName()
        Try
            Serialization.Serialize(New Sample With {.Name = "gauge", .Values = New List(Of Integer) From {4, 20}}, sFile)
            Dim oBack = Serialization.Deserialize(New Sample, sFile)
            Assert.Equal("gauge", oBack.Name)
            Assert.Equal(New List(Of Integer) From {4, 20}, oBack.Values)
            File.WriteAllText(sFile, "<Sample><Name>")
            ' A truncated file is reported as InvalidOperationException.
            Assert.Throws(Of InvalidOperationException)(Function() Serialization.Deserialize(New Sample, sFile))
        Finally
            File.Delete(sFile)
        End Try
    End Sub

End Class
