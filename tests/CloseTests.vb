Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Start takes the machine's one watchdog mutex for the rest of the process, so this class runs in a process of its own.
''' </summary>
Public Class CloseTests

    <Fact>
    Public Sub ClosingTheWindowEndsTheWatchThreadAndTheProgram()
        Dim main As Thread = Nothing
        Dim window As Form1 = Run(main)
        Dim watch As Thread = Nothing
        window.Invoke(New MethodInvoker(Sub()
                                            Choose(window, GetType(Form1).Assembly.Location)
                                            window.Controls("txtWDT").Text = "60000"
                                            Click(window, "btnStart")
                                            watch = CType(Field(window, "myThread"), Thread)
                                        End Sub))
        Assert.True(watch.IsAlive)
        window.Invoke(New MethodInvoker(AddressOf window.Close))
        Assert.True(main.Join(5000))
        Assert.False(watch.IsAlive)
    End Sub

End Class
