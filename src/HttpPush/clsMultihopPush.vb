' Reads a multihop push into device and command objects, then writes device details, site survey
' results and register readings to database tables. Input arrives either as a NameValueCollection
' or as a raw query string, which is first split into a collection. InitFromCollection then sends
' each key to the device parser or the command parser based on a three-letter prefix. LogItPlease
' works one device at a time: it finds or creates the device row by upper-cased address, updates
' that row, and upserts one site survey row plus one row per register with an ID, all in tables
' whose names start with the given table prefix.
Imports System.Collections.Specialized

Namespace HttpPush
    Public Class clsMultihopPush

        Private _Devs As List(Of clsMultihopDevice)
        Private _Cmds As List(Of clsMultihopPushCommand)

        Public Sub New()

            InitVars()

        End Sub

        Public Sub New(ByVal colInput As NameValueCollection)

            InitFromCollection(colInput)

        End Sub

        ''' <summary>
        ''' Splits on "&amp;" and then on the first "=", with no URL decoding. "dev1=abc" gives key
        ''' dev1 and value abc. A piece with no "=", with "=" first ("=x") or with "=" last ("a=")
        ''' is added whole as a key with an empty value.
        ''' </summary>
        Public Sub New(ByVal sQueryString As String)
            Dim colInput As New NameValueCollection
            Dim sStr As String, iPos As Integer


            If Len(sQueryString) > 0 Then
                For Each sStr In sQueryString.Split("&"c)
                    If Len(sStr) > 0 Then
                        iPos = InStr(sStr, "=")
                        If iPos > 1 AndAlso iPos < Len(sStr) Then
                            colInput.Add(Mid(sStr, 1, iPos - 1), Mid(sStr, iPos + 1))
                        Else
                            colInput.Add(sStr, "")
                        End If
                    End If
                Next
            End If

            InitFromCollection(colInput)

        End Sub

        ''' <summary>
        ''' Both lists start empty, so callers can enumerate them right away. Every constructor
        ''' reaches this, either directly or through InitFromCollection.
        ''' </summary>
        Private Sub InitVars()
            Devices = New List(Of clsMultihopDevice)
            Commands = New List(Of clsMultihopPushCommand)
        End Sub

        Private Sub InitFromCollection(ByVal colInput As NameValueCollection)
            Dim sKey As String
            Dim sPrefix As String
            Dim Dev As clsMultihopDevice
            Dim Cmd As clsMultihopPushCommand

            InitVars()

            For Each sKey In colInput.AllKeys
                ' The key must be longer than its prefix, so a bare "dev" is ignored. Only the
                ' first value of each key is parsed, and keys with any other prefix are dropped.
                If Len(sKey) > 3 Then
                    sPrefix = Mid$(sKey, 1, 3).ToLower.Trim
                    If sPrefix = "dev" Then
                        Dev = clsMultihopDevice.Parse(colInput.GetValues(sKey)(0))
                        Devices.Add(Dev)

                    ElseIf sPrefix = "fun" OrElse sPrefix = "cmd" OrElse sPrefix = "clr" Then
                        Cmd = clsMultihopPushCommand.Parse(colInput.GetValues(sKey)(0))
                        Commands.Add(Cmd)

                    End If
                End If
            Next

        End Sub

        Public Sub LogItPlease(ByVal sConn As String, ByVal sTable As String, ByVal iKeyID As Long)
            Dim oDev As clsMultihopDevice
            Dim sSelQuery As String
            Dim oMHDevicesColumns() As Object
            Dim oDT As DataTable
            Dim iDevID As Long
            Dim sUpdate, sUpperAddress As String
            Dim oSSTable As DataTable
            Dim sSSQuery, sSiteSurveyTable As String
            Dim oSSColumns() As Object
            Dim oRegister As clsMultihopPushRegister
            Dim oRegTable As DataTable
            Dim sRegQuery, sRegsTable As String
            Dim oRegColumns() As Object

            For Each oDev In Devices
                If Len(oDev.DeviceAddress) > 0 Then
                    ' Addresses are matched upper-cased so that lookups and inserts ignore case.
                    ' Single quotes are doubled before the address goes into the SQL literal.
                    sUpperAddress = oDev.DeviceAddress.ToUpper

                    sSelQuery = String.Format("SELECT * FROM {0}MhDevices WHERE Address='{1}'", sTable, sUpperAddress.Replace("'", "''"))

                    oMHDevicesColumns = New Object() {sTable & "MhDevices", "Address", sUpperAddress}

                    ' Find-or-insert: a row is inserted only when the lookup returns nothing, and
                    ' the table is then read again so that a freshly inserted ID can be taken.
                    ' When several rows match, the last one's ID is used.
                    oDT = Database.SQL.GetTable(sConn, True, sSelQuery)

                    If oDT Is Nothing OrElse oDT.Rows.Count < 1 Then
                        Database.SQL.InsertRow(sConn, oMHDevicesColumns)
                    End If

                    oDT = Database.SQL.GetTable(sConn, True, sSelQuery)

                    iDevID = CLng(Val(oDT.Rows(oDT.Rows.Count - 1)("ID")))

                    sUpdate = ""

                    ' Each piece has the form ",field=iKeyID" and appears only when the device
                    ' property is non-empty. For example, Name "A" and Type "" with key 7 give
                    ' ",[Name]=7", and the Mid call below drops the leading comma to form the SET
                    ' list.
                    sUpdate &= FormatUpdate("[Name]", oDev.DeviceName, iKeyID)
                    sUpdate &= FormatUpdate("[Type]", oDev.DeviceType, iKeyID)
                    sUpdate &= FormatUpdate("[LcdEeprom]", oDev.LcdEeprom, iKeyID)
                    sUpdate &= FormatUpdate("[LcdFirmware]", oDev.LcdFirmware, iKeyID)
                    sUpdate &= FormatUpdate("[Model]", oDev.ModelNumber, iKeyID)
                    sUpdate &= FormatUpdate("[RfEeprom]", oDev.RfEeprom, iKeyID)
                    sUpdate &= FormatUpdate("[RfFirmware]", oDev.RfFirmware, iKeyID)
                    sUpdate &= FormatUpdate("[Serial]", oDev.SerialNumber, iKeyID)
                    sUpdate &= FormatUpdate("[Slid]", oDev.SlaveId, iKeyID)
                    sUpdate &= FormatUpdate("[Health]", oDev.Health, iKeyID)

                    If Len(sUpdate) > 0 Then
                        sSelQuery = String.Format("UPDATE {0}MhDevices SET {1} WHERE ID={2}", sTable, Mid(sUpdate, 2), iDevID.ToString)

                        Database.SQL.ExecuteNonQuery(sConn, sSelQuery)
                    End If

                    sUpdate = ""

                    sUpdate &= FormatUpdate("[Green]", oDev.SiteSurvey.Greens.ToString, iKeyID)
                    sUpdate &= FormatUpdate("[Yellow]", oDev.SiteSurvey.Yellows.ToString, iKeyID)
                    sUpdate &= FormatUpdate("[Red]", oDev.SiteSurvey.Reds.ToString, iKeyID)
                    sUpdate &= FormatUpdate("[Miss]", oDev.SiteSurvey.Misses.ToString, iKeyID)
                    sUpdate &= FormatUpdate("[Time]", oDev.SiteSurvey.TimeStamp, iKeyID)

                    If Len(sUpdate) > 0 Then
                        sSiteSurveyTable = sTable & "MhSiteSurv"
                        ' The site survey is kept as one row per device, created with just its
                        ' DeviceID if absent and then updated in place.
                        sSSQuery = String.Format("SELECT * FROM {0} WHERE DeviceID={1}", sSiteSurveyTable, iDevID.ToString)

                        oSSTable = Database.SQL.GetTable(sConn, True, sSSQuery)

                        If oSSTable Is Nothing OrElse oSSTable.Rows.Count < 1 Then
                            oSSColumns = New Object() {sSiteSurveyTable, "DeviceID", iDevID.ToString}

                            Database.SQL.InsertRow(sConn, oSSColumns)
                        End If

                        sSelQuery = String.Format("UPDATE {0} SET {1} WHERE DeviceID={2}", sSiteSurveyTable, Mid(sUpdate, 2), iDevID.ToString)

                        Database.SQL.ExecuteNonQuery(sConn, sSelQuery)
                    End If

                    For Each oRegister In oDev.PushRegisters
                        sUpdate = ""

                        sUpdate &= FormatUpdate("[RegType]", oRegister.RegisterType, iKeyID)
                        sUpdate &= FormatUpdate("[RegUnits]", oRegister.Units, iKeyID)
                        sUpdate &= FormatUpdate("[RegVal]", oRegister.Value, iKeyID)
                        sUpdate &= FormatUpdate("[RegTime]", oRegister.Timestamp, iKeyID)

                        ' Registers without an ID are skipped, because their row is keyed by
                        ' device and RegID together.
                        If Len(sUpdate) > 0 AndAlso Len(oRegister.ID) > 0 Then
                            sRegsTable = sTable & "MhRegisters"
                            sRegQuery = String.Format("SELECT * FROM {0} WHERE DeviceID={1} AND RegID='{2}'", sRegsTable, iDevID.ToString, oRegister.ID.Replace("'", "''"))

                            oRegTable = Database.SQL.GetTable(sConn, True, sRegQuery)

                            If oRegTable Is Nothing OrElse oRegTable.Rows.Count < 1 Then
                                oRegColumns = New Object() {sRegsTable, "DeviceID", iDevID.ToString, "RegID", oRegister.ID}

                                Database.SQL.InsertRow(sConn, oRegColumns)
                            End If

                            sSelQuery = String.Format("UPDATE {0} SET {1} WHERE DeviceID={2} AND RegID='{3}'", sRegsTable, Mid(sUpdate, 2), iDevID.ToString, oRegister.ID.Replace("'", "''"))

                            Database.SQL.ExecuteNonQuery(sConn, sSelQuery)
                        End If
                    Next
                End If
            Next

        End Sub

        Private Function FormatUpdate(ByVal sField As String, ByVal sProp As String, ByVal iIdx As Long) As String

            Dim sRetVal As String = ""

            ' An empty field or property yields an empty string, which lets callers tell whether
            ' any SET piece was built.
            If Len(sField) > 0 AndAlso Len(sProp) > 0 Then
                sRetVal = "," & sField & "=" & iIdx.ToString
            End If

            Return sRetVal

        End Function

        ''' <summary>
        ''' Does the same as the collection constructor, offered as a factory that matches
        ''' clsHttpPush.Parse.
        ''' </summary>
        Public Shared Function Parse(ByVal colInput As NameValueCollection) As clsMultihopPush

            Return New clsMultihopPush(colInput)

        End Function

        Public Property Devices() As List(Of clsMultihopDevice)
            Get
                Return _Devs
            End Get
            Set(ByVal value As List(Of clsMultihopDevice))
                _Devs = value
            End Set
        End Property

        Public Property Commands() As List(Of clsMultihopPushCommand)
            Get
                Return _Cmds
            End Get
            Set(ByVal value As List(Of clsMultihopPushCommand))
                _Cmds = value
            End Set
        End Property

    End Class

End Namespace
