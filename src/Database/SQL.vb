' Builds and runs SQL Server statements, each on a new SqlConnection that is opened for the one
' call and closed before returning. InsertRow and UpdateRow take the table name at Args(0), then
' field/value pairs. Each value becomes a named parameter, and the finished command goes to the
' SqlCommand overload of ExecuteNonQuery. The column-list GetTable builds a SELECT and passes it
' on with bThrow True, so its errors reach the caller.
Option Explicit On
Option Strict On

Namespace Database

    ''' <summary>
    ''' TO READ/WRITE TO THE DATABASE
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SQL

        ''' <summary>
        ''' Table, fields, filter and ordering are pasted into the text as given. A Nothing or empty
        ''' sWhere or sOrderBy adds no clause, because Len gives 0 for both. ("Push", "ID,Url",
        ''' "Processed=0") gives "SELECT ID,Url FROM Push WHERE Processed=0".
        ''' </summary>
        Public Shared Function GetTable(ByVal sConnString As String, ByVal sTable As String, Optional ByVal sFields As String = "*", Optional ByVal sWhere As String = Nothing, Optional ByVal sOrderBy As String = Nothing) As DataTable
            Dim sQuery As String = String.Format("SELECT {1} FROM {0}", sTable, sFields)
            If Len(sWhere) > 0 Then sQuery &= " WHERE " & sWhere
            If Len(sOrderBy) > 0 Then sQuery &= " ORDER BY " & sOrderBy
            Return GetTable(sConnString, True, sQuery)
        End Function

        ''' <summary>
        ''' With bThrow False, a failed open or fill is swallowed and the caller gets whatever rows
        ''' were filled, possibly none.
        ''' </summary>
        Public Shared Function GetTable(ByVal sConnString As String, ByVal bThrow As Boolean, ByVal sQuery As String) As DataTable
            Dim dt As New DataTable
            Using Conn As New SqlClient.SqlConnection(sConnString)
                Try
                    Conn.Open()
                    Dim Adapt As New SqlClient.SqlDataAdapter(sQuery, Conn)
                    Adapt.Fill(dt)
                Catch ex As Exception
                    If bThrow Then Throw
                Finally
                    Conn.Close()
                End Try
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Returns the affected-row count from SqlCommand.ExecuteNonQuery; any exception is
        ''' rethrown after Finally closes the connection.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal sCmd As String) As Integer
            Dim i As Integer = 0
            Using Conn As New SqlClient.SqlConnection(sConnString)
                Try
                    Conn.Open()
                    Dim Cmd As New SqlClient.SqlCommand(sCmd, Conn)
                    i = Cmd.ExecuteNonQuery
                Catch ex As Exception
                    Throw
                Finally
                    Conn.Close()
                End Try
            End Using
            Return i
        End Function

        ''' <summary>
        ''' Binds the caller's command to this call's own connection, which is disposed on return,
        ''' so afterwards the command points at a closed connection.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal Cmd As SqlClient.SqlCommand) As Integer
            Dim i As Integer = 0
            Using Conn As New SqlClient.SqlConnection(sConnString)
                Try
                    Conn.Open()
                    Cmd.Connection = Conn
                    i = Cmd.ExecuteNonQuery
                Catch ex As Exception
                    Throw
                Finally
                    Conn.Close()
                End Try
            End Using
            Return i
        End Function

        Public Shared Function InsertRow(ByVal sConnString As String, ByVal Args As Object()) As Integer
            Dim Cmd As New SqlClient.SqlCommand
            Dim sbFields As New Text.StringBuilder
            Dim sbValues As New Text.StringBuilder
            For i As Integer = 1 To Args.GetUpperBound(0) Step 2
                Dim sField As String = Shares.SurroundRemove(Args(i).ToString, Shares.SurroundTypes.SquareBraces)
                Dim sParam As String = "@" & sField
                ' Each value goes in as its ToString text, so the parameter's type is inferred
                ' from a String and the server converts it to the column's type.
                Cmd.Parameters.Add(New SqlClient.SqlParameter(sParam, Args(i + 1).ToString))
                sbFields.Append(Args(i).ToString & ",")
                sbValues.Append(sParam & ",")
            Next
            Dim sFields As String = sbFields.ToString
            Dim sValues As String = sbValues.ToString
            ' Mid drops the trailing comma left by the last Append.
            sFields = Mid(sFields, 1, Len(sFields) - 1)
            sValues = Mid(sValues, 1, Len(sValues) - 1)
            Cmd.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", Args(0).ToString, sFields, sValues)
            Return ExecuteNonQuery(sConnString, Cmd)
        End Function

        Public Shared Function InsertRow(ByVal sConnString As String, ByVal Args As Object(), ByVal Types As SqlDbType()) As Integer
            Dim Cmd As New SqlClient.SqlCommand
            Dim sbFields As New Text.StringBuilder
            Dim sbValues As New Text.StringBuilder
            For i As Integer = 1 To Args.GetUpperBound(0) Step 2
                Dim sField As String = Shares.SurroundRemove(Args(i).ToString, Shares.SurroundTypes.SquareBraces)
                Dim sParam As String = "@" & sField
                ' Types is read at the field name's index, so its entries at 1, 3, 5… pair with
                ' the fields.
                Dim prm As New SqlClient.SqlParameter(sParam, Types(i))
                prm.Value = Args(i + 1).ToString
                Cmd.Parameters.Add(prm)
                sbFields.Append(Args(i).ToString & ",")
                sbValues.Append(sParam & ",")
            Next
            Dim sFields As String = sbFields.ToString
            Dim sValues As String = sbValues.ToString
            sFields = Mid(sFields, 1, Len(sFields) - 1)
            sValues = Mid(sValues, 1, Len(sValues) - 1)
            Cmd.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", Args(0).ToString, sFields, sValues)
            Return ExecuteNonQuery(sConnString, Cmd)
        End Function

        Public Shared Function UpdateRow(ByVal sConnString As String, ByVal Args As Object(), ByVal sWhere As String) As Integer
            Dim Cmd As New SqlClient.SqlCommand
            Dim sb As New Text.StringBuilder
            For i As Integer = 1 To Args.GetUpperBound(0) Step 2
                Dim sField As String = Shares.SurroundRemove(Args(i).ToString, Shares.SurroundTypes.SquareBraces)
                Dim sParam As String = "@" & sField
                Cmd.Parameters.Add(New SqlClient.SqlParameter(sParam, Args(i + 1).ToString))
                sb.Append(String.Format("{0}={1},", Args(i).ToString, sParam))
            Next
            Dim sFields As String = sb.ToString
            sFields = Mid(sFields, 1, Len(sFields) - 1)
            Cmd.CommandText = String.Format("UPDATE {0} SET {1} WHERE {2}", Args(0).ToString, sFields, sWhere)
            Return ExecuteNonQuery(sConnString, Cmd)
        End Function

    End Class

End Namespace
