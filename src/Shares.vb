' Shared helpers for hex command framing, number conversion and string formatting. AppendCRC turns
' hex text into bytes with str2hex, runs CRC over them and appends the result. TwosComplement
' backs both ToSigned16 and CheckSum8Bit, GetSurrounds supplies the pair used by one Surround
' overload and by SurroundRemove, and DateString calls TimeString. No state is shared, so call
' order does not matter.
Imports System
Imports System.Linq.Expressions
Imports System.Net.Dns
Imports libMELNENO.MELNENO.Modbus


Public Class Shares

    Public Enum SurroundTypes
        AngleBraces = 1
        Braces = 2
        SquareBraces = 3
        SquigglyBraces = 4
    End Enum

    ''' <summary>
    ''' Divides by 2^iBitWidth, not 2^iBitWidth - 1: at width 10, 512 gives 50 and the top reading
    ''' 1023 gives about 99.9.
    ''' </summary>
    Public Shared Function AsPercentage(ByVal dVal As Double, ByVal iBitWidth As Integer) As Double
        Dim dMax As Double = 2 ^ iBitWidth
        Select Case dMax
            Case 0
                Return Double.PositiveInfinity
            Case Else
                Return dVal / dMax * 100.0
        End Select
    End Function


    ''' <summary>
    ''' Reads the low 16 bits as signed: &amp;HFFFE gives -2 and &amp;H8000 gives -32768, while the
    ''' else branch drops bits 15 and up, so &amp;H17FFF gives 32767.
    ''' </summary>
    Public Shared Function ToSigned16(ByVal iValue As Integer) As Integer
        If (iValue And &H8000) Then
            Return -Shares.TwosComplement(iValue, 16)
        Else
            Return iValue And &H7FFF
        End If
    End Function

    ''' <summary>
    ''' Matches the trimmed, lower-cased text; empty, Nothing or unrecognised text such as "maybe"
    ''' returns bDefault.
    ''' </summary>
    Public Shared Function ToBoolean(ByVal sBoolean As String, Optional ByVal bDefault As Boolean = False) As Boolean
        Dim bRv As Boolean = bDefault

        If Len(sBoolean) > 0 Then
            Select Case sBoolean.ToLower.Trim
                Case "true", "t", "1", "y", "yes"
                    bRv = True
                Case "false", "f", "0", "n", "no"
                    bRv = False
            End Select
        End If

        Return bRv
    End Function

    ''' <summary>
    ''' Expects an even number of hex digits, since str2hex pairs them. The CRC is appended low byte
    ''' first as upper-case digits: a CRC of &amp;H1234 appends "3412".
    ''' </summary>
    Public Shared Function AppendCRC(ByVal command As String) As String
        Dim crc As Integer = Shares.CRC(Shares.str2hex(command), Len(command) / 2)
        Dim crcHi As Integer = crc >> 8
        Dim crcLo As Integer = crc And 255
        command += Hex(crcLo).PadLeft(2, "0") + Hex(crcHi).PadLeft(2, "0")
        Return command
    End Function

    ''' <summary>
    ''' CRC-16 in the Modbus form: start at &amp;HFFFF, XOR in each byte, then for each bit shift
    ''' right and XOR &amp;HA001 whenever the bit shifted out was 1. Only the first lbuf bytes are
    ''' read; lbuf 0 returns &amp;HFFFF.
    ''' </summary>
    Public Shared Function CRC(ByVal buf() As Byte, ByVal lbuf As Integer) As Integer
        Dim iCrc As Integer = &HFFFF, i, j, c As Integer

        For i = 0 To lbuf - 1
            iCrc = iCrc Xor buf(i)
            For j = 0 To 7
                c = iCrc And &H1
                ' Clearing bit 0 makes the division exact, so this is a one-bit right shift.
                iCrc = (iCrc And &HFFFE) / 2 And &H7FFF
                If (c > 0) Then iCrc = iCrc Xor &HA001
            Next
        Next

        Return iCrc
    End Function

    ''' <summary>
    ''' Packs digit pairs into bytes, first digit as the high nibble: "A5" gives &amp;HA5. An odd
    ''' final digit is dropped, as the output holds Len \ 2 bytes.
    ''' </summary>
    Public Shared Function str2hex(ByVal str As String) As Byte()
        Dim tmpbuf(Len(str) - 1) As Byte   ''temporary buffer of nibbles
        Dim buf(Len(str) \ 2 - 1) As Byte    ''final buffer of bytes, half the size of temporary buffer
        Dim y, x As Integer

        For y = 0 To str.Length - 1
            Select Case str(y) 'convert to nibble
                Case "0"
                    tmpbuf(y) = &H0
                Case "1"
                    tmpbuf(y) = &H1
                Case "2"
                    tmpbuf(y) = &H2
                Case "3"
                    tmpbuf(y) = &H3
                Case "4"
                    tmpbuf(y) = &H4
                Case "5"
                    tmpbuf(y) = &H5
                Case "6"
                    tmpbuf(y) = &H6
                Case "7"
                    tmpbuf(y) = &H7
                Case "8"
                    tmpbuf(y) = &H8
                Case "9"
                    tmpbuf(y) = &H9
                Case "a"
                    tmpbuf(y) = &HA
                Case "b"
                    tmpbuf(y) = &HB
                Case "c"
                    tmpbuf(y) = &HC
                Case "d"
                    tmpbuf(y) = &HD
                Case "e"
                    tmpbuf(y) = &HE
                Case "f"
                    tmpbuf(y) = &HF
                Case "A"
                    tmpbuf(y) = &HA
                Case "B"
                    tmpbuf(y) = &HB
                Case "C"
                    tmpbuf(y) = &HC
                Case "D"
                    tmpbuf(y) = &HD
                Case "E"
                    tmpbuf(y) = &HE
                Case "F"
                    tmpbuf(y) = &HF
                ' A non-hex character shows a message box and then counts as nibble 1, so
                ' conversion carries on.
                Case Else
                    MsgBox("Please enter a valid command")
                    tmpbuf(y) = &H1
            End Select
        Next

        For x = 0 To buf.Length - 1
            Dim c As Byte = tmpbuf(2 * x) << 4 'convert to 1 byte
            c = c + tmpbuf(2 * x + 1)
            buf(x) = c
        Next

        Return buf
    End Function


    ''' <summary>
    ''' Pads to a total width of iPad, on the left by default: "7" gives "07", while "123" stays as
    ''' it is.
    ''' </summary>
    Public Shared Function Pad(ByVal sString As String, Optional ByVal bLeft As Boolean = True, Optional ByVal iPad As Integer = 2, Optional ByVal sPad As Char = "0"c) As String
        Dim sRv As String

        If bLeft Then
            sRv = sString.PadLeft(iPad, sPad)
        Else
            sRv = sString.PadRight(iPad, sPad)
        End If

        Return sRv
    End Function

    ''' <summary>
    ''' Returns opener then closer; a value with no matching case, such as 0, leaves both empty.
    ''' </summary>
    Public Shared Function GetSurrounds(ByVal InType As SurroundTypes) As String()
        Dim sRv() As String = {"", ""}

        Select Case InType
            Case SurroundTypes.AngleBraces
                sRv(0) = "<"
                sRv(1) = ">"

            Case SurroundTypes.Braces
                sRv(0) = "("
                sRv(1) = ")"

            Case SurroundTypes.SquareBraces
                sRv(0) = "["
                sRv(1) = "]"

            Case SurroundTypes.SquigglyBraces
                sRv(0) = "{"
                sRv(1) = "}"

        End Select

        Return sRv
    End Function

    Public Shared Function Surround(ByVal sString As String, ByVal InType As SurroundTypes) As String
        Dim sSurrounds() As String = GetSurrounds(InType)
        If Len(sString) < 1 Then Return sSurrounds(0) & sSurrounds(1)

        Return sSurrounds(0) & sString & sSurrounds(1)
    End Function

    ''' <summary>
    ''' Nothing text gives just the two marks, e.g. "''", and Nothing for both arguments returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function Surround(ByVal sString As String, Optional ByVal sChar As String = "'") As String
        If sString Is Nothing AndAlso sChar Is Nothing Then Return Nothing
        If sString Is Nothing Then Return sChar & sChar

        Return sChar & sString & sChar
    End Function

    ''' <summary>
    ''' Strips the opener only if it is first and the closer only if it is last, independently:
    ''' "(abc)" and "(abc" both give "abc".
    ''' </summary>
    Public Shared Function SurroundRemove(ByVal sString As String, ByVal InType As SurroundTypes) As String
        Dim sSurrounds = GetSurrounds(InType)
        Dim sRv = sString
        If Len(sRv) <= 1 Then Return sRv

        If Mid(sRv, 1, 1) = sSurrounds(0) Then sRv = Mid(sRv, 2)
        If Mid(sRv, sRv.Length, 1) = sSurrounds(1) Then sRv = Mid(sRv, 1, sRv.Length - 1)

        Return sRv
    End Function

    ''' <summary>
    ''' Resolves this machine's own name through DNS and returns each address as text, which may mix
    ''' IPv4 and IPv6.
    ''' </summary>
    Public Shared Function GetIpAddress() As List(Of String)
        Dim sRv As List(Of String) = New List(Of String)
        Dim addrs As System.Net.IPAddress() = System.Net.Dns.GetHostAddresses(My.Computer.Name)
        Dim addr As System.Net.IPAddress

        For Each addr In addrs
            sRv.Add(addr.ToString())
        Next
        Return sRv
    End Function

    ''' <summary>
    ''' Strips one leading colon, adds each pair of hex digits and returns the two's complement of
    ''' the low byte: "0102" sums to 3 and gives "FD". A line that already ends with its checksum
    ''' gives "00", and empty input returns Nothing.
    ''' </summary>
    Public Shared Function CheckSum8Bit(ByVal sHexLine As String) As String
        Dim sRv As String = Nothing

        If Len(sHexLine) > 0 Then
            Dim i As Integer
            Dim sBytes As String = sHexLine
            If Mid(sBytes, 1, 1) = ":" Then sBytes = Mid(sBytes, 2)
            Dim iSum As Integer = 0

            For i = 1 To Len(sBytes) Step 2
                iSum += CInt("&H" & Mid(sBytes, i, 2))
            Next

            sRv = Hex(TwosComplement(iSum, 8)).PadLeft(2, "0")
        End If

        Return sRv
    End Function

    ''' <summary>
    ''' Masks to iBitWidth bits, inverts them and adds one: 3 at width 8 gives &amp;HFD. The result
    ''' is masked to iBitWidth bits too, so 0 gives 0.
    ''' </summary>
    Public Shared Function TwosComplement(ByVal iVal As Integer, ByVal iBitWidth As Integer) As Integer
        Dim iMax As Integer = (2 ^ iBitWidth) - 1
        Dim iRv As Integer
        iRv = iVal And iMax
        iRv = iRv Xor iMax
        iRv = (iRv + 1) And iMax
        Return iRv
    End Function

    ''' <summary>
    ''' A line breaks only once it exceeds iSentenceLength, so lines can run one word over and the
    ''' result ends with a space.
    ''' </summary>
    Public Shared Function SplitToolTip(ByVal strOrig As String, Optional ByVal iSentenceLength As Integer = 70) As String
        Dim space As String = " "
        Dim breaks As String = vbNewLine
        Dim words() As String
        Dim segment As String = ""
        Dim output As String = ""

        words = strOrig.Split(space)
        For Each word As String In words
            segment &= word & space
            If Len(segment) > iSentenceLength Then
                output &= segment & breaks
                segment = ""
            End If
        Next

        ' A tail under 8 characters rejoins the previous line by cutting the two-character
        ' vbNewLine: at limit 10, "alpha beta gamma" gives "alpha beta gamma ".
        If Len(segment) < 8 AndAlso output.Length >= 2 Then output = output.Substring(0, output.Length - 2)
        Return output & segment
    End Function

    ''' <summary>
    ''' The year is followed by a two-digit month and a two-digit day, then optionally sSplitChar
    ''' and the TimeString part.
    ''' </summary>
    Public Shared Function DateString(ByVal bIncludeTime As Boolean, Optional ByVal sSplitChar As String = " ") As String
        Dim sRv As String
        Dim dDate As DateTime = Now

        sRv = dDate.Year.ToString
        sRv &= dDate.Month.ToString.PadLeft(2, "0")
        sRv &= dDate.Day.ToString.PadLeft(2, "0")
        If bIncludeTime Then sRv &= sSplitChar & TimeString()

        Return sRv
    End Function

    ''' <summary>
    ''' Hour runs from 0 to 23, so the six digits give a 24-hour time.
    ''' </summary>
    Public Shared Function TimeString() As String
        Dim sRv As String
        Dim dDate As DateTime = Now

        sRv = dDate.Hour.ToString.PadLeft(2, "0")
        sRv &= dDate.Minute.ToString.PadLeft(2, "0")
        sRv &= dDate.Second.ToString.PadLeft(2, "0")

        Return sRv
    End Function

End Class
