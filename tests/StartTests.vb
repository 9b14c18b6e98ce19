Imports System.Threading
Imports Xunit

''' <summary>
''' Start takes the machine's one watchdog mutex for the rest of the process, so this class runs in a process of its own.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartWatchesOnceOnTheMachine()
        Dim program As String = GetType(Form1).Assembly.Location
        Dim first As New Form1(), second As New Form1()
        first.Show()
        second.Show()
        Try
            Choose(first, program)
            Choose(second, program)
            For Each wrong As String In {"1 s", "-5"}
                first.Controls("txtWDT").Text = wrong
                Assert.Equal("You must enter the WDT time in ms!!", Message(first, "btnStart"))
                Assert.Null(Field(first, "myThread"))
            Next
            first.Controls("txtWDT").Text = "60000"
            Click(first, "btnStart")
            Dim watch As Thread = CType(Field(first, "myThread"), Thread)
            Assert.True(watch.IsAlive)
            Click(first, "btnStart")
            Assert.Same(watch, Field(first, "myThread"))
            Click(second, "btnStart")
            Assert.Null(Field(second, "myThread"))
        Finally
            first.Close()
            second.Close()
        End Try
    End Sub

End Class
