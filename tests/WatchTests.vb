Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' Start takes the machine's one watchdog mutex for the rest of the process, so this class runs in a process of its own.
''' </summary>
Public Class WatchTests

    <Fact>
    Public Sub TheWatchThreadKeepsOneCopyOfTheProgramRunning()
        ' The eight random hex characters give the program a name no other process shares, so
        ' Copies counts only copies started here.
        Dim program As String = Path.Combine(Path.GetTempPath(), "wdt" & Guid.NewGuid().ToString("N").Substring(0, 8))
        ' pause() blocks until a signal, so each copy stays alive until it is killed.
        Compile(program, "#include <unistd.h>" & vbLf & "int main(void) { for (;;) pause(); }")
        Dim window As New Form1()
        window.Show()
        Try
            Choose(window, program)
            window.Controls("txtWDT").Text = "200"
            Click(window, "btnStart")
            ' No process has id -1, so the first copy found is returned.
            Dim first As Process = WaitForCopy(program, -1)
            Thread.Sleep(1500)
            ' At 200 ms per watch, 1.5 s spans several checks, and there must still be exactly one
            ' copy.
            Assert.Single(Copies(program))
            first.Kill()
            ' Waits for a copy whose id differs from the killed one, which is the restarted copy.
            WaitForCopy(program, first.Id)
            Thread.Sleep(1500)
            Assert.Single(Copies(program))
        Finally
            window.Close()
            For Each copy As Process In Copies(program)
                copy.Kill()
            Next
            File.Delete(program)
        End Try
    End Sub

    Private Shared Sub Compile(ByVal program As String, ByVal source As String)
        ' "-" makes gcc read the source from standard input, and "-x c" names the language because
        ' that input has no extension.
        Dim gcc As New ProcessStartInfo("gcc", "-x c -o " & program & " -") With {.UseShellExecute = False, .RedirectStandardInput = True}
        Using compiler As Process = Process.Start(gcc)
            compiler.StandardInput.Write(source)
            compiler.StandardInput.Close()
            compiler.WaitForExit()
            Assert.Equal(0, compiler.ExitCode)
        End Using
    End Sub

    Private Shared Function Copies(ByVal program As String) As Process()
        ' The compiled file has no extension, so its file name is also the process name.
        Return Process.GetProcessesByName(Path.GetFileName(program))
    End Function

    Private Shared Function WaitForCopy(ByVal program As String, ByVal notId As Integer) As Process
        ' 100 tries at 100 ms each give the copy about ten seconds to appear.
        For tries As Integer = 1 To 100
            For Each copy As Process In Copies(program)
                If copy.Id <> notId Then Return copy
            Next
            Thread.Sleep(100)
        Next
        Throw New TimeoutException(program & " was not started")
    End Function

End Class
