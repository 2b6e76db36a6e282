Imports System.Data.SqlClient

''' <summary>
''' All tests in this class share one fixture server and one database.
''' </summary>
Public Class SqlTests
    Implements IClassFixture(Of SqlServerStandIn)

    Private ReadOnly sConn As String

    Public Sub New(ByVal oServer As SqlServerStandIn)
        sConn = oServer.ConnString
    End Sub

    <Fact>
    Public Sub Sql_CreateInsertUpdateRead()
        ' CREATE TABLE affects no rows, so -1 comes back.
        Assert.Equal(-1, Database.SQL.ExecuteNonQuery(sConn, "CREATE TABLE [Item] ([ID] INT IDENTITY(1,1) PRIMARY KEY, [Name] NVARCHAR(20), [Qty] INT, [At] DATETIME, [Done] BIT)"))
        ' InsertRow takes the table name followed by column and value pairs, and the square
        ' brackets are optional.
        Assert.Equal(1, Database.SQL.InsertRow(sConn, New Object() {"[Item]", "[Name]", "a", "Qty", 5, "Done", True}))
        ' The SqlDbType array lines up with the object array, with 0 at the table and column
        ' positions.
        Assert.Equal(1, Database.SQL.InsertRow(sConn, New Object() {"Item", "Name", "b", "Qty", 7, "At", "2024-05-06 07:08:09"},
                                               New SqlDbType() {0, SqlDbType.NVarChar, 0, SqlDbType.Int, 0, SqlDbType.DateTime}))
        ' UpdateRow uses the same pair layout, limited by the WHERE text.
        Assert.Equal(1, Database.SQL.UpdateRow(sConn, New Object() {"Item", "[Qty]", 9}, "Name='a'"))
        Dim Cmd As New SqlCommand("UPDATE Item SET Name=@Name WHERE ID=@ID")
        Cmd.Parameters.AddWithValue("@Name", "c")
        Cmd.Parameters.AddWithValue("@ID", 2)
        Assert.Equal(1, Database.SQL.ExecuteNonQuery(sConn, Cmd))
        Dim dt As DataTable = Database.SQL.GetTable(sConn, "Item", "*", "Qty > 0", "ID")
        Assert.Equal(2, dt.Rows.Count)
        ' Columns left out of an insert read back as DBNull.
        Assert.Equal(New Object() {1, "a", 9, DBNull.Value, True}, dt.Rows(0).ItemArray)
        Assert.Equal(New Object() {2, "c", 7, New DateTime(2024, 5, 6, 7, 8, 9), DBNull.Value}, dt.Rows(1).ItemArray)
        Assert.Equal("c", Database.SQL.GetTable(sConn, True, "SELECT TOP 1 [Name] FROM [Item] ORDER BY ID DESC").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Sql_FaultyStatement()
        Assert.Throws(Of SqlException)(Function() Database.SQL.ExecuteNonQuery(sConn, "INSERT INTO Nowhere VALUES (1)"))
        Assert.Throws(Of SqlException)(Function() Database.SQL.GetTable(sConn, "Nowhere"))
        ' With False, a failing query yields an empty table instead of an SqlException.
        Assert.Equal(0, Database.SQL.GetTable(sConn, False, "SELECT * FROM Nowhere").Columns.Count)
    End Sub
End Class
