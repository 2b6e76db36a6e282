Imports System.Web
Imports libMELNENO.MELNENO.HttpPush

''' <summary>
''' One fixture instance is shared by every test in the class. All tests use its connection string,
''' and each creates its own prefixed tables.
''' </summary>
Public Class HttpPushTests
    Implements IClassFixture(Of SqlServerStandIn)

    ''' <summary>
    ''' Uses each key prefix once, plus an unknown key zz.
    ''' </summary>
    Private Const sPUSH As String = "id=7&flags=1&reg12=345&reg13=9&event1=on&rule2=hi&erule4=lo&point3=5&status=ok&ccid=8901&zz=1"
    ''' <summary>
    ''' dev1 holds comma-separated device fields. Underscores split the survey and register
    ''' sub-fields. clr1 lists ids to clear, one of which is not numeric.
    ''' </summary>
    Private Const sMULTIHOP As String = "dev1=devaddr=ab12,name=Pump,slid=3,grn=95_yl=3_re=1_mi=1_ts=10:00,pushreg=5_val=12_units=C_type=T,pushreg=6_val=7&clr1=id=5,id=x"

    Private ReadOnly sConn As String

    Public Sub New(ByVal oServer As SqlServerStandIn)
        sConn = oServer.ConnString
    End Sub

    ''' <summary>
    ''' Loads src/Database/schema.sql with its tables named for sPrefix, so each test has its own.
    ''' </summary>
    Private Sub LoadSchema(ByVal sPrefix As String)
        ' Climbs four levels from the test output directory to reach the repository's src folder.
        Dim sFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "Database", "schema.sql")
        ' Prefixing every CREATE TABLE gives each test its own tables in the shared database.
        Database.SQL.ExecuteNonQuery(sConn, File.ReadAllText(sFile).Replace("CREATE TABLE ", "CREATE TABLE " & sPrefix))
    End Sub

    ''' <summary>
    ''' Each row of the query as its values joined by "|".
    ''' </summary>
    Private Function Rows(ByVal sQuery As String) As String()
        ' Nulls come out as empty text between the separators, and bits as True or False.
        Return Database.SQL.GetTable(sConn, True, sQuery).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Parse_SortsAPushByKey()
        Dim p = clsHttpPush.Parse(HttpUtility.ParseQueryString(sPUSH))
        ' "reg12" is stored under "12". The prefix is stripped and the index is kept as a string.
        Assert.Equal("345", p.Registers("12"))
        Assert.Equal("9", p.Registers("13"))
        Assert.Equal("on", p.Events("1"))
        Assert.Equal("hi", p.Rules("2"))
        Assert.Equal("lo", p.ERules("4"))
        Assert.Equal("5", p.Points("3"))
        ' Keys without an index (status, flags, ccid) collect their values into lists.
        Assert.Equal({"ok"}, p.Status.ToArray)
        Assert.Equal({"1"}, p.Flags.ToArray)
        Assert.Equal({"8901"}, p.CCIDs.ToArray)
        Assert.Equal("1", p.Unknowns("zz"))
        Assert.True(p(ParameterTypes.CCID) AndAlso p.HasRegister AndAlso p.HasUnknowns)
        ' The response echoes only the id parameter.
        Assert.Equal("id=7", p.ResponseHtml)
    End Sub

    <Fact>
    Public Sub AddParam_PrefixCaseAndResponseRules()
        Dim p As New clsHttpPush
        p.AddParam("REG5", "1")
        p.AddParam("reg5", "2")
        p.AddParam("Event1", "x")
        p.AddParam("reg", "y")
        p.AddParam("ID", "7")
        p.AddParam("id", "9")
        p.AddParam("", "lost")
        ' The register prefix is matched regardless of case, and repeated keys join their values
        ' with a comma.
        Assert.Equal("1,2", p.Registers("5"))
        Assert.False(p.HasEvent)
        ' "Event1" and an index-less "reg" are not taken as typed keys. Both end up among the
        ' unknowns.
        Assert.Equal("x", p.Unknowns("Event1"))
        Assert.Equal("y", p.Unknowns("reg"))
        ' Both id keys are echoed, each in its own case, joined with "&".
        Assert.Equal("ID=7&id=9", p.ResponseHtml)
        Assert.False(p(ParameterTypes.Rule))
    End Sub

    <Fact>
    Public Sub LogToDB_StoresThePushItsParametersAndResponse()
        LoadSchema("J14_")
        Dim req As New HttpRequest("", "http://127.0.0.1/push.aspx", sPUSH)
        Dim oLog As New clsHttpLogging(clsHttpPush.Parse(req.QueryString), sConn, "")
        oLog.LogToDB(req, "J14_")
        Assert.Equal({"1|http://127.0.0.1/push.aspx|" & sPUSH & "|0|False"}, Rows("SELECT ID, Url, Query, PushType, Processed FROM J14_Push"))
        Assert.Equal({"1|id=7"}, Rows("SELECT PushID, Response FROM J14_PushTX"))
        Assert.Equal({"1|1|on"}, Rows("SELECT PushID, EventIdx, EventVal FROM J14_PushEvent"))
        Assert.Equal({"1|12|345", "1|13|9"}, Rows("SELECT PushID, RegIdx, RegVal FROM J14_PushRegValue ORDER BY RegIdx"))
        ' ParamType codes as stored: 0 id, 1 flags, 2 rule, 3 erule, 4 point, 5 status, 6 ccid.
        Assert.Equal({"1|0|7", "1|1|1", "1|2|hi", "1|3|lo", "1|4|5", "1|5|ok", "1|6|8901"}, Rows("SELECT PushID, ParamType, ParamVal FROM J14_PushOther ORDER BY ParamType"))
        ' RegisterStatus gets one row per register, not yet processed.
        Assert.Equal({"1|12|345|False", "2|13|9|False"}, Rows("SELECT ID, RegID, RegVal, Processed FROM J14_RegisterStatus ORDER BY ID"))
    End Sub

    <Fact>
    Public Sub LogToDB_SecondPushUpdatesRegisterStatusInPlace()
        LoadSchema("P2_")
        For Each sQuery In {"reg12=345&reg13=9", "reg12=346&reg14=1&event3=true"}
            Dim req As New HttpRequest("", "http://127.0.0.1/push.aspx", sQuery)
            clsHttpPush.Parse(req.QueryString).LogToDB(sConn, req, "P2_")
        Next
        Assert.Equal({"1|12|345", "1|13|9", "2|12|346", "2|14|1"}, Rows("SELECT PushID, RegIdx, RegVal FROM P2_PushRegValue ORDER BY PushID, RegIdx"))
        ' RegisterStatus is keyed by register. Register 12 keeps ID 1 while its value changes to
        ' 346, and new register 14 gets ID 3. PushRegValue keeps both pushes.
        Assert.Equal({"1|12|346", "2|13|9", "3|14|1"}, Rows("SELECT ID, RegID, RegVal FROM P2_RegisterStatus ORDER BY ID"))
        ' Pushes without an id get an empty response.
        Assert.Equal({"1|", "2|"}, Rows("SELECT PushID, Response FROM P2_PushTX ORDER BY PushID"))
        ' A text column keeps "true" as sent; only a BIT column takes it as 1.
        Assert.Equal({"2|3|true"}, Rows("SELECT PushID, EventIdx, EventVal FROM P2_PushEvent"))
        Assert.Empty(Rows("SELECT * FROM P2_PushOther"))
        Dim dTime = CDate(Database.SQL.GetTable(sConn, True, "SELECT RegTime FROM P2_RegisterStatus WHERE RegID=12").Rows(0)(0))
        ' RegTime is stamped when the row is written.
        Assert.InRange(dTime, Now.AddMinutes(-5), Now)
    End Sub

    <Fact>
    Public Sub LogToDB_PushesFromSeveralThreadsEachTieTheirRowsToTheirOwnPush()
        LoadSchema("MT_")
        ' 8 threads × 5 pushes = 40 pushes, each with its own id from 1 to 75.
        Dim aThreads = Enumerable.Range(0, 8).Select(Function(t) New Threading.Thread(
            Sub()
                For i As Integer = 1 To 5
                    Dim req As New HttpRequest("", "http://127.0.0.1/push.aspx", "id=" & (t * 10 + i))
                    Call New clsHttpLogging(clsHttpPush.Parse(req.QueryString), sConn, "").LogToDB(req, "MT_")
                Next
            End Sub)).ToList
        aThreads.ForEach(Sub(t) t.Start())
        aThreads.ForEach(Sub(t) t.Join())
        ' Each push's response row carries that push's own ID.
        Assert.Equal(40, Rows("SELECT p.ID FROM MT_Push p JOIN MT_PushTX t ON t.PushID = p.ID WHERE p.Query = t.Response").Length)
    End Sub

    <Fact>
    Public Sub LogToFile_WritesTheRequestAndEntries()
        Dim sFile = Path.GetTempFileName
        Try
            Dim req As New HttpRequest("", "http://127.0.0.1/push.aspx", "id=7&reg12=345")
            Dim oLog As New clsHttpLogging("", sFile)
            oLog.LogToFile(req.QueryString, req)
            oLog.LogToFile("desc", New Exception("boom"))
            oLog.LogToFile("plain", False)
            Dim sText = File.ReadAllText(sFile)
            Assert.Contains("    Request.URL.OriginalString : http://127.0.0.1/push.aspx", sText)
            ' Each query key is written on its own line, indented by eight spaces. CRs are removed
            ' so the check ignores line-ending style.
            Assert.Contains(vbLf & "        id" & vbLf & "        reg12" & vbLf, sText.Replace(vbCr, ""))
            Assert.Contains(" : ERROR : desc : boom", sText)
            Assert.EndsWith(Environment.NewLine & "plain" & Environment.NewLine, sText)
            Assert.Equal("id=7&reg12=345", clsHttpLogging.RebuildQueryString(req.QueryString))
            ' An empty collection rebuilds to an empty string.
            Assert.Equal("", clsHttpLogging.RebuildQueryString(New Specialized.NameValueCollection))
        Finally
            File.Delete(sFile)
        End Try
        ' No file set: nothing is written and nothing is thrown.
        Dim oNone As New clsHttpLogging
        oNone.LogToFile("lost")
        oNone.LogToFile(New Specialized.NameValueCollection, Nothing)
    End Sub

    <Fact>
    Public Sub MultihopPush_ParsesAndLogsItsDevices()
        Dim m As New clsMultihopPush(sMULTIHOP)
        Dim d = m.Devices.Single
        Assert.Equal("ab12", d.DeviceAddress)
        Assert.Equal("Pump", d.DeviceName)
        ' grn=95 gives 95 greens, and the survey is valid.
        Assert.Equal(95.0, d.SiteSurvey.Greens)
        Assert.Equal("10:00", d.SiteSurvey.TimeStamp)
        Assert.True(d.SiteSurvey.IsValid)
        Assert.Equal({"5", "6"}, d.PushRegisters.Select(Function(r) r.ID).ToArray)
        Assert.Equal("12", d.PushRegisters.GetByID("5").Value)
        Assert.Equal("C", d.PushRegisters(0).Units)
        ' Clear ids are kept as text, including the non-numeric x.
        Assert.Equal({"5", "x"}, m.Commands.Single.ClearCommands.Select(Function(c) c.ID).ToArray)
        Assert.Equal(1, clsMultihopPush.Parse(HttpUtility.ParseQueryString(sMULTIHOP)).Devices.Count)
        LoadSchema("J16_")
        m.LogItPlease(sConn, "J16_", 1)
        ' Each field a push reports gets its key; the address matches in upper case; a device
        ' without one is skipped.
        Call New clsMultihopPush("dev1=devaddr=AB12,health=ok,grn=90_yl=10,pushreg=6_val=8&dev2=name=NoAddress").LogItPlease(sConn, "J16_", 2)
        ' The field columns hold the third LogItPlease argument of the call that last reported
        ' them. Slid 1 comes from the first call, Health 2 from the second, and Model was never
        ' reported. The AB12 push updated row 1, and the device without an address added none.
        Assert.Equal({"1|AB12|1||1|2"}, Rows("SELECT ID, Address, Name, Model, Slid, Health FROM J16_MhDevices"))
        Assert.Equal({"1|2|2|2|2|1"}, Rows("SELECT DeviceID, Green, Yellow, Red, Miss, Time FROM J16_MhSiteSurv"))
        ' Register 6 has no type or units reported, so those stay empty.
        Assert.Equal({"1|5|1|1|1|", "1|6|||2|"}, Rows("SELECT DeviceID, RegID, RegType, RegUnits, RegVal, RegTime FROM J16_MhRegisters ORDER BY RegID"))
    End Sub

    <Fact>
    Public Sub SiteSurvey_IsValidWithinTolerance()
        ' The four percentages sum to 100.5 in the first case and 97.5 in the second and third.
        ' The last argument alone turns the second case's result into the third's.
        Assert.True(clsMultihopSiteSurvey.IsValid(95, 3, 1, 1.5, 1))
        Assert.False(clsMultihopSiteSurvey.IsValid(95, 2, 0.5, 0, 1))
        Assert.True(clsMultihopSiteSurvey.IsValid(95, 2, 0.5, 0, -3))
    End Sub

    <Fact>
    Public Sub ClearIt_MarksPushCommandsProcessed()
        LoadSchema("J17_")
        For Each sCmd In {"a", "b", "c"}
            Database.SQL.InsertRow(sConn, New Object() {"J17_PushCmd", "Command", sCmd, "Processed", 0})
        Next
        Dim c = clsMultihopPushCommand.Parse("id=1,id=3,id=2x")
        ' Command keeps the text exactly as given.
        Assert.Equal("id=1,id=3,id=2x", c.Command)
        ' An id that is not a whole number is ignored.
        For Each oClear In c.ClearCommands
            oClear.ClearIt(sConn, "J17_")
        Next
        ' Rows 1 and 3 are marked processed. "2x" is skipped, so row 2 stays unprocessed.
        Assert.Equal({"1|True", "2|False", "3|True"}, Rows("SELECT ID, Processed FROM J17_PushCmd ORDER BY ID"))
    End Sub

End Class
