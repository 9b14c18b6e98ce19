Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Checks Form1's single-window behaviour with the Ui helpers: Run launches the program through
''' Main, and Click, Choose and Message press buttons and answer the dialogs they open. The tests
''' check the default control texts, the file name split on backslashes, and that a chosen file
''' fills txtPath, FilePath and FileName while a cancelled dialog keeps them. They also check that
''' Start with no program refuses and creates no watch thread.
''' </summary>
Public Class FormTests

    <Fact>
    Public Sub TheProgramOpensTheWatchdogWindow()
        Dim main As Thread = Nothing
        Dim window As Form1 = Run(main)
        Try
            Assert.Equal("", window.Controls("txtPath").Text)
            Assert.Equal("...", window.Controls("btnSelectFile").Text)
            Assert.Equal("1000", window.Controls("txtWDT").Text)
            Assert.Equal("Start", window.Controls("btnStart").Text)
        Finally
            ' The window belongs to Main's thread, so Close is sent through Invoke; closing it
            ' lets Main return, which the five-second Join then confirms.
            window.Invoke(New MethodInvoker(AddressOf window.Close))
        End Try
        Assert.True(main.Join(5000))
    End Sub

    <Fact>
    Public Sub GetFileNameTakesTheNameAfterTheLastBackslash()
        Using window As New Form1()
            Assert.Equal("app.exe", window.GetFileName("\Program Files\app.exe"))
            ' With no backslash in it, the whole path comes back unchanged.
            Assert.Equal("/usr/bin/app", window.GetFileName("/usr/bin/app"))
        End Using
    End Sub

    <Fact>
    Public Sub AChosenFileBecomesTheProgramAndACancelKeepsIt()
        Dim program As String = GetType(Form1).Assembly.Location
        Using window As New Form1()
            window.Show()
            Choose(window, program)
            Click(window, "btnSelectFile", Sub(dialog) dialog.CancelButton.PerformClick())
            Assert.Equal(program, window.Controls("txtPath").Text)
            Assert.Equal(program, Field(window, "FilePath"))
            Assert.Equal(program, Field(window, "FileName"))
        End Using
    End Sub

    <Fact>
    Public Sub StartWithNoProgramAsksForOne()
        Using window As New Form1()
            window.Show()
            Assert.Equal("You must select a program!!", Message(window, "btnStart"))
            ' A refused Start leaves myThread unset.
            Assert.Null(Field(window, "myThread"))
        End Using
    End Sub

End Class
