' Stand-in for the AVR ISP mkII programmer with a chip on its cable, and its command-line tool
' avrispmkii.exe, as libMELNENO's Atmel.AvrIspMkII.clsAvrIspMkIIProcess runs it:
'     avrispmkii.exe Command [Flash|Eeprom File] [FuseWord ExtendedFuse]
' The chip lives in the folder named by the environment variable AVRISPMKII_CHIP:
'     signature   its signature bytes, e.g. "1E 95 03"
'     fuses       its fuse bytes low, high, extended, e.g. "E2 D9 FF"
'     flash.hex, eeprom.eep   its memories (absent while blank)
'     noprogrammer   when present, no programmer is connected
'     nochip         when present, the chip does not answer
' It prints one line for each thing done, in the words that clsAvrIspMkIICommand.ParseOutput reads.
Module modAvrIspMkII
    Private msChip As String = Environment.GetEnvironmentVariable("AVRISPMKII_CHIP")

    Function Main(ByVal sArgs() As String) As Integer
        If File.Exists(Path.Combine(msChip, "noprogrammer")) Then
            Console.WriteLine("Avr isp not found.")
            Return 1
        ElseIf File.Exists(Path.Combine(msChip, "nochip")) Then
            Console.WriteLine("Could not enter program mode.")
            Return 1
        End If
        Console.WriteLine("Programming mode entered.")

        Dim sMemory As String = "", sFile As String = ""
        If sArgs.Length = 3 Then sMemory = sArgs(1) : sFile = sArgs(2)
        Dim sChipMemory As String = Path.Combine(msChip, IIf(sMemory = "Flash", "flash.hex", "eeprom.eep"))
        Dim sFuses() As String = File.ReadAllText(Path.Combine(msChip, "fuses")).Trim.Split(" "c)
        Select Case sArgs(0)
            Case "ReadSignature"
                Console.WriteLine("Signature read: " & File.ReadAllText(Path.Combine(msChip, "signature")).Trim)
            Case "EraseDevice"
                File.Delete(Path.Combine(msChip, "flash.hex"))
                File.Delete(Path.Combine(msChip, "eeprom.eep"))
                Console.WriteLine("Erased.")
            Case "ReadDevice"
                Console.WriteLine(sMemory & " read.")
                File.WriteAllText(sFile, Memory(sChipMemory))
                Console.WriteLine(sMemory & " output file written.")
            Case "WriteAndVerifyDevice"
                File.Copy(sFile, sChipMemory, True)
                Console.WriteLine(sMemory & " written.")
                Console.WriteLine(sMemory & IIf(Memory(sChipMemory) = File.ReadAllText(sFile), " verified.", " differs from file."))
            Case "VerifyDevice"
                Console.WriteLine(sMemory & IIf(Memory(sChipMemory) = File.ReadAllText(sFile), " verified.", " differs from file."))
            Case "ReadFuses"
                For i As Integer = 0 To 2
                    Console.WriteLine("Fuse {0} read: {1}", i, sFuses(i))
                Next
            Case "VerifyFuses"
                Dim bSame As Boolean = Convert.ToInt32(sArgs(1), 16) = Convert.ToInt32(sFuses(1) & sFuses(0), 16) _
                                       AndAlso Convert.ToInt32(sArgs(2), 16) = Convert.ToInt32(sFuses(2), 16)
                Console.WriteLine(IIf(bSame, "Fuses verified.", "Fuses differ."))
        End Select
        Console.WriteLine("Programming mode left.")
        Return 0
    End Function

    ''' <summary>
    ''' A memory's contents as Intel HEX; a blank one holds only the end-of-file record.
    ''' </summary>
    Private Function Memory(ByVal sChipMemory As String) As String
        If File.Exists(sChipMemory) Then Return File.ReadAllText(sChipMemory)
        Return ":00000001FF" & vbCrLf
    End Function
End Module
