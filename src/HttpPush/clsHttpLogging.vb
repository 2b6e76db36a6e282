' Writes incoming HTTP request details to an append-only text log and passes database logging to a
' wrapped clsHttpPush. The log path and connection string live on the instance, set by a
' constructor or a property, and must be set before LogToFile or LogToDB can do useful work. The
' collection overload of LogToFile writes nothing when the path is empty. The shared
' RebuildQueryString turns a query collection back into key=value text, and clsHttpPush also uses
' it when it stores a push.
Imports System.Collections.Specialized
Imports libMELNENO.MELNENO.Database
Imports System.Web
Imports System.Text
Imports System.IO

Namespace HttpPush
    <Serializable()> _
    Public Class clsHttpLogging

        ''' <summary>
        ''' Push whose LogToDB does the database work. The parameterless constructor and the string
        ''' constructor create an empty one, so only parameters added to it later get stored.
        ''' </summary>
        Private _Push As clsHttpPush

        Private sLogFile As String, sConn As String

        Public Sub New()
            _Push = New clsHttpPush
        End Sub

        Public Sub New(ByVal InHttpPush As clsHttpPush)
            _Push = InHttpPush
        End Sub

        Public Sub New(ByVal sConnectionString As String, ByVal sInLogFile As String)
            _Push = New clsHttpPush
            sConn = sConnectionString
            sLogFile = sInLogFile
        End Sub

        Public Sub New(ByVal InHttpPush As clsHttpPush, ByVal sConnectionString As String, ByVal sInLogFile As String)
            _Push = InHttpPush
            sConn = sConnectionString
            sLogFile = sInLogFile
        End Sub

        Public Sub LogToFile(ByVal sDesc As String, ByVal ex As Exception)
            ' Adds an error prefix and always timestamps the entry. For example, description
            ' "save" and message "timeout" give "ERROR : save : timeout".
            LogToFile("ERROR : " & sDesc & " : " & ex.Message, True)
        End Sub

        Public Sub LogToFile(ByVal sEntry As String, Optional ByVal bTimeStamp As Boolean = True)

            Try

                ' The file is opened in append mode, so each call adds lines after earlier
                ' entries. The bare Catch below discards any failure to open or write, so this
                ' overload never raises to its caller.
                Using SW As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sLogFile, True)
                    Try
                        If bTimeStamp Then
                            SW.WriteLine(Now.ToString & " : " & sEntry)
                        Else
                            SW.WriteLine(sEntry)
                        End If
                    Finally
                        SW.Close()
                    End Try
                End Using

            Catch

            End Try

        End Sub

        Public Sub LogToFile(ByVal colInput As NameValueCollection, ByVal Request As System.Web.HttpRequest)
            Dim sKey As String

            Try

                ' Nothing is written unless a log path has been set, and the outer Catch still
                ' absorbs failures to open the file.
                If Len(sLogFile) > 0 Then
                    Using SW As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sLogFile, True)
                        Try
                            Dim iSpaces As Integer
                            Try

                                iSpaces = 4
                                SW.WriteLine(Now.ToString & " : Request Received")

                                Fmt(SW, iSpaces, "Request.URL.OriginalString", Request.Url.OriginalString)
                                Fmt(SW, iSpaces, "Request.RawURL", Request.RawUrl)
                                Fmt(SW, iSpaces, "Request.HttpMethod", Request.HttpMethod)

                                ' Query keys are indented eight spaces, deeper than the four-space
                                ' request fields, and only the key names are written, one per
                                ' line.
                                iSpaces = 8

                                For Each sKey In colInput.AllKeys
                                    SW.WriteLine(Space(iSpaces) & sKey)
                                Next

                                SW.WriteLine(Now.ToString & " : End Request")

                            Catch ex As Exception
                                ' A failure partway through is recorded in the same file instead
                                ' of being lost, and the Finally still closes the writer.
                                SW.WriteLine("ERROR : " & ex.Message)
                            End Try
                        Finally
                            SW.Close()
                        End Try
                    End Using
                End If

            Catch

            End Try

        End Sub

        Private Sub Fmt(ByVal SW As StreamWriter, ByVal iSpaces As Integer, ByVal sDesc As String, ByVal sVal As String)

            SW.WriteLine(Space(iSpaces) & sDesc & " : " & sVal)

        End Sub

        Public Sub LogToDB(ByVal Request As Web.HttpRequest, ByVal sPrefix As String)

            ' Delegates using the stored connection string, so the push must already hold its
            ' parsed parameters.
            _Push.LogToDB(sConn, Request, sPrefix)

        End Sub

        Public Shared Function RebuildQueryString(ByVal QueryString As NameValueCollection) As String
            Dim sKey As String
            Dim sbBuilder As New StringBuilder

            For Each sKey In QueryString.AllKeys
                sbBuilder.Append(sKey & "=" & QueryString(sKey).ToString & "&")
            Next

            Dim RetVal As String = sbBuilder.ToString

            ' Drops the trailing "&". Keys a=1 and b=2 build "a=1&b=2&" and return "a=1&b=2",
            ' while an empty collection returns an empty string.
            If Len(RetVal) > 0 Then RetVal = Mid(RetVal, 1, Len(RetVal) - 1)

            Return RetVal

        End Function

        Public Property HttpPush() As clsHttpPush
            Get
                Return _Push
            End Get
            Set(ByVal value As clsHttpPush)
                _Push = value
            End Set
        End Property

        Public Property LogFile() As String
            Get
                Return sLogFile
            End Get
            Set(ByVal value As String)
                sLogFile = value
            End Set
        End Property

        Public Property ConnectionString() As String
            Get
                Return sConn
            End Get
            Set(ByVal value As String)
                sConn = value
            End Set
        End Property

    End Class

End Namespace
