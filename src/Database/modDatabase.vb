Imports libMELNENO.MELNENO.HttpPush

Namespace Database

    ''' <summary>
    ''' Stores device pushes in the push tables of schema.sql. Every table name takes the caller's
    ''' prefix, so "A_" stores into "A_Push", "A_PushTX" and so on.
    ''' </summary>
    Public Module modDatabase

        ''' <summary>
        ''' The tables the push functions write, and PushCmd that clsMultihopPushCommandClear
        ''' updates. Each member's name is its table's name.
        ''' </summary>
        Public Enum Tables
            Push
            PushTX
            PushCmd
            PushEvent
            PushRegValue
            RegisterStatus
            PushOther
        End Enum

        ''' <summary>
        ''' The prefix followed by the table's name, in square brackets when bBrackets is True:
        ''' (PushCmd, True, "A_") gives "[A_PushCmd]".
        ''' </summary>
        Public Function TableName(ByVal InTable As Tables, ByVal bBrackets As Boolean, ByVal sPrefix As String) As String
            Dim sName As String = sPrefix & InTable.ToString
            If bBrackets Then sName = Shares.Surround(sName, Shares.SurroundTypes.SquareBraces)
            Return sName
        End Function

        ''' <summary>
        ''' Inserts the push row with its type, flag and the server's time, and returns the new row's
        ''' ID, which ties the push's other rows to it.
        ''' </summary>
        Public Function StorePush(ByVal sConnString As String, ByVal sUrl As String, ByVal sQuery As String, ByVal sPrefix As String, ByVal InType As PushTypes, ByVal bProcessed As Boolean) As Long
            Dim Cmd As New SqlClient.SqlCommand(String.Format("INSERT INTO {0} (Url,Query,PushType,Processed,Received) VALUES (@Url,@Query,@PushType,@Processed,@Received); SELECT SCOPE_IDENTITY()", TableName(Tables.Push, True, sPrefix)))
            Cmd.Parameters.AddWithValue("@Url", sUrl)
            Cmd.Parameters.AddWithValue("@Query", sQuery)
            Cmd.Parameters.AddWithValue("@PushType", CInt(InType))
            Cmd.Parameters.AddWithValue("@Processed", bProcessed)
            Cmd.Parameters.AddWithValue("@Received", TimeText(Now))
            Using Conn As New SqlClient.SqlConnection(sConnString)
                Conn.Open()
                Cmd.Connection = Conn
                Return CLng(Cmd.ExecuteScalar)
            End Using
        End Function

        ''' <summary>
        ''' The response text sent back to the device for push lPushID.
        ''' </summary>
        Public Sub StorePushTX(ByVal sConnString As String, ByVal lPushID As Long, ByVal sResponse As String, ByVal sPrefix As String)
            SQL.InsertRow(sConnString, New Object() {TableName(Tables.PushTX, True, sPrefix), "PushID", lPushID, "Response", sResponse})
        End Sub

        ''' <summary>
        ''' One event of push lPushID: "event1=on" gives index "1" and value "on".
        ''' </summary>
        Public Sub StoreEvent(ByVal sConnString As String, ByVal lPushID As Long, ByVal sIndex As String, ByVal sValue As String, ByVal sPrefix As String)
            SQL.InsertRow(sConnString, New Object() {TableName(Tables.PushEvent, True, sPrefix), "PushID", lPushID, "EventIdx", sIndex, "EventVal", sValue})
        End Sub

        ''' <summary>
        ''' One register value of push lPushID: "reg12=345" gives index "12" and value "345".
        ''' </summary>
        Public Sub StoreRegValue(ByVal sConnString As String, ByVal lPushID As Long, ByVal sIndex As String, ByVal sValue As String, ByVal sPrefix As String)
            SQL.InsertRow(sConnString, New Object() {TableName(Tables.PushRegValue, True, sPrefix), "PushID", lPushID, "RegIdx", sIndex, "RegVal", sValue})
        End Sub

        ''' <summary>
        ''' Keeps one row per register with its latest value: the row is updated in place, or
        ''' inserted when the register has none yet.
        ''' </summary>
        Public Sub StoreRegisterStatus(ByVal sConnString As String, ByVal iRegister As Integer, ByVal sValue As String, ByVal dTime As DateTime, ByVal bProcessed As Boolean, ByVal sPrefix As String)
            Dim oVals() As Object = New Object() {TableName(Tables.RegisterStatus, True, sPrefix), "RegID", iRegister, "RegVal", sValue, "RegTime", TimeText(dTime), "Processed", If(bProcessed, 1, 0)}
            ' The filter uses the @RegID parameter that UpdateRow makes for the RegID pair.
            If SQL.UpdateRow(sConnString, oVals, "RegID=@RegID") < 1 Then SQL.InsertRow(sConnString, oVals)
        End Sub

        ''' <summary>
        ''' One row for a parameter of the other types (ID, Flags, Rule, ERule, Point, Status, CCID),
        ''' with the type's number.
        ''' </summary>
        Public Sub StoreOther(ByVal sConnString As String, ByVal lPushID As Long, ByVal InType As ParameterTypes, ByVal sValue As String, ByVal sPrefix As String)
            SQL.InsertRow(sConnString, New Object() {TableName(Tables.PushOther, True, sPrefix), "PushID", lPushID, "ParamType", CInt(InType), "ParamVal", sValue})
        End Sub

        ''' <summary>
        ''' ISO 8601, which SQL Server reads the same whatever its language.
        ''' </summary>
        Private Function TimeText(ByVal dTime As DateTime) As String
            Return dTime.ToString("yyyy-MM-ddTHH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
