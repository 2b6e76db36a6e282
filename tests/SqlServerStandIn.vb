Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer, copied beside the tests by the build) on a
''' free loopback port with a new database file, and stops it after. Use as IClassFixture.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    Private ReadOnly oProc As Process
    Private ReadOnly sDb As String = Path.GetTempFileName()
    Public ReadOnly ConnString As String

    Public Sub New()
        Dim oFree As New TcpListener(IPAddress.Loopback, 0)
        oFree.Start()
        Dim iPort As Integer = CType(oFree.LocalEndpoint, IPEndPoint).Port
        oFree.Stop()
        oProc = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.exe"), iPort, sDb)) With {.UseShellExecute = False})
        ConnString = String.Format("Server=127.0.0.1,{0};User ID=sa;Password=x", iPort)
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", iPort)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oProc.Kill()
        oProc.WaitForExit()
        File.Delete(sDb)
    End Sub
End Class
