Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports CR.Connections

''' <summary>
''' Runs the SQL Server stand-in (stubs/SqlServer) on a free 127.0.0.1 port with a fresh data folder,
''' and stops it on Dispose.
''' </summary>
Public Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' Chosen once in the constructor, so Stop followed by Start reuses the port and Con keeps
    ''' pointing at it.
    ''' </summary>
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' A folder named by a new GUID gives each instance its own data. Dispose deletes it.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid().ToString("N"))
    Private _proc As Process

    Public Sub New()
        ' Port 0 lets the OS pick a free port. The listener is stopped at once so the process
        ' started below can bind that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Start()
    End Sub

    Public Sub Start()
        ' Walks up from the test assembly's folder until it finds one that contains a stubs
        ' folder.
        Dim dir As String = Path.GetDirectoryName(New Uri(GetType(StandIn).Assembly.CodeBase).LocalPath)
        While Not Directory.Exists(Path.Combine(dir, "stubs"))
            dir = Path.GetDirectoryName(dir)
        End While
        Dim exe As String = Path.Combine(dir, "stubs", "SqlServer", "bin", "Release", "SqlServerStandIn.exe")
        ' The paths are quoted so a space cannot split them. The process gets the port, then the
        ' data folder.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & Port & " """ & Folder & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        _proc = Process.Start(psi)
        ' ReadLine blocks until the process writes a line, so Start returns only after that line
        ' appears.
        _proc.StandardOutput.ReadLine() ' the listening line
    End Sub

    Public Sub [Stop]()
        If _proc Is Nothing Then Return
        ' Waiting for exit ensures the process is gone before a later Start runs.
        _proc.Kill()
        _proc.WaitForExit()
        _proc = Nothing
        ' Pooled connections to the killed process would otherwise be reused and fail. Clearing
        ' the pools makes the next call open a new connection.
        SqlClient.SqlConnection.ClearAllPools()
    End Sub

    ''' <summary>Connection settings as the services read them: Data Source=127.0.0.1,PORT.</summary>
    Public Function Con(database As String) As IConnectionData
        ' "host,port" is the SqlClient form for a server on a given TCP port.
        Return New ConData With {.ServerName = "127.0.0.1," & Port, .Database = database, .User_Id = "sa", .Password = "pw"}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
        ' An IOException while deleting leaves the folder behind instead of failing the run.
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

Public Class ConData
    Implements IConnectionData
    Public Property Password As String = "" Implements IConnectionData.Password
    Public Property UseWindowsAuthentication As Boolean Implements IConnectionData.UseWindowsAuthentication
    Public Property User_Id As String = "" Implements IConnectionData.User_Id
    Public Property ServerName As String = "" Implements IConnectionData.ServerName
    Public Property Database As String = "" Implements IConnectionData.Database
    Public Property DSN As String = "" Implements IConnectionData.DSN
End Class

Public Module Checks
    ''' <summary>Asserts a service call's result; a failure shows the error the library handled.</summary>
    Public Sub Ok(result As Boolean)
        ' The message is shown only on failure, where it gives the handler's last error.
        Assert.True(result, SQLLib.Serv.Errors.GarlaNoErrorHandler.Inst.LastErrorMessage)
    End Sub
End Module

''' <summary>
''' xUnit creates one StandIn for all classes in this collection, passes it to their constructors,
''' and disposes it after the last test.
''' </summary>
<CollectionDefinition("StandIn")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandIn)
End Class
