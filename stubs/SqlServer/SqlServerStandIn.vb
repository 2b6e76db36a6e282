' Stand-in for Microsoft SQL Server, for the project's Database.SQL calls (System.Data.SqlClient)
' on machines where no SQL Server can be had. It listens on 127.0.0.1 at the port given and speaks
' the part of TDS 7.4 that SqlClient uses: pre-login (no encryption), login, SQL batches and
' sp_executesql calls. Every statement runs on SQLite (Mono.Data.Sqlite) in the database file given,
' after bridging the T-SQL the project sends: IDENTITY(1,1) columns, GETDATE(), SCOPE_IDENTITY(),
' @@IDENTITY and TOP n. Results go back as result sets, row counts or SQL errors.
' Start: mono SqlServerStandIn.exe PORT DBFILE [SCRIPT.sql]   (the script runs first; GO lines or ';' split it)
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Module SqlServerStandIn

    ''' <summary>
    ''' The one SQLite connection; sessions take turns on it.
    ''' </summary>
    Private oDb As SqliteConnection
    Private ReadOnly bCollation() As Byte = {9, 4, &HD0, 0, &H34}

    Sub Main(ByVal args() As String)
        oDb = New SqliteConnection("Data Source=" & args(1))
        oDb.Open()
        If args.Length > 2 Then
            For Each sBatch As String In Regex.Split(File.ReadAllText(args(2)), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                For Each sStmt As String In SplitStatements(sBatch)
                    Try
                        Using Cmd As SqliteCommand = Prepare(sStmt, Nothing)
                            Cmd.ExecuteNonQuery()
                        End Using
                    Catch ex As SqliteException
                        Console.WriteLine(ex.Message)
                    End Try
                Next
            Next
        End If
        Dim oListener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        oListener.Start()
        Console.WriteLine("SqlServerStandIn listening on 127.0.0.1:" & args(0))
        Do
            Dim oClient As TcpClient = oListener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(oClient))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

#Region "Session"

    ''' <summary>
    ''' Answers one client's messages until it hangs up.
    ''' </summary>
    Private Sub Serve(ByVal oClient As TcpClient)
        Using oClient
            Dim s As NetworkStream = oClient.GetStream()
            Try
                Do
                    Dim iType As Integer
                    Dim b() As Byte = ReadMessage(s, iType)
                    If b Is Nothing Then Exit Do
                    Dim m As New MemoryStream
                    Dim w As New BinaryWriter(m)
                    Select Case iType
                        Case &H12 ' PRELOGIN: VERSION and ENCRYPTION = not supported
                            w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                        Case &H10 ' LOGIN7
                            Tok(w, &HE3, Sub(x)
                                             x.Write(CByte(1)) : BVar(x, "master") : BVar(x, "master")
                                         End Sub)
                            Tok(w, &HE3, Sub(x)
                                             x.Write(New Byte() {7, 5}) : x.Write(bCollation) : x.Write(CByte(0))
                                         End Sub)
                            Tok(w, &HE3, Sub(x)
                                             x.Write(CByte(4)) : BVar(x, "4096") : BVar(x, "4096")
                                         End Sub)
                            Tok(w, &HAD, Sub(x)
                                             x.Write(New Byte() {1, &H74, 0, 0, 4}) : BVar(x, "SqlServerStandIn") : x.Write(New Byte() {15, 0, 7, &HD0})
                                         End Sub)
                            Done(w, &HFD, 0, 0)
                        Case 1 ' SQL batch, after ALL_HEADERS
                            Dim p As Integer = BitConverter.ToInt32(b, 0)
                            Run(w, Encoding.Unicode.GetString(b, p, b.Length - p), Nothing)
                        Case 3 ' RPC
                            RunRpc(w, b)
                        Case 6 ' attention
                            Done(w, &HFD, &H20, 0)
                    End Select
                    Send(s, m.ToArray())
                Loop
            Catch ex As Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Reads packets up to the one marked end of message; Nothing when the client has gone.
    ''' </summary>
    Private Function ReadMessage(ByVal s As Stream, ByRef iType As Integer) As Byte()
        Dim m As New MemoryStream
        Dim h(7) As Byte
        Do
            If Not ReadAll(s, h) Then Return Nothing
            iType = h(0)
            Dim b((h(2) * 256 + h(3)) - 9) As Byte
            If Not ReadAll(s, b) Then Return Nothing
            m.Write(b, 0, b.Length)
        Loop Until (h(1) And 1) = 1
        Return m.ToArray()
    End Function

    Private Function ReadAll(ByVal s As Stream, ByVal b() As Byte) As Boolean
        Dim i As Integer = 0
        While i < b.Length
            Dim n As Integer = s.Read(b, i, b.Length - i)
            If n <= 0 Then Return False
            i += n
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends a reply (type 4) in packets of at most 4096 bytes.
    ''' </summary>
    Private Sub Send(ByVal s As Stream, ByVal b() As Byte)
        Dim i As Integer = 0
        Dim iPacket As Integer = 1
        Do
            Dim n As Integer = Math.Min(4088, b.Length - i)
            Dim iLast As Integer = If(i + n = b.Length, 1, 0)
            s.Write(New Byte() {4, CByte(iLast), CByte((n + 8) \ 256), CByte((n + 8) Mod 256), 0, 0, CByte(iPacket Mod 256), 0}, 0, 8)
            s.Write(b, i, n)
            i += n : iPacket += 1
        Loop Until i = b.Length
    End Sub

#End Region

#Region "Statements"

    ''' <summary>
    ''' sp_executesql: the statement, its declarations, then the named values.
    ''' </summary>
    Private Sub RunRpc(ByVal w As BinaryWriter, ByVal b() As Byte)
        Dim p As Integer = BitConverter.ToInt32(b, 0)
        Dim sStmt As String = Nothing
        Dim colParams As New List(Of SqliteParameter)
        Try
            If BitConverter.ToUInt16(b, p) <> &HFFFF OrElse BitConverter.ToUInt16(b, p + 2) <> 10 Then Throw New NotSupportedException("Only sp_executesql is served.")
            p += 6
            Dim i As Integer = 0
            While p < b.Length
                Dim sName As String = Encoding.Unicode.GetString(b, p + 1, b(p) * 2)
                p += b(p) * 2 + 2
                Dim oValue As Object = ReadValue(b, p)
                If i = 0 Then sStmt = oValue Else If i > 1 Then colParams.Add(New SqliteParameter(sName, oValue))
                i += 1
            End While
        Catch ex As Exception
            ErrorTok(w, ex.Message)
        End Try
        Dim bOk As Boolean = sStmt Is Nothing OrElse Run(w, sStmt, colParams)
        w.Write(CByte(&H79)) : w.Write(0)
        Done(w, &HFE, If(bOk AndAlso sStmt IsNot Nothing, 0, 2), 0)
    End Sub

    ''' <summary>
    ''' Reads one RPC value of the types SqlClient sends for the project's parameters.
    ''' </summary>
    Private Function ReadValue(ByVal b() As Byte, ByRef p As Integer) As Object
        Dim iType As Byte = b(p)
        Select Case iType
            Case &H26, &H68, &H6D, &H6F, &H6A, &H6C ' INTN BITN FLTN DATETIMN DECIMALN NUMERICN
                Dim iScale As Byte = b(p + 3)
                If iType = &H6A OrElse iType = &H6C Then p += 2
                Dim n As Integer = b(p + 2)
                p += 3
                Dim v As Object = DBNull.Value
                If n > 0 Then
                    Select Case iType
                        Case &H26 : v = If(n = 8, BitConverter.ToInt64(b, p), If(n = 4, BitConverter.ToInt32(b, p), If(n = 2, BitConverter.ToInt16(b, p), b(p))))
                        Case &H68 : v = b(p) <> 0
                        Case &H6D : v = If(n = 8, BitConverter.ToDouble(b, p), BitConverter.ToSingle(b, p))
                        Case &H6F : v = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, p)).AddTicks(BitConverter.ToUInt32(b, p + 4) * 100000L \ 3)
                        Case Else
                            Dim a(15) As Byte
                            Array.Copy(b, p + 1, a, 0, n - 1)
                            v = New Decimal(BitConverter.ToInt32(a, 0), BitConverter.ToInt32(a, 4), BitConverter.ToInt32(a, 8), b(p) = 0, iScale)
                    End Select
                End If
                p += n
                Return v
            Case &HE7, &HA7, &HEF, &HAF, &H63 ' NVARCHAR VARCHAR NCHAR CHAR NTEXT
                Dim iMax As Integer = BitConverter.ToUInt16(b, p + 1)
                Dim m As New MemoryStream
                Dim bNull As Boolean
                If iType = &H63 Then
                    p += 10
                    Dim n As Integer = BitConverter.ToInt32(b, p)
                    bNull = n < 0
                    If n > 0 Then m.Write(b, p + 4, n)
                    p += 4 + Math.Max(n, 0)
                ElseIf iMax = &HFFFF Then ' PLP chunks
                    p += 8
                    bNull = BitConverter.ToInt64(b, p) = -1
                    p += 8
                    Do Until bNull
                        Dim n As Integer = BitConverter.ToInt32(b, p)
                        m.Write(b, p + 4, n)
                        p += 4 + n
                        If n = 0 Then Exit Do
                    Loop
                Else
                    p += 8
                    Dim n As Integer = BitConverter.ToUInt16(b, p)
                    bNull = n = &HFFFF
                    If Not bNull Then m.Write(b, p + 2, n) : p += n
                    p += 2
                End If
                If bNull Then Return DBNull.Value
                Return If(iType = &HE7 OrElse iType = &HEF OrElse iType = &H63, Encoding.Unicode, Encoding.GetEncoding(28591)).GetString(m.ToArray())
        End Select
        Throw New NotSupportedException("Parameter type 0x" & Hex(iType) & " is not served.")
    End Function

    ''' <summary>
    ''' Runs each statement of a batch in turn, stopping at the first error. colParams, when not
    ''' Nothing, are the values of an sp_executesql call, whose statements end in DONEINPROC.
    ''' Returns False after an error.
    ''' </summary>
    Private Function Run(ByVal w As BinaryWriter, ByVal sBatch As String, ByVal colParams As List(Of SqliteParameter)) As Boolean
        Dim iTok As Byte = If(colParams Is Nothing, &HFD, &HFF)
        Dim bOk As Boolean = True
        ' The whole batch runs before another session's, so last_insert_rowid() is its own.
        SyncLock oDb
            For Each sStmt As String In SplitStatements(sBatch)
                Try
                    Using Cmd As SqliteCommand = Prepare(sStmt, colParams), r As SqliteDataReader = Cmd.ExecuteReader()
                        If r.FieldCount > 0 Then
                            Done(w, iTok, &H11, WriteRows(w, r))
                        ElseIf Regex.IsMatch(sStmt, "^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase) Then
                            Done(w, iTok, &H11, r.RecordsAffected)
                        Else
                            Done(w, iTok, 1, 0)
                        End If
                    End Using
                Catch ex As Exception
                    ErrorTok(w, ex.Message)
                    bOk = False
                    Exit For
                End Try
            Next
        End SyncLock
        If colParams Is Nothing Then Done(w, &HFD, If(bOk, 0, 2), 0)
        Return bOk
    End Function

    ''' <summary>
    ''' Splits on ';' outside quotes and brackets and drops -- comments.
    ''' </summary>
    Private Function SplitStatements(ByVal sBatch As String) As List(Of String)
        Dim colOut As New List(Of String)
        Dim sb As New StringBuilder
        Dim cQuote As Char = Nothing
        Dim i As Integer = 0
        While i < sBatch.Length
            Dim c As Char = sBatch(i)
            If cQuote <> Nothing Then
                If c = cQuote Then cQuote = Nothing
            ElseIf c = "-"c AndAlso i + 1 < sBatch.Length AndAlso sBatch(i + 1) = "-"c Then
                While i < sBatch.Length AndAlso sBatch(i) <> vbLf : i += 1 : End While
                Continue While
            ElseIf c = "'"c OrElse c = """"c Then
                cQuote = c
            ElseIf c = "["c Then
                cQuote = "]"c
            ElseIf c = ";"c Then
                colOut.Add(sb.ToString) : sb.Clear() : i += 1
                Continue While
            End If
            sb.Append(c) : i += 1
        End While
        colOut.Add(sb.ToString)
        colOut.RemoveAll(Function(s) s.Trim = "")
        Return colOut
    End Function

    ''' <summary>
    ''' The T-SQL the project sends, in SQLite's words; string literals are left as they are.
    ''' </summary>
    Private Function Prepare(ByVal sStmt As String, ByVal colParams As List(Of SqliteParameter)) As SqliteCommand
        Dim sParts() As String = Regex.Split(sStmt, "('(?:[^']|'')*')")
        For i As Integer = 0 To sParts.Length - 1 Step 2
            sParts(i) = Regex.Replace(sParts(i), "\[?\b(big)?int\b\]?\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER", RegexOptions.IgnoreCase)
            sParts(i) = Regex.Replace(sParts(i), "\bGETDATE\s*\(\s*\)", "datetime('now','localtime')", RegexOptions.IgnoreCase)
            sParts(i) = Regex.Replace(sParts(i), "\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", "last_insert_rowid()", RegexOptions.IgnoreCase)
        Next
        Dim sSql As String = String.Concat(sParts)
        Dim mTop As Match = Regex.Match(sSql, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
        If mTop.Success Then sSql = "SELECT " & sSql.Substring(mTop.Length) & " LIMIT " & mTop.Groups(1).Value
        Dim Cmd As New SqliteCommand(sSql, oDb)
        If colParams IsNot Nothing Then
            ' InsertRow and UpdateRow send every value as text, named after its column. As on SQL
            ' Server, "True" / "False" becomes 1 / 0 where it goes into a BIT column of the table.
            Dim colBits As New List(Of String)
            Dim mTable As Match = Regex.Match(sSql, "^\s*(?:INSERT\s+INTO|UPDATE)\s+\[?(\w+)", RegexOptions.IgnoreCase)
            If mTable.Success Then
                Using CmdInfo As New SqliteCommand("PRAGMA table_info(""" & mTable.Groups(1).Value & """)", oDb), r As SqliteDataReader = CmdInfo.ExecuteReader()
                    While r.Read()
                        If CStr(r("type")).ToUpper.Contains("BIT") Then colBits.Add("@" & CStr(r("name")).ToUpper)
                    End While
                End Using
            End If
            For Each prm As SqliteParameter In colParams
                If sSql.IndexOf(prm.ParameterName, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
                Dim oValue As Object = prm.Value
                If colBits.Contains(prm.ParameterName.ToUpper) AndAlso Regex.IsMatch(oValue.ToString, "^(true|false)$", RegexOptions.IgnoreCase) Then oValue = CBool(oValue)
                Cmd.Parameters.Add(New SqliteParameter(prm.ParameterName, oValue))
            Next
        End If
        Return Cmd
    End Function

#End Region

#Region "Tokens"

    ''' <summary>
    ''' COLMETADATA and a ROW for each row; the column types come from the declared types, or from
    ''' the values for expressions. Returns the row count.
    ''' </summary>
    Private Function WriteRows(ByVal w As BinaryWriter, ByVal r As SqliteDataReader) As Integer
        Dim n As Integer = r.FieldCount
        Dim colRows As New List(Of Object())
        While r.Read()
            Dim oRow(n - 1) As Object
            For j As Integer = 0 To n - 1
                Try
                    oRow(j) = r.GetValue(j)
                Catch ex As Exception
                    oRow(j) = r.GetString(j)
                End Try
            Next
            colRows.Add(oRow)
        End While
        Dim sKinds(n - 1) As String
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For j As Integer = 0 To n - 1
            Dim k As Integer = j
            Dim sDecl As String = If(r.GetDataTypeName(j), "").ToUpper
            Dim oFirst As Object = colRows.Select(Function(a) a(k)).FirstOrDefault(Function(v) Not IsDBNull(v))
            If sDecl = "" AndAlso oFirst IsNot Nothing Then sDecl = oFirst.GetType.Name.ToUpper
            sKinds(j) = If(sDecl.Contains("BIGINT") OrElse sDecl = "INT64", "L", If(sDecl.Contains("INT"), "I", If(sDecl.Contains("BIT") OrElse sDecl = "BOOLEAN", "B",
                        If(sDecl.Contains("DATE"), "D", If(sDecl.Contains("FLOA") OrElse sDecl.Contains("REAL") OrElse sDecl.Contains("DOUB"), "F", "S")))))
            w.Write(0) : w.Write(CUShort(1))
            Select Case sKinds(j)
                Case "L" : w.Write(New Byte() {&H26, 8})
                Case "I" : w.Write(New Byte() {&H26, 4})
                Case "B" : w.Write(New Byte() {&H68, 1})
                Case "D" : w.Write(New Byte() {&H6F, 8})
                Case "F" : w.Write(New Byte() {&H6D, 8})
                Case Else : w.Write(New Byte() {&HE7, &HFF, &HFF}) : w.Write(bCollation)
            End Select
            BVar(w, r.GetName(j))
        Next
        For Each oRow As Object() In colRows
            w.Write(CByte(&HD1))
            For j As Integer = 0 To n - 1
                Dim v As Object = oRow(j)
                If IsDBNull(v) Then
                    If sKinds(j) = "S" Then w.Write(ULong.MaxValue) Else w.Write(CByte(0))
                    Continue For
                End If
                Select Case sKinds(j)
                    Case "L" : w.Write(CByte(8)) : w.Write(CLng(v))
                    Case "I" : w.Write(CByte(4)) : w.Write(CInt(v))
                    Case "B" : w.Write(CByte(1)) : w.Write(CByte(If(CBool(v), 1, 0)))
                    Case "D"
                        Dim d As DateTime = CDate(v)
                        w.Write(CByte(8)) : w.Write((d.Date - New DateTime(1900, 1, 1)).Days) : w.Write(CUInt(d.TimeOfDay.Ticks * 3 \ 100000))
                    Case "F" : w.Write(CByte(8)) : w.Write(CDbl(v))
                    Case Else ' nvarchar(max): PLP length, one chunk, terminator
                        Dim a() As Byte = Encoding.Unicode.GetBytes(CStr(v))
                        w.Write(CULng(a.Length))
                        If a.Length > 0 Then w.Write(a.Length) : w.Write(a)
                        w.Write(0)
                End Select
            Next
        Next
        Return colRows.Count
    End Function

    ''' <summary>
    ''' A token with a two-byte length, its body written by fill.
    ''' </summary>
    Private Sub Tok(ByVal w As BinaryWriter, ByVal iTok As Byte, ByVal fill As Action(Of BinaryWriter))
        Dim m As New MemoryStream
        fill(New BinaryWriter(m))
        w.Write(iTok) : w.Write(CUShort(m.Length)) : w.Write(m.ToArray())
    End Sub

    Private Sub BVar(ByVal w As BinaryWriter, ByVal s As String)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>
    ''' DONE, DONEINPROC or DONEPROC: status bits 1 more, 2 error, &amp;H10 count valid.
    ''' </summary>
    Private Sub Done(ByVal w As BinaryWriter, ByVal iTok As Byte, ByVal iStatus As Integer, ByVal lCount As Long)
        w.Write(iTok) : w.Write(CUShort(iStatus)) : w.Write(CUShort(0)) : w.Write(lCount)
    End Sub

    ''' <summary>
    ''' ERROR, severity 16, so the client raises SqlException.
    ''' </summary>
    Private Sub ErrorTok(ByVal w As BinaryWriter, ByVal sMessage As String)
        Tok(w, &HAA, Sub(x)
                         x.Write(50000) : x.Write(New Byte() {1, 16}) : x.Write(CUShort(sMessage.Length)) : x.Write(Encoding.Unicode.GetBytes(sMessage))
                         BVar(x, "SqlServerStandIn") : BVar(x, "") : x.Write(1)
                     End Sub)
    End Sub

#End Region

End Module
