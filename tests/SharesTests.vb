Public Class SharesTests
    <Fact>
    Public Sub CheckSum8Bit_MasksTheTwosComplement()
        Assert.Equal("FD", Shares.CheckSum8Bit("0102"))
        Assert.Equal("00", Shares.CheckSum8Bit("FF01"))
    End Sub
End Class
