''' <summary>The built program itself, started as a child process the way the larger program starts it.</summary>
Public Class ProgramTests
    <Fact>
    Public Sub StartWithoutParametersShowsTheErrorAndEndsCleanly()
        Using program = Start("mono", """" & ProgramPath & """")
            Dim message = WindowOf("WinforstPro NG")
            Assert.NotNull(message)
            Xdotool("key --window " & message & " Return")
            Dim output = OutputAfterExit(program)
            Assert.Equal(0, program.ExitCode)
            Assert.DoesNotContain("Exception", output)
        End Using
    End Sub

    <Fact>
    Public Sub SchliessenEndsTheProgram()
        Using program = Start("mono", """" & ProgramPath & """ " & Command())
            Dim window = WindowOf("WFP32 X-Rechnung Export  Version")
            Assert.NotNull(window)
            ' The middle of the button "Schließen": 471, 243 of the designer's 539 x 260, scaled to the
            ' window as Mono's font scaled it.
            Dim size = Start("xdotool", "getwindowgeometry --shell " & window).StandardOutput.ReadToEnd()
            Dim width = CInt(Text.RegularExpressions.Regex.Match(size, "WIDTH=(\d+)").Groups(1).Value)
            Dim height = CInt(Text.RegularExpressions.Regex.Match(size, "HEIGHT=(\d+)").Groups(1).Value)
            Xdotool("mousemove --window " & window & " " & width * 471 \ 539 & " " & height * 243 \ 260 & " click 1")
            Dim output = OutputAfterExit(program)
            Assert.Equal(0, program.ExitCode)
            Assert.DoesNotContain("Exception", output)
        End Using
    End Sub
End Class
