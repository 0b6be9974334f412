Imports System.Reflection
Imports System.Threading
Imports Xunit.Runners

''' <summary>
''' Runs this assembly's tests in this process, which is started like the program, with the parameter
''' string as its arguments, and ends with the line "N passed, N failed".
''' </summary>
Module Program
    ''' <summary>Set in a child process of the tests: it prints what Parameter and SQL read, then ends.</summary>
    Public Const ProbeVariable As String = "WFP32_PARAMETER_PROBE"
    ''' <summary>Set in a child process of the tests: it opens the shared connection, waits for a line, then opens it again.</summary>
    Public Const ReconnectVariable As String = "WFP32_RECONNECT_PROBE"

    Function Main() As Integer
        If Environment.GetEnvironmentVariable(ProbeVariable) IsNot Nothing Then
            Dim parameter As New Parameter()
            Console.Write(String.Join(vbLf, parameter.SQL_ConnectionString(), parameter.ini_Path(), parameter.AccessLevel(), parameter.ID_USER(),
                parameter.ID_HEADERRECH(), parameter.ID_FREI(), parameter.CheckParameter(), New SQL().GetSqlconn(), New SQL().GetDBName()))
            Return 0
        End If
        If Environment.GetEnvironmentVariable(ReconnectVariable) IsNot Nothing Then
            Try
                Call New SQL().Instance()
            Catch ex As Exception
                Console.WriteLine("failed")
            End Try
            Console.ReadLine()
            Console.Write(New SQL().Instance().State.ToString())
            Return 0
        End If
        Dim passed = 0, failed = 0
        Dim finished As New ManualResetEvent(False)
        Using runner = AssemblyRunner.WithoutAppDomain(Assembly.GetExecutingAssembly().Location)
            runner.OnTestPassed = Sub(info) Interlocked.Increment(passed)
            runner.OnTestFailed = Sub(info)
                                      Interlocked.Increment(failed)
                                      Console.WriteLine("FAILED " & info.TestDisplayName & ": " & info.ExceptionMessage & vbLf & info.ExceptionStackTrace)
                                  End Sub
            runner.OnExecutionComplete = Sub(info) finished.Set()
            runner.Start(parallel:=False)
            finished.WaitOne()
            While runner.Status <> AssemblyRunnerStatus.Idle
                Thread.Sleep(50)
            End While
        End Using
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed = 0 AndAlso passed > 0, 0, 1)
    End Function
End Module
