Imports System.Threading
Imports CR.Logging
Imports SQLLib.Serv
Imports SQLLib.Serv.Errors

''' <summary>
''' The xUnit collection attribute puts this class with the other database tests, so none of them
''' run in parallel. This test still builds its own StandIn because it stops and restarts the
''' server.
''' </summary>
<Collection("StandIn")>
Public Class ErrorTests

    ''' <summary>Keeps what the library logs.</summary>
    Private Class MemoryLog
        Inherits ALogBase
        ''' <summary>
        ''' Only LogException writes to this list. It locks the list itself because a background
        ''' task can log while the test reads Count. The other log calls discard their messages.
        ''' </summary>
        Public ReadOnly Exceptions As New List(Of String)
        Public Overrides ReadOnly Property Directorypath As String = ""
        Public Overrides ReadOnly Property GetfileNameNoex As String = ""
        Public Overrides ReadOnly Property ShouldLogDebug As Boolean = False
        Public Overrides Function GetChangingFileName(dtnow As Date, Optional ext As String = "") As String
            Return ""
        End Function
        Public Overrides Sub LogException(info As String, ex As Exception, ParamArray args As Object())
            SyncLock Exceptions
                Exceptions.Add(info & ": " & ex.Message)
            End SyncLock
        End Sub
        Public Overrides Sub LogAlways(msg As String)
        End Sub
        Public Overrides Sub LogMessage(msg As String, onlyindebug As Boolean)
        End Sub
        Public Overrides Sub Logindebug(msg As String)
        End Sub
    End Class

    <Fact>
    Public Sub ErrorHandlerAndServiceTester_WithTheServerUpThenStopped()
        ' The handler is reached through a shared instance, so flags set here outlive the test.
        ' The Finally block puts back StopAllOnSQLFail and the service's logger.
        Dim eh = GarlaNoErrorHandler.Inst
        Dim log As New MemoryLog
        Using s As New StandIn
            ' CustService reads its connection through Db.Con in GetCondata, so Db.Con must point
            ' at this server before the service runs any query.
            Db.Con = s.Con("Errs")
            Dim cs As New CustService
            Dim oldLogger = cs.Logger
            cs.Logger = log
            Try
                CreateShopTables(cs)
                ' Up: a failed statement is logged and reported, and the next good call clears the report.
                Assert.Null(cs.GetDataTableFromsql("select * from Nowhere"))
                ' The text comes from the server's error, so only its start is compared.
                Assert.StartsWith("Invalid object name 'Nowhere'.", eh.LastErrorMessage)
                Assert.Equal(1, log.Exceptions.Count)
                ' GetAll on the new, empty Customers table succeeds with no rows. The test expects
                ' that success to clear HasError.
                Assert.Empty(cs.GetAll())
                Assert.False(eh.HasError)
                eh.StopAllOnSQLFail = True
                ' With the server up, the wait is expected to return True at once.
                Assert.True(eh.WaitFORSQlOnConnectonfailOrStartUp())

                ' Stopped: the failed connection waits for the server, and the call completes once it is back; the
                ' failure is then logged once and reported.
                s.Stop()
                ' The flag is cleared first so the loop below sees it set only by the failing
                ' call.
                eh.IsServiceStopped = False
                Dim waiting = Tasks.Task.Run(Function() cs.GetAll())
                ' Polls up to 600 times at 100 ms, about a minute, for the handler to notice the
                ' stopped server.
                For i = 1 To 600
                    If eh.IsServiceStopped Then Exit For
                    Thread.Sleep(100)
                Next
                Assert.True(eh.IsServiceStopped)
                Thread.Sleep(1000)
                ' After one more second the call must still be running, which shows it waits for
                ' the server rather than failing.
                Assert.False(waiting.IsCompleted)
                s.Start()
                Assert.True(waiting.Wait(60000))
                Assert.Empty(waiting.Result)
                Assert.False(eh.IsServiceStopped)
                ' Stopped again so the next wait cannot reach the server.
                s.Stop()
                Assert.Equal(2, log.Exceptions.Count)
                Assert.Contains("error opening connection", log.Exceptions(1))
                Assert.True(eh.HasError)
                ' A logged line is info & ": " & message. Cutting after the first ": " leaves the
                ' exception message, e.g. "error opening connection: X" gives "X".
                Assert.Equal(log.Exceptions(1).Substring(log.Exceptions(1).IndexOf(": ") + 2), eh.LastErrorMessage)
                ' A wait for the server ends when it is told to stop.
                Dim waiter = Tasks.Task.Run(Function() eh.WaitFORSQlOnConnectonfailOrStartUp())
                ' StopThread is set again on every 200 ms timeout until the wait ends. The test
                ' expects a wait ended this way to return False.
                While Not waiter.Wait(200)
                    eh.StopThread = True
                End While
                Assert.False(waiter.Result)

                ' No Windows service control here: the tester logs its failed poll and lets waiters go.
                Assert.False(SQLServTester.DoesServiceExist("MSSQL$SQLEXPRESS"))
                Dim tester As New SQLServTester("MSSQL$SQLEXPRESS", log)
                tester.CheckrunningandWait()
                ' Waits up to 100 × 100 ms for the tester's failed poll to become the third logged
                ' exception.
                For i = 1 To 100
                    If log.Exceptions.Count > 2 Then Exit For
                    Thread.Sleep(100)
                Next
                Assert.StartsWith("SQLStartupServTester", log.Exceptions(2))
                ' Even after the failed poll, the wait is expected to return True rather than
                ' block.
                Assert.True(tester.WaitForservice())
            Finally
                eh.StopAllOnSQLFail = False
                cs.Logger = oldLogger
            End Try
        End Using
    End Sub
End Class
