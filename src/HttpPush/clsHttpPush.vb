' Sorts the fields of an HTTP push into typed buckets and then writes them to the database. Parse
' feeds each non-empty key of the incoming collection to AddParam, which routes it by key prefix
' or exact name into a list or a name/value collection and sets a matching presence flag; id
' values are also echoed into a response string. LogToDB(Request) first stores the push header to
' get a key, then walks every ParameterTypes member and stores each type whose flag is set, and
' finally stores the response text against that same key. Unknown keys are kept in memory but
' LogToDB does not write them.
Imports System.Collections.Specialized
Imports libMELNENO.MELNENO.Database
Imports System.Web

Namespace HttpPush
    <Serializable()> _
    Public Class clsHttpPush

        ''' <summary>
        ''' Collection the push was parsed from, kept as given and exposed through
        ''' OriginalCollection. It is Nothing for instances built without one.
        ''' </summary>
        Private _Orig As NameValueCollection

        ''' <summary>
        ''' Builds up id=value pairs from AddParam, joined by "&amp;", and StorePushTX saves it as
        ''' the push's reply.
        ''' </summary>
        Private sResponse As String = ""

        ''' <summary>
        ''' Presence flags are set only by AddParam, so replacing a bucket through its property
        ''' setter leaves them unchanged. HasType reads these flags to decide what LogToDB stores.
        ''' </summary>
        Private bHasID, bHasUnknown, bHasFlags, bHasRule, bHasERule, bHasPoint, bHasStatus, bHasCCID, bHasReg, bHasEvent As Boolean

        ''' <summary>
        ''' Types that arrive without an index use lists. The indexed types below use a
        ''' NameValueCollection keyed by the text after the prefix.
        ''' </summary>
        Private _IDs As New List(Of String)
        Private _Flags As New List(Of String)
        Private _Status As New List(Of String)
        Private _CCID As New List(Of String)
        Private _Unknowns As New NameValueCollection
        Private _Rules As New NameValueCollection
        Private _ERules As New NameValueCollection
        Private _Points As New NameValueCollection
        Private _Regs As New NameValueCollection
        Private _Events As New NameValueCollection

        Public Sub New()

        End Sub

        Public Sub New(ByVal sInID As String)

            _IDs.Add(sInID)

        End Sub

        Public Sub New(ByVal InOrig As NameValueCollection)

            _Orig = InOrig

        End Sub

        Public Sub New(ByVal sInID As String, ByVal InOrig As NameValueCollection)

            _IDs.Add(sInID)
            _Orig = InOrig

        End Sub

        Public Sub AddParam(ByVal sKey As String, ByVal sValue As String)
            If Len(sKey) > 0 Then
                Dim bAddResponse As Boolean = False

                ' Prefix tests run in order, and each needs the key to be longer than its prefix,
                ' so a bare "reg" or "point" falls through to the name match and ends up as
                ' unknown. Only the reg test ignores case. For example, "reg12"="5" stores "5"
                ' under index "12", and "REG12" also matches, but "Rule3" fails the rule test and
                ' lands in Unknowns.
                If Len(sKey) > 3 AndAlso Mid(sKey, 1, 3).ToLower.Trim = "reg" Then
                    bHasReg = True
                    _Regs.Add(Mid$(sKey, 4), sValue)
                ElseIf Len(sKey) > 5 AndAlso Mid(sKey, 1, 5) = "event" Then
                    bHasEvent = True
                    _Events.Add(Mid$(sKey, 6), sValue)
                ElseIf Len(sKey) > 4 AndAlso Mid(sKey, 1, 4) = "rule" Then
                    bHasRule = True
                    _Rules.Add(Mid$(sKey, 5), sValue)
                ElseIf Len(sKey) > 5 AndAlso Mid(sKey, 1, 5) = "erule" Then
                    bHasERule = True
                    _ERules.Add(Mid$(sKey, 6), sValue)
                ElseIf Len(sKey) > 5 AndAlso Mid(sKey, 1, 5) = "point" Then
                    bHasPoint = True
                    _Points.Add(Mid$(sKey, 6), sValue)
                Else
                    ' Exact names match regardless of case and surrounding spaces; any other key
                    ' is kept whole in Unknowns.
                    Select Case sKey.ToLower.Trim
                        Case "id"
                            bHasID = True
                            ' Only id values feed the response text, and each repeated id key adds
                            ' its own entry.
                            _IDs.Add(sValue)
                            bAddResponse = True

                        Case "flags"
                            bHasFlags = True
                            _Flags.Add(sValue)

                        Case "status"
                            bHasStatus = True
                            _Status.Add(sValue)

                        Case "ccid"
                            bHasCCID = True
                            _CCID.Add(sValue)

                        Case Else
                            bHasUnknown = True
                            _Unknowns.Add(sKey, sValue)

                    End Select

                End If

                If bAddResponse Then
                    If Len(sResponse) > 0 Then sResponse &= "&"

                    ' Uses the key exactly as received, not lowercased; for example, ids A then B
                    ' give "id=A&id=B".
                    sResponse &= sKey & "=" & sValue
                End If

            End If

        End Sub

        Public Sub LogToDB(ByVal sConnectionString As String, ByVal Request As HttpRequest, ByVal sPrefix As String)
            Dim lIDX As Long
            Dim enumType As ParameterTypes
            Dim sType As String

            ' The header row has to be stored first, because its returned key ties every parameter
            ' row and the response row to this push. The query string is rebuilt from the
            ' request's collection instead of being taken from the raw URL.
            lIDX = StorePush(sConnectionString, Request.Url.OriginalString, clsHttpLogging.RebuildQueryString(Request.QueryString), sPrefix, PushTypes.Push, False)

            ' Walks every member of ParameterTypes by name and converts each name back to the
            ' enum, so a member added to the enum is tried automatically. The overload below skips
            ' any type that HasType reports absent.
            For Each sType In System.Enum.GetNames(GetType(ParameterTypes))
                enumType = System.Enum.Parse(GetType(ParameterTypes), sType)
                LogToDB(sConnectionString, enumType, lIDX, sPrefix)
            Next

            StorePushTX(sConnectionString, lIDX, sResponse, sPrefix)

        End Sub

        ''' <summary>
        ''' Picks the bucket for one type. A type whose flag is unset, or that has no Case here,
        ''' stores nothing.
        ''' </summary>
        Public Sub LogToDB(ByVal sConnectionString As String, ByVal InType As ParameterTypes, ByVal iKey As Long, ByVal sPrefix As String)

            If HasType(InType) Then
                Select Case InType
                    Case ParameterTypes.Events
                        Store(sConnectionString, iKey, _Events, InType, sPrefix)

                    Case ParameterTypes.Register
                        Store(sConnectionString, iKey, _Regs, InType, sPrefix)

                    Case ParameterTypes.CCID
                        Store(sConnectionString, iKey, _CCID, InType, sPrefix)

                    Case ParameterTypes.ERule
                        Store(sConnectionString, iKey, _ERules, InType, sPrefix)

                    Case ParameterTypes.Flags
                        Store(sConnectionString, iKey, _Flags, InType, sPrefix)

                    Case ParameterTypes.ID
                        Store(sConnectionString, iKey, _IDs, InType, sPrefix)

                    Case ParameterTypes.Point
                        Store(sConnectionString, iKey, _Points, InType, sPrefix)

                    Case ParameterTypes.Rule
                        Store(sConnectionString, iKey, _Rules, InType, sPrefix)

                    Case ParameterTypes.Status
                        Store(sConnectionString, iKey, _Status, InType, sPrefix)

                End Select
            End If

        End Sub

        ''' <summary>
        ''' Indexed overload, where each key of the collection becomes the row index. A key added
        ''' more than once yields its values joined by commas, as NameValueCollection does, and a
        ''' missing value becomes an empty string.
        ''' </summary>
        Private Sub Store(ByVal sConnectionString As String, ByVal iKey As Long, ByVal InCol As NameValueCollection, ByVal InType As ParameterTypes, ByVal sPrefix As String)
            Dim sKey, sValue As String

            For Each sKey In InCol.Keys
                sValue = If(Len(InCol(sKey)) > 0, InCol(sKey), "")
                Store(sConnectionString, iKey, sKey, sValue, InType, sPrefix)
            Next

        End Sub

        ''' <summary>
        ''' List overload, used for IDs, flags, status and CCIDs. These types reach the Case Else
        ''' branch of the final Store, which does not pass the index on, so the fixed "X" never
        ''' reaches storage.
        ''' </summary>
        Private Sub Store(ByVal sConnectionString As String, ByVal iKey As Long, ByVal InList As List(Of String), ByVal InType As ParameterTypes, ByVal sPrefix As String)
            Dim sValue As String

            For Each sValue In InList
                If sValue Is Nothing Then sValue = ""
                Store(sConnectionString, iKey, "X", sValue, InType, sPrefix)
            Next

        End Sub

        Private Sub Store(ByVal sConnectionString As String, ByVal iKey As Long, ByVal sIndex As String, ByVal sValue As String, ByVal InType As ParameterTypes, ByVal sPrefix As String)

            Select Case InType
                Case ParameterTypes.Events
                    StoreEvent(sConnectionString, iKey, sIndex, sValue, sPrefix)

                Case ParameterTypes.Register
                    StoreRegValue(sConnectionString, iKey, sIndex, sValue, sPrefix)
                    ' Registers are written twice: once as a value row tied to this push, and once
                    ' as a current status keyed by the numeric index and stamped with the current
                    ' time. Val reads leading digits, so index "12" gives 12 and a non-numeric
                    ' index gives 0.
                    StoreRegisterStatus(sConnectionString, CInt(Val(sIndex)), sValue, Now, False, sPrefix)

                Case Else
                    StoreOther(sConnectionString, iKey, InType, sValue, sPrefix)

            End Select

        End Sub

        ''' <summary>
        ''' Builds a push that keeps colInput as its original collection. Keys that are Nothing or
        ''' empty are skipped, and a Nothing value is passed on as an empty string.
        ''' </summary>
        Public Shared Function Parse(ByVal colInput As NameValueCollection) As clsHttpPush
            Dim sKey As String
            Dim RetVal As New clsHttpPush(colInput)

            For Each sKey In colInput.AllKeys
                If Len(sKey) > 0 Then
                    RetVal.AddParam(sKey, If(colInput(sKey), ""))
                End If
            Next

            Return RetVal

        End Function

        Public ReadOnly Property OriginalCollection() As NameValueCollection
            Get
                Return _Orig
            End Get
        End Property

        ''' <summary>
        ''' Settable, so a caller can replace the id echo that AddParam built before LogToDB saves
        ''' it.
        ''' </summary>
        Public Property ResponseHtml() As String
            Get
                Return sResponse
            End Get
            Set(ByVal value As String)
                sResponse = value
            End Set
        End Property

        ''' <summary>
        ''' Default property, so push(ParameterTypes.ID) reads the same flag as HasID. Any type
        ''' without a case here returns False.
        ''' </summary>
        Default Public ReadOnly Property HasType(ByVal InType As ParameterTypes) As Boolean
            Get
                Select Case InType
                    Case ParameterTypes.CCID
                        Return bHasCCID

                    Case ParameterTypes.ERule
                        Return bHasERule

                    Case ParameterTypes.Events
                        Return bHasEvent

                    Case ParameterTypes.Flags
                        Return bHasFlags

                    Case ParameterTypes.ID
                        Return bHasID

                    Case ParameterTypes.Point
                        Return bHasPoint

                    Case ParameterTypes.Register
                        Return bHasReg

                    Case ParameterTypes.Rule
                        Return bHasRule

                    Case ParameterTypes.Status
                        Return bHasStatus

                    Case Else
                        Return False

                End Select
            End Get
        End Property

        Public ReadOnly Property HasID() As Boolean
            Get
                Return bHasID
            End Get
        End Property

        Public ReadOnly Property HasUnknowns() As Boolean
            Get
                Return bHasUnknown
            End Get
        End Property

        Public ReadOnly Property HasFlags() As Boolean
            Get
                Return bHasFlags
            End Get
        End Property

        Public ReadOnly Property HasRule() As Boolean
            Get
                Return bHasRule
            End Get
        End Property

        Public ReadOnly Property HasERule() As Boolean
            Get
                Return bHasERule
            End Get
        End Property

        Public ReadOnly Property HasPoint() As Boolean
            Get
                Return bHasPoint
            End Get
        End Property

        Public ReadOnly Property HasStatus() As Boolean
            Get
                Return bHasStatus
            End Get
        End Property

        Public ReadOnly Property HasCCID() As Boolean
            Get
                Return bHasCCID
            End Get
        End Property

        Public ReadOnly Property HasRegister() As Boolean
            Get
                Return bHasReg
            End Get
        End Property

        Public ReadOnly Property HasEvent() As Boolean
            Get
                Return bHasEvent
            End Get
        End Property

        Public Property IDs() As List(Of String)
            Get
                Return _IDs
            End Get
            Set(ByVal value As List(Of String))
                _IDs = value
            End Set
        End Property

        Public Property Flags() As List(Of String)
            Get
                Return _Flags
            End Get
            Set(ByVal value As List(Of String))
                _Flags = value
            End Set
        End Property

        Public Property Status() As List(Of String)
            Get
                Return _Status
            End Get
            Set(ByVal value As List(Of String))
                _Status = value
            End Set
        End Property

        Public Property CCIDs() As List(Of String)
            Get
                Return _CCID
            End Get
            Set(ByVal value As List(Of String))
                _CCID = value
            End Set
        End Property

        Public Property Unknowns() As NameValueCollection
            Get
                Return _Unknowns
            End Get
            Set(ByVal value As NameValueCollection)
                _Unknowns = value
            End Set
        End Property

        Public Property Rules() As NameValueCollection
            Get
                Return _Rules
            End Get
            Set(ByVal value As NameValueCollection)
                _Rules = value
            End Set
        End Property

        Public Property ERules() As NameValueCollection
            Get
                Return _ERules
            End Get
            Set(ByVal value As NameValueCollection)
                _ERules = value
            End Set
        End Property

        Public Property Points() As NameValueCollection
            Get
                Return _Points
            End Get
            Set(ByVal value As NameValueCollection)
                _Points = value
            End Set
        End Property

        Public Property Registers() As NameValueCollection
            Get
                Return _Regs
            End Get
            Set(ByVal value As NameValueCollection)
                _Regs = value
            End Set
        End Property

        Public Property Events() As NameValueCollection
            Get
                Return _Events
            End Get
            Set(ByVal value As NameValueCollection)
                _Events = value
            End Set
        End Property

    End Class

End Namespace
