' Parses comma-separated key=value push strings into a device record with a site survey and a list
' of push registers, and parses command strings into lists of IDs whose database rows can be
' marked as processed. clsMultihopDevice.Parse splits on commas and then on "=". Most keys set a
' string property directly. The "grn" and "pushreg" fragments are passed whole to FillVals on the
' nested survey or register list, which split them again on underscores. clsMultihopPushRegisters
' finds or appends a register by the ID in each fragment. ClearIt must be called on each clear
' that clsMultihopPushCommand.Parse collects.
Namespace HttpPush

    <Serializable()> _
    Public Class clsMultihopDevice

        ''' <summary>
        ''' Each device field keeps the raw text from the push string; nothing is converted or
        ''' checked, and a key that is never seen leaves its field Nothing.
        ''' </summary>
        Private sDevAddr As String
        Private sSlid As String
        Private sName As String
        Private sType As String
        Private sModel As String
        Private sSerial As String
        Private sRfFw As String
        Private sRfEe As String
        Private sLcdFw As String
        Private sLcdEe As String
        Private sHealth As String
        Private sTimeStamp As String

        ''' <summary>
        ''' Both sub-objects are created with the device so that Parse can call FillVals on them
        ''' without a null check; the public setters can still replace them.
        ''' </summary>
        Private _SiteSurvey As New clsMultihopSiteSurvey
        Private _PushRegs As New clsMultihopPushRegisters

        Public Shared Function Parse(ByVal sQueryString As String) As clsMultihopDevice
            Dim cDev As New clsMultihopDevice
            Dim sVars() As String
            Dim sVar As String
            Dim sSplit() As String
            Dim sKey As String
            Dim sVal As String
            ' The outer split is on commas only, so underscore-joined fields inside a "grn" or
            ' "pushreg" fragment stay together in one sVar.
            sVars = sQueryString.Split(New Char() {","c})
            For Each sVar In sVars
                If Len(sVar) > 0 Then
                    sSplit = sVar.Split(New Char() {"="c})
                    ' A fragment with no "=" has an upper bound of 0 and is ignored.
                    If sSplit.GetUpperBound(0) > 0 Then
                        sKey = sSplit(0)
                        ' Only the text between the first and second "=" is taken here, which is
                        ' enough for the plain keys; the nested fragments are re-read from the
                        ' whole sVar instead.
                        sVal = sSplit(1)
                        ' An empty key or value skips the pair, so "name=" leaves DeviceName
                        ' unchanged rather than blanking it.
                        If Len(sKey) > 0 AndAlso Len(sVal) > 0 Then
                            ' Keys are matched after lowercasing and trimming, but values are kept
                            ' exactly as sent. Unknown keys fall through, and a repeated scalar
                            ' key overwrites the earlier value.
                            Select Case sKey.ToLower.Trim
                                Case "id"
                                    'skip this param
                                Case "devaddr"
                                    cDev.DeviceAddress = sVal
                                Case "slid"
                                    cDev.SlaveId = sVal
                                Case "name"
                                    cDev.DeviceName = sVal
                                Case "type"
                                    cDev.DeviceType = sVal
                                Case "model"
                                    cDev.ModelNumber = sVal
                                Case "serial"
                                    cDev.SerialNumber = sVal
                                Case "rf_fw"
                                    cDev.RfFirmware = sVal
                                Case "rf_ee"
                                    cDev.RfEeprom = sVal
                                Case "lcd_fw"
                                    cDev.LcdFirmware = sVal
                                Case "lcd_ee"
                                    cDev.LcdEeprom = sVal
                                Case "grn"
                                    ' Receives the full fragment, e.g. "grn=50_yl=30_re=10_mi=10",
                                    ' not just sVal.
                                    cDev.SiteSurvey.FillVals(sVar)
                                Case "health"
                                    cDev.Health = sVal
                                Case "pushreg"
                                    ' Each pushreg fragment fills or adds one register, so a
                                    ' string with several pushreg entries builds up the list in
                                    ' order.
                                    cDev.PushRegisters.FillVals(sVar)
                                Case "ts"
                                    cDev.Timestamp = sVal
                            End Select
                        End If
                    End If
                End If

            Next
            ' Returned even when nothing matched, with all strings Nothing and empty sub-objects.
            Return cDev
        End Function

        Public Property DeviceAddress() As String
            Get
                Return sDevAddr
            End Get
            Set(ByVal value As String)
                sDevAddr = value
            End Set
        End Property

        Public Property SlaveId() As String
            Get
                Return sSlid
            End Get
            Set(ByVal value As String)
                sSlid = value
            End Set
        End Property

        Public Property DeviceName() As String
            Get
                Return sName
            End Get
            Set(ByVal value As String)
                sName = value
            End Set
        End Property

        Public Property DeviceType() As String
            Get
                Return sType
            End Get
            Set(ByVal value As String)
                sType = value
            End Set
        End Property

        Public Property ModelNumber() As String
            Get
                Return sModel
            End Get
            Set(ByVal value As String)
                sModel = value
            End Set
        End Property

        Public Property SerialNumber() As String
            Get
                Return sSerial
            End Get
            Set(ByVal value As String)
                sSerial = value
            End Set
        End Property

        Public Property RfFirmware() As String
            Get
                Return sRfFw
            End Get
            Set(ByVal value As String)
                sRfFw = value
            End Set
        End Property

        Public Property RfEeprom() As String
            Get
                Return sRfEe
            End Get
            Set(ByVal value As String)
                sRfEe = value
            End Set
        End Property

        Public Property LcdFirmware() As String
            Get
                Return sLcdFw
            End Get
            Set(ByVal value As String)
                sLcdFw = value
            End Set
        End Property

        Public Property LcdEeprom() As String
            Get
                Return sLcdEe
            End Get
            Set(ByVal value As String)
                sLcdEe = value
            End Set
        End Property

        Public Property Health() As String
            Get
                Return sHealth
            End Get
            Set(ByVal value As String)
                sHealth = value
            End Set
        End Property

        Public Property Timestamp() As String
            Get
                Return sTimeStamp
            End Get
            Set(ByVal value As String)
                sTimeStamp = value
            End Set
        End Property

        Public Property SiteSurvey() As clsMultihopSiteSurvey
            Get
                Return _SiteSurvey
            End Get
            Set(ByVal value As clsMultihopSiteSurvey)
                _SiteSurvey = value
            End Set
        End Property

        Public Property PushRegisters() As clsMultihopPushRegisters
            Get
                Return _PushRegs
            End Get
            Set(ByVal value As clsMultihopPushRegisters)
                _PushRegs = value
            End Set
        End Property

    End Class

    <Serializable()> _
    Public Class clsMultihopSiteSurvey

        ''' <summary>
        ''' The four percentages default to 0, so any colour missing from the push string counts as
        ''' zero in IsValid.
        ''' </summary>
        Private sTime As String
        Private _Green As Double
        Private _Yellow As Double
        Private _Red As Double
        Private _Miss As Double

        Public Property TimeStamp() As String
            Get
                Return sTime
            End Get
            Set(ByVal value As String)
                sTime = value
            End Set
        End Property

        Public Property Greens() As Double
            Get
                Return _Green
            End Get
            Set(ByVal value As Double)
                _Green = value
            End Set
        End Property

        Public Property Yellows() As Double
            Get
                Return _Yellow
            End Get
            Set(ByVal value As Double)
                _Yellow = value
            End Set
        End Property

        Public Property Reds() As Double
            Get
                Return _Red
            End Get
            Set(ByVal value As Double)
                _Red = value
            End Set
        End Property

        Public Property Misses() As Double
            Get
                Return _Miss
            End Get
            Set(ByVal value As Double)
                _Miss = value
            End Set
        End Property

        Public Function IsValid() As Boolean
            ' Uses a fixed tolerance of 1, accepting sums from 99 through 101 inclusive.
            Return IsValid(_Green, _Yellow, _Red, _Miss, 1)
        End Function

        ''' <summary>
        ''' Checks that the four shares add up to 100 within the tolerance. For example,
        ''' 50+30+10+10=100 passes, while 50+30+10+12=102 fails with tolerance 1.
        ''' </summary>
        Public Shared Function IsValid(ByVal dGreen As Double, ByVal dYellow As Double, ByVal dRed As Double, ByVal dMisses As Double, ByVal dTolerance As Double) As Boolean
            Dim bReturn As Boolean
            Dim dMin As Double
            Dim dMax As Double
            Dim dSum As Double

            ' Math.Abs makes a negative tolerance act like the positive one, so the band is always
            ' centred on 100.
            dMin = 100 - Math.Abs(dTolerance)
            dMax = 100 + Math.Abs(dTolerance)
            dSum = (dGreen + dYellow + dRed + dMisses)
            bReturn = True
            ' The comparisons are strict, so a sum exactly on dMin or dMax still counts as valid.
            If dSum < dMin Then bReturn = False
            If dSum > dMax Then bReturn = False
            Return bReturn
        End Function

        Public Sub FillVals(ByVal sPushString As String)
            Dim sVars() As String
            Dim iVar As Integer
            Dim sSplit() As String
            Dim dVal As Double

            ' An empty or Nothing string leaves every value as it was.
            If Len(sPushString) > 0 Then
                sVars = sPushString.Split(New Char() {"_"c})
                ' Val reads a leading number and gives 0 for text such as "grn=50". The loop below
                ' then overwrites Green whenever a piece starting with "gr" carries a value.
                _Green = Val(sVars(0))
                For iVar = 0 To sVars.GetUpperBound(0)
                    sSplit = sVars(iVar).Split(New Char() {"="c})
                    ' A piece needs an "=" and a key of at least two characters. Only the first
                    ' two key characters are compared, so "grn", "green" and "gr" all set Green.
                    If sSplit.GetUpperBound(0) > 0 AndAlso Len(sSplit(0)) > 1 Then
                        ' Val stops at the first non-numeric character and gives 0 for an empty or
                        ' non-numeric value, so "yl=abc" sets Yellow to 0.
                        dVal = Val(sSplit(1))
                        Select Case Mid(sSplit(0), 1, 2).ToLower.Trim
                            Case "gr"
                                _Green = dVal
                            Case "yl"
                                _Yellow = dVal
                            Case "re"
                                _Red = dVal
                            Case "mi"
                                _Miss = dVal
                            Case "ts"
                                ' The timestamp keeps the raw text after "=" and is not passed
                                ' through Val.
                                sTime = sSplit(1)
                        End Select
                    End If
                Next
            End If
        End Sub

    End Class

    <Serializable()> _
    Public Class clsMultihopPushRegisters
        Inherits System.Collections.Generic.List(Of clsMultihopPushRegister)

        ''' <summary>
        ''' Example: "pushreg=5_units=C_val=21.3" gives a first piece of "pushreg=5" and an sID of
        ''' "5". The register with ID "5" is then fetched or created, and the whole string fills it.
        ''' </summary>
        Public Sub FillVals(ByVal sPushString As String)
            Dim sID As String
            Dim oPushReg As clsMultihopPushRegister
            ' If the string has no underscore, the whole string is the first piece.
            sID = sPushString.Split("_"c)(0)
            ' A first piece without "=" is used as the ID as it stands.
            If sID.Contains("=") Then sID = sID.Substring(sID.IndexOf("=") + 1)
            ' GetByID never returns Nothing here, because a missing ID yields a freshly appended
            ' register.
            oPushReg = GetByID(sID)
            oPushReg.FillVals(sPushString)
        End Sub

        ''' <summary>
        ''' Scans the list twice: ContainsID decides, then the loop fetches the first register with
        ''' an equal ID. When none matches, a blank register is appended and returned.
        ''' </summary>
        Public Function GetByID(ByVal sID As String) As clsMultihopPushRegister
            Dim oPushReg As clsMultihopPushRegister
            Dim oReturn As clsMultihopPushRegister
            oReturn = Nothing
            If ContainsID(sID) Then
                For Each oPushReg In Me
                    If oPushReg.ID = sID Then
                        oReturn = oPushReg
                        Exit For
                    End If
                Next
            Else
                ' The new register's ID stays Nothing until its FillVals runs. A later fragment
                ' with the same ID finds it only after that call.
                oReturn = New clsMultihopPushRegister
                Me.Add(oReturn)
            End If
            Return oReturn
        End Function

        Public Function ContainsID(ByVal sID As String) As Boolean
            Dim oPushReg As clsMultihopPushRegister
            Dim bReturn As Boolean
            bReturn = False
            For Each oPushReg In Me
                ' Stops at the first match, so a duplicate ID further along is never looked at.
                If oPushReg.ID = sID Then
                    bReturn = True
                    Exit For
                End If
            Next
            Return bReturn
        End Function

    End Class

    <Serializable()> _
    Public Class clsMultihopPushRegister

        ''' <summary>
        ''' All register fields keep raw text; Value is not parsed as a number.
        ''' </summary>
        Private sType As String
        Private sUnits As String
        Private sValue As String
        Private sTime As String
        Private sID As String

        Public Property RegisterType() As String
            Get
                Return sType
            End Get
            Set(ByVal value As String)
                sType = value
            End Set
        End Property

        Public Property Units() As String
            Get
                Return sUnits
            End Get
            Set(ByVal value As String)
                sUnits = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return sValue
            End Get
            Set(ByVal value As String)
                sValue = value
            End Set
        End Property

        Public Property Timestamp() As String
            Get
                Return sTime
            End Get
            Set(ByVal value As String)
                sTime = value
            End Set
        End Property

        Public Property ID() As String
            Get
                Return sID
            End Get
            Set(ByVal value As String)
                sID = value
            End Set
        End Property

        Public Sub FillVals(ByVal sPushString As String)
            Dim sVars() As String
            Dim iVar As Integer
            Dim sSplit() As String
            Dim sVal As String
            ' An empty string leaves the register unchanged, including its ID.
            If Len(sPushString) > 0 Then
                sVars = sPushString.Split(New Char() {"_"c})
                ' The ID first gets the whole first piece, such as "pushreg=5". The "pushreg" case
                ' in the loop then replaces it with "5".
                sID = sVars(0)
                For iVar = 0 To sVars.GetUpperBound(0)
                    sSplit = sVars(iVar).Split(New Char() {"="c})
                    ' Resetting sVal on every piece means a key with no "=" or an empty value sets
                    ' its field to "" rather than keeping the old text.
                    sVal = ""
                    If sSplit.GetUpperBound(0) > 0 AndAlso Len(sSplit(1)) > 0 Then
                        sVal = sSplit(1)
                    End If
                    ' Keys must match exactly after lowercasing and trimming. This differs from
                    ' the survey's two-character prefix match, so "value=" is ignored here.
                    Select Case sSplit(0).ToLower.Trim
                        Case "pushreg"
                            sID = sVal
                        Case "units"
                            sUnits = sVal
                        Case "val"
                            sValue = sVal
                        Case "type"
                            sType = sVal
                        Case "ts"
                            sTime = sVal
                    End Select
                Next
            End If
        End Sub

    End Class

    Public Class clsMultihopPushCommand

        ''' <summary>
        ''' _ID is only set through the property; Parse never assigns it.
        ''' </summary>
        Private _ID As Long
        Private _Cmd As String
        Private _Clears As New List(Of clsMultihopPushCommandClear)

        Public Sub New()
        End Sub

        Public Sub New(ByVal sCmd As String)
            _Cmd = sCmd
        End Sub

        Public Property ID() As Long
            Get
                Return _ID
            End Get
            Set(ByVal value As Long)
                _ID = value
            End Set
        End Property

        Public Property Command() As String
            Get
                Return _Cmd
            End Get
            Set(ByVal value As String)
                _Cmd = value
            End Set
        End Property

        Public Property ClearCommands() As List(Of clsMultihopPushCommandClear)
            Get
                Return _Clears
            End Get
            Set(ByVal value As List(Of clsMultihopPushCommandClear))
                _Clears = value
            End Set
        End Property

        Public Shared Function Parse(ByVal sQuery As String) As clsMultihopPushCommand
            ' The whole query is kept as Command through the constructor before it is split.
            Dim oReturn As New clsMultihopPushCommand(sQuery)
            Dim asVars() As String
            Dim sVar As String
            Dim asSplit() As String
            Dim sKey As String
            Dim sVal As String

            ' Only "id" keys are used. For example, "id=12,id=15" produces two clear objects with
            ' IDs "12" and "15", in that order. Other keys, and pairs with an empty side or no
            ' "=", are skipped.
            asVars = sQuery.Split(New Char() {","c})
            For Each sVar In asVars
                If Len(sVar) > 0 Then
                    asSplit = sVar.Split(New Char() {"="c})
                    If asSplit.GetUpperBound(0) > 0 Then
                        sKey = asSplit(0)
                        ' As in the device parser, text after a second "=" is dropped, so
                        ' "id=12=x" yields "12".
                        sVal = asSplit(1)
                        If Len(sKey) > 0 AndAlso Len(sVal) > 0 Then
                            Select Case sKey.ToLower.Trim
                                Case "id"
                                    ' Duplicate IDs are not merged, so the same row can appear in
                                    ' ClearCommands more than once.
                                    oReturn.ClearCommands.Add(New clsMultihopPushCommandClear(sVal))
                            End Select
                        End If
                    End If
                End If
            Next
            Return oReturn
        End Function

    End Class

    Public Class clsMultihopPushCommandClear

        ''' <summary>
        ''' The ID is kept as text and only parsed when ClearIt runs.
        ''' </summary>
        Private _ID As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal sID As String)
            _ID = sID
        End Sub

        ''' <summary>
        ''' Sets the Processed column to "1" on the push command row whose ID equals _ID, in the
        ''' table that Database.TableName gives for the prefix.
        ''' </summary>
        Public Sub ClearIt(ByVal sConnString As String, ByVal sTablePrefix As String)
            Dim oVals() As Object
            Dim lID As Long
            ' The array holds the table name, then the column, then the value, in the order handed
            ' to Database.SQL.UpdateRow.
            oVals = New Object() {Database.TableName(Database.Tables.PushCmd, True, sTablePrefix), "Processed", "1"}
            ' Only an ID that parses as a Long reaches the update, and the numeric value rather
            ' than the raw text goes into the condition. Nothing, "" or "abc" makes ClearIt do
            ' nothing.
            If Long.TryParse(_ID, lID) Then
                Database.SQL.UpdateRow(sConnString, oVals, "ID=" & lID)
            End If
        End Sub

        Public Property ID() As String
            Get
                Return _ID
            End Get
            Set(ByVal value As String)
                _ID = value
            End Set
        End Property

    End Class

End Namespace
