Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Drives Form1 as a user does: clicks its buttons and answers the dialog that a click opens.
''' </summary>
Module Ui

    ''' <summary>
    ''' Clicks the named button; answer gets the modal dialog that the click opens, and closes it.
    ''' </summary>
    Public Sub Click(ByVal window As Form, ByVal name As String, Optional ByVal answer As Action(Of Form) = Nothing)
        Dim timer As New System.Windows.Forms.Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                   If dialog IsNot Nothing Then
                                       timer.Stop()
                                       answer(dialog)
                                   End If
                               End Sub
        If answer IsNot Nothing Then timer.Start()
        Try
            CType(window.Controls(name), Button).PerformClick()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Clicks the named button and answers the message box that it shows; returns the message.
    ''' </summary>
    Public Function Message(ByVal window As Form, ByVal name As String) As String
        Dim text As String = Nothing
        ' Mono's message box keeps its text in the field msgbox_text.
        Click(window, name, Sub(box)
                                text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                box.AcceptButton.PerformClick()
                            End Sub)
        Return text
    End Function

    ''' <summary>
    ''' Picks a file with "...": types the path into the dialog's file name box and presses Open.
    ''' </summary>
    Public Sub Choose(ByVal window As Form, ByVal path As String)
        Click(window, "btnSelectFile", Sub(dialog)
                                           dialog.ActiveControl.Text = path
                                           dialog.AcceptButton.PerformClick()
                                       End Sub)
    End Sub

    ''' <summary>
    ''' A private field of Form1, such as its watch thread.
    ''' </summary>
    Public Function Field(ByVal window As Form1, ByVal name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window)
    End Function

    ''' <summary>
    ''' Starts the program through Form1.Main on a thread of its own and returns its window once shown.
    ''' </summary>
    Public Function Run(ByRef main As Thread) As Form1
        Dim before As Integer = Application.OpenForms.Count
        main = New Thread(AddressOf Form1.Main)
        main.Start()
        For tries As Integer = 1 To 100
            Thread.Sleep(100)
            If Application.OpenForms.Count > before AndAlso Application.OpenForms(before).Visible Then
                Return CType(Application.OpenForms(before), Form1)
            End If
        Next
        Throw New TimeoutException("Form1 did not open")
    End Function

End Module
