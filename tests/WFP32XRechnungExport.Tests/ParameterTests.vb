''' <summary>
''' Parameter and the connection rules of SQL read the process's command line, so each case runs in
''' a child process of this test program, started with that parameter string (see Program.Probe).
''' </summary>
Public Class ParameterTests
    ''' <summary>The probe's lines: the six positions, CheckParameter, GetSqlconn, GetDBName.</summary>
    Private Shared Function Probe(parameter As String) As String()
        Using child = Start("mono", """" & Reflection.Assembly.GetExecutingAssembly().Location & """ " & parameter, Program.ProbeVariable)
            Return OutputAfterExit(child).Split({vbLf}, StringSplitOptions.None)
        End Using
    End Function

    <Fact>
    Public Sub PositionsAreTrimmedAndMissingOnesEmpty()
        Dim lines = Probe("| Data Source=srv | wfp.ini |3|7|")
        Assert.Equal({"Data Source=srv", "wfp.ini", "3", "7", "", ""}, lines.Take(6))
        Assert.Equal("0", lines(6))
    End Sub

    <Fact>
    Public Sub CheckParameterNamesTheFirstMissingValue()
        Assert.Equal("1", Probe("")(6))
        Assert.Equal("2", Probe("|Data Source=srv|")(6))
        Assert.Equal("3", Probe("|Data Source=srv|wfp.ini|")(6))
    End Sub

    <Fact>
    Public Sub GetSqlconnKeepsKnownKeysWithoutQuotes()
        Dim lines = Probe("|Data Source=srv;Initial Catalog=\""WFP\"";Application Name=x;User ID=sa;Password= geheim ;Persist Security Info=False|wfp.ini|1|")
        Assert.Equal("Data Source=srv;Initial Catalog=WFP;User ID=sa;Password=geheim;Persist Security Info=False;MultipleActiveResultSets=True;Connection Timeout=0", lines(7))
        Assert.Equal("""WFP""", lines(8))
        lines = Probe("|Data Source=srv; Initial Catalog=WFP; User ID=sa; Password=pw|wfp.ini|1|")
        Assert.Equal("Data Source=srv;Initial Catalog=WFP;User ID=sa;Password=pw;MultipleActiveResultSets=True;Connection Timeout=0", lines(7))
        Assert.Equal("WFP", lines(8))
    End Sub

    <Fact>
    Public Sub IntegratedSecurityBecomesTrustedConnectionUnlessFalse()
        Dim lines = Probe("|Data Source=srv;Integrated Security=SSPI|wfp.ini|1|")
        Assert.Equal("Data Source=srv;Trusted_Connection=Yes;MultipleActiveResultSets=True;Connection Timeout=0", lines(7))
        Assert.Equal("", lines(8))
        Assert.Equal("Data Source=srv;User ID=sa;Password=pw;MultipleActiveResultSets=True;Connection Timeout=0",
            Probe("|Data Source=srv;Integrated Security=false;User ID=sa;Password=pw|wfp.ini|1|")(7))
    End Sub
End Class
