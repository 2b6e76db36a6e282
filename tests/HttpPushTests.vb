Imports System.Web
Imports libMELNENO.MELNENO.HttpPush

Public Class HttpPushTests

    Private Const sPUSH As String = "id=7&flags=1&reg12=345&reg13=9&event1=on&rule2=hi&erule4=lo&point3=5&status=ok&ccid=8901&zz=1"

    <Fact>
    Public Sub Job13_ParseSortsAPushByKey()
        Dim p = clsHttpPush.Parse(HttpUtility.ParseQueryString(sPUSH))
        Assert.Equal("345", p.Registers("12"))
        Assert.Equal("9", p.Registers("13"))
        Assert.Equal("on", p.Events("1"))
        Assert.Equal("hi", p.Rules("2"))
        Assert.Equal("lo", p.ERules("4"))
        Assert.Equal("5", p.Points("3"))
        Assert.Equal({"ok"}, p.Status.ToArray)
        Assert.Equal({"1"}, p.Flags.ToArray)
        Assert.Equal({"8901"}, p.CCIDs.ToArray)
        Assert.Equal("1", p.Unknowns("zz"))
        Assert.True(p(ParameterTypes.CCID) AndAlso p.HasRegister AndAlso p.HasUnknowns)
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
        Assert.Equal("1,2", p.Registers("5"))
        Assert.False(p.HasEvent)
        Assert.Equal("x", p.Unknowns("Event1"))
        Assert.Equal("y", p.Unknowns("reg"))
        Assert.Equal("ID=7&id=9", p.ResponseHtml)
        Assert.False(p(ParameterTypes.Rule))
    End Sub

    <Fact>
    Public Sub Job15_LogToFileWritesTheRequestAndEntries()
        Dim sFile = Path.GetTempFileName
        Try
            Dim req As New HttpRequest("", "http://127.0.0.1/push.aspx", "id=7&reg12=345")
            Dim oLog As New clsHttpLogging("", sFile)
            oLog.LogToFile(req.QueryString, req)
            oLog.LogToFile("desc", New Exception("boom"))
            oLog.LogToFile("plain", False)
            Dim sText = File.ReadAllText(sFile)
            Assert.Contains("    Request.URL.OriginalString : http://127.0.0.1/push.aspx", sText)
            Assert.Contains(vbLf & "        id" & vbLf & "        reg12" & vbLf, sText.Replace(vbCr, ""))
            Assert.Contains(" : ERROR : desc : boom", sText)
            Assert.EndsWith(Environment.NewLine & "plain" & Environment.NewLine, sText)
            Assert.Equal("id=7&reg12=345", clsHttpLogging.RebuildQueryString(req.QueryString))
            Assert.Equal("", clsHttpLogging.RebuildQueryString(New Specialized.NameValueCollection))
        Finally
            File.Delete(sFile)
        End Try
        ' No file set: nothing is written and nothing is thrown.
        Dim oNone As New clsHttpLogging
        oNone.LogToFile("lost")
        oNone.LogToFile(New Specialized.NameValueCollection, Nothing)
    End Sub

    Private Const sMULTIHOP As String = "dev1=devaddr=ab12,name=Pump,slid=3,grn=95_yl=3_re=1_mi=1_ts=10:00,pushreg=5_val=12_units=C_type=T,pushreg=6_val=7&clr1=id=5,id=x"

    <Fact>
    Public Sub Job16_MultihopPushParsesDevicesAndCommands()
        Dim m As New clsMultihopPush(sMULTIHOP)
        Dim d = m.Devices.Single
        Assert.Equal("ab12", d.DeviceAddress)
        Assert.Equal("Pump", d.DeviceName)
        Assert.Equal(95.0, d.SiteSurvey.Greens)
        Assert.Equal("10:00", d.SiteSurvey.TimeStamp)
        Assert.True(d.SiteSurvey.IsValid)
        Assert.Equal({"5", "6"}, d.PushRegisters.Select(Function(r) r.ID).ToArray)
        Assert.Equal("12", d.PushRegisters.GetByID("5").Value)
        Assert.Equal("C", d.PushRegisters(0).Units)
        Assert.Equal({"5", "x"}, m.Commands.Single.ClearCommands.Select(Function(c) c.ID).ToArray)
        Assert.Equal(1, clsMultihopPush.Parse(HttpUtility.ParseQueryString(sMULTIHOP)).Devices.Count)
    End Sub

    <Fact>
    Public Sub SiteSurvey_IsValidWithinTolerance()
        Assert.True(clsMultihopSiteSurvey.IsValid(95, 3, 1, 1.5, 1))
        Assert.False(clsMultihopSiteSurvey.IsValid(95, 2, 0.5, 0, 1))
        Assert.True(clsMultihopSiteSurvey.IsValid(95, 2, 0.5, 0, -3))
    End Sub

    <Fact>
    Public Sub Job17_PushCommandParse()
        Dim c = clsMultihopPushCommand.Parse("id=5,id=6,cmd=go")
        Assert.Equal("id=5,id=6,cmd=go", c.Command)
        Assert.Equal({"5", "6"}, c.ClearCommands.Select(Function(x) x.ID).ToArray)
    End Sub

End Class
