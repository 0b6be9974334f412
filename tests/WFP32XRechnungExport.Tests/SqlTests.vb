Imports System.Data.SqlClient

''' <summary>SQL.vb against the stand-in SQL Server, on the connection that all SQL instances share.</summary>
Public Class SqlTests
    <Fact>
    Public Sub ExecuteReturnsTheRowsWithNumbersAsNumbers()
        ' Ordering by ID makes rows(1) the second of the two users, and comparing its ID with the
        ' Integer 2 fails if the column comes back as text.
        Dim rows = New SQL().Execute("select ID, LANGUAGE from users order by ID").Tables(0).Rows
        Assert.Equal(2, rows.Count)
        Assert.Equal(2, rows(1)("ID"))
        Assert.Equal("EN", rows(1)("LANGUAGE"))
    End Sub

    <Fact>
    Public Sub ExecuteShowsTheErrorAndReturnsAnEmptyDataSet()
        Dim data As DataSet = Nothing
        ' Answering clicks OK on the message box that Execute opens for the failed query and
        ' returns its text, so Single proves that exactly one message was shown.
        Dim shown = Answering(Sub() data = New SQL().Execute("select * from NOSUCHTABLE"))
        Assert.Contains("NOSUCHTABLE", Assert.Single(shown))
        Assert.Equal(0, data.Tables.Count)
    End Sub

    <Fact>
    Public Sub ExecuteCommandRunsAParameterizedCommand()
        Dim command As New SqlCommand("update T_KAT_ADRESS set LANG = @lang where ID = @id")
        command.Parameters.AddWithValue("@lang", "neu")
        command.Parameters.AddWithValue("@id", 3)
        ' Reading back through a fresh SQL instance shows that the update reached the connection
        ' shared by all instances.
        Call New SQL().ExecuteCommand(command)
        Assert.Equal("neu", New SQL().Execute("select LANG from T_KAT_ADRESS where ID = 3").Tables(0).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub InstanceOpensTheConnectionAgainAfterAFailedFirstOpen()
        ' A server that hangs up at once fails the first open; the stand-in then takes over its port.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ' Port 0 lets the system pick a free port, which is read back for the connection string.
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        ' Each connection is accepted and closed at once, so every open fails; stopping the
        ' listener makes AcceptTcpClient throw, and the empty catch ends the task.
        Dim hangingUp = Task.Run(Sub()
                                     Try
                                         Do
                                             listener.AcceptTcpClient().Close()
                                         Loop
                                     Catch ex As Exception
                                     End Try
                                 End Sub)
        Dim parameter = "|Data Source=127.0.0.1," & port & ";User ID=sa;Password=sa|wfp.ini|1|"
        ' With ReconnectVariable set, the child opens once, prints "failed" on error, waits for a
        ' line, then opens again and prints the state.
        Using child = Start("mono", """" & Reflection.Assembly.GetExecutingAssembly().Location & """ " & parameter, Program.ReconnectVariable)
            Assert.Equal("failed", child.StandardOutput.ReadLine())
            ' Stopping frees the port for the server that follows.
            listener.Stop()
            hangingUp.Wait()
            Dim standIn = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "SqlServerStandIn", "bin", "Debug", "net10.0", "SqlServerStandIn.dll")
            Using server = Start("dotnet", """" & standIn & """ " & port)
                server.StandardOutput.ReadLine() ' listening
                Threading.Thread.Sleep(5000) ' the connection pool repeats a failed open's error for 5 s
                ' The empty line ends the child's wait, so it opens again.
                child.StandardInput.WriteLine()
                Dim output = OutputAfterExit(child)
                server.Kill()
                Assert.Equal("Open", output)
            End Using
        End Using
    End Sub
End Class
