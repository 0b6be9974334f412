Imports System.IO
Imports System.Reflection

''' <summary>
''' Works the program's windows as a user does: controls found by name, the dialogs that an action
''' opens on this thread answered, and other processes started and watched.
''' </summary>
Module Ui
    Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Runs the action while a timer on this thread answers each dialog it opens: a message box with
    ''' OK, a save dialog with the given file name and Save, or with Cancel when none is given.
    ''' Returns what the dialogs showed: a message box's text, a save dialog's proposed file name.
    ''' </summary>
    Function Answering(action As Action, Optional fileName As String = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso known.Add(f)).ToList()
                        Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Dim buttons = dialog.Controls.OfType(Of Button)
                        If text IsNot Nothing Then
                            shown.Add(CStr(text.GetValue(dialog)))
                            buttons.First().PerformClick()
                        Else
                            Dim nameBox = dialog.Controls.OfType(Of ComboBox).Last(Function(c) c.GetType() Is GetType(ComboBox))
                            shown.Add(nameBox.Text)
                            If fileName IsNot Nothing Then nameBox.Text = fileName
                            buttons.First(Function(b) b.Text = If(fileName Is Nothing, "Cancel", "Save")).PerformClick()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return shown
    End Function

    ''' <summary>Starts a program with its input and output redirected.</summary>
    Function Start(fileName As String, arguments As String, Optional environment As String = Nothing) As Process
        Dim info As New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        If environment IsNot Nothing Then info.EnvironmentVariables(environment) = "1"
        Return Process.Start(info)
    End Function

    ''' <summary>Waits up to 60 s for the process to end and returns its output, stdout and stderr.</summary>
    Function OutputAfterExit(started As Process) As String
        If Not started.WaitForExit(60000) Then started.Kill() : started.WaitForExit()
        Return started.StandardOutput.ReadToEnd() & started.StandardError.ReadToEnd()
    End Function

    ''' <summary>The X window id of the first visible window whose title holds this text, waiting up to 30 s for it.</summary>
    Function WindowOf(title As String) As String
        Using search = Start("timeout", "30 xdotool search --sync --onlyvisible --name """ & title & """")
            Dim id = search.StandardOutput.ReadLine()
            search.WaitForExit()
            Return id
        End Using
    End Function

    Sub Xdotool(arguments As String)
        Start("xdotool", arguments).WaitForExit()
    End Sub

    ReadOnly Property ProgramPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WFP32XRechnungExport.exe")
End Module
