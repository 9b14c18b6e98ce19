' Watches a program chosen by the user and starts it again whenever it is missing from the running
' process list. The user picks an executable, enters a polling interval in milliseconds and
' presses Start. Start creates a named mutex; if that mutex already exists, it does nothing more.
' Otherwise it launches a background thread that takes a process snapshot on every pass, compares
' each executable name with the selected file name, and starts the full path when no match is
' found. Closing the form aborts that thread and waits for it to end.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' Summary description for Form1.
''' </summary>
Public Class Form1

#Region "WinAPI Structure"

    ''' <summary>
    ''' Sequential layout and field order must match the native process entry exactly, because
    ''' Process32First and Process32Next fill it in place.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure PROCESSENTRY32
        ''' <summary>
        ''' Must hold the marshaled size of the structure before Process32First is called, so
        ''' ThreadFun sets it before each walk.
        ''' </summary>
        Public dwSize As Int32
        Public cntUsage As Int32
        Public th32ProcessID As Int32
        Public th32DefaultHeapID As Int32
        Public th32ModuleID As Int32
        Public cntThreads As Int32
        Public th32ParentProcessID As Int32
        Public pcPriClassBase As Int32
        Public dwFlags As Int32
        ''' <summary>
        ''' Receives only the executable name, up to 260 characters, which is why ThreadFun compares
        ''' it with FileName and not FilePath.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public szExeFile As String
        Public th32MemoryBase As Int32
        Public th32AccessKey As Int32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SECURITY_ATTRIBUTES
        Public nLength As Int32
        Public lpSecurityDescriptor As IntPtr
        <MarshalAs(UnmanagedType.Bool)> _
        Public bInheritHandle As Boolean
    End Structure

#End Region

#Region "WinAPI Function"
    <DllImportAttribute("Toolhelp.dll")> _
    Public Shared Function CreateToolhelp32Snapshot(ByVal flags As Int32, _
       ByVal processid As Int32) As IntPtr
    End Function

    <DllImportAttribute("Toolhelp.dll")> _
    Public Shared Function Process32First(ByVal hSnapshot As Int32, _
       ByRef lppe As PROCESSENTRY32) As Boolean
    End Function

    <DllImportAttribute("Toolhelp.dll")> _
    Public Shared Function Process32Next(ByVal hSnapshot As IntPtr, _
       ByRef lppe As PROCESSENTRY32) As Boolean
    End Function

    <DllImportAttribute("Toolhelp.dll")> _
    Public Shared Function CloseToolhelp32Snapshot(ByVal hSnapshot As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' SetLastError is True so that Marshal.GetLastWin32Error in btnStart_Click reports this call's
    ''' result.
    ''' </summary>
    <DllImportAttribute("Coredll.dll", SetLastError:=True)> _
    Public Shared Function CreateMutex(ByRef lpsa As SECURITY_ATTRIBUTES, _
       ByVal bInitialOwner As Boolean, ByVal lpName As String) As IntPtr
    End Function

    <DllImportAttribute("Coredll.dll")> _
    Public Shared Function GetLastError() As Int32
    End Function

    <DllImportAttribute("Coredll.dll")> _
    Public Shared Function CloseHandle(ByVal Handle As IntPtr) As Boolean
    End Function

#End Region

    ''' <summary>
    ''' The main entry point for the application.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub


    Public Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
    End Sub 'New

    ''' <summary>
    ''' Bare executable name from GetFileName, matched against snapshot entries.
    ''' </summary>
    Private FileName As String
    ''' <summary>
    ''' Full path that ThreadFun passes to Process.Start.
    ''' </summary>
    Private FilePath As String
    Private fileSelected As Boolean = False
    ''' <summary>
    ''' Milliseconds to wait between scans; btnStart_Click overwrites it with a parsed value of 0 or
    ''' more.
    ''' </summary>
    Private looptime As Integer = 1000

    Private myThread As Thread

    ''' <summary>
    ''' Runs on myThread with no exit condition; it stops only when Form1_Closed aborts the thread.
    ''' </summary>
    Public Sub ThreadFun()
        Dim running As Boolean = False

        'Snapshot application
        Dim entry As New PROCESSENTRY32
        entry.dwSize = System.Runtime.InteropServices.Marshal.SizeOf(entry)

        Dim hSnapshot As New IntPtr

        ' Because running starts True, the first scan never launches the program. After that it is
        ' reset to False before every scan.
        running = True

        While True

            ' Flag 2 asks for a snapshot of processes, and -1 is the invalid-handle result, which
            ' skips the scan for this pass.
            hSnapshot = CreateToolhelp32Snapshot(2, 0)

            If Not hSnapshot.Equals(CType(-1, IntPtr)) Then

                entry.dwSize = System.Runtime.InteropServices.Marshal.SizeOf(entry)

                Dim hasEntry As Boolean = Process32First(hSnapshot.ToInt32, entry)

                While hasEntry

                    ' One match is enough: running stays True for the rest of the walk.
                    If (entry.szExeFile = FileName) Then
                        running = True
                    End If

                    hasEntry = Process32Next(hSnapshot, entry)
                    ' Short pause after each entry to spread the cost of the walk.
                    Thread.Sleep(5)
                End While

                ' No entry matched during this pass, so the program is started again from
                ' FilePath.
                If running = False Then
                    ' Only the handle is released: the started program keeps running.
                    Using started As System.Diagnostics.Process = System.Diagnostics.Process.Start(FilePath, "")
                    End Using
                End If

                running = False
                ' The sleep runs only after a valid snapshot.
                Thread.Sleep(looptime)
            End If

            CloseToolhelp32Snapshot(hSnapshot)
        End While

    End Sub


    '****************************************************************************
    '* Purpose: to get the FileName from the full path
    '* Arguments:  Path         (string)    Full path
    '*             
    '* Returns: Name of file    (string)
    '****************************************************************************
    Public Function GetFileName(ByVal Path As String) As String

        ' For "\Program Files\app.exe", LastIndexOf returns 14 and Substring(15) gives "app.exe";
        ' with no backslash, -1 + 1 = 0 returns the whole path.
        Dim LastSlash As Integer

        'Retrieve the position of last slash
        LastSlash = Path.LastIndexOf("\")

        'Add 1 to get the position of the start of the filename (without the slash)
        GetFileName = Path.Substring(LastSlash + 1)

    End Function

    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If fileSelected = False Then
            MessageBox.Show("You must select a program!!")
            Return
        End If
        ' An interval that is not a number of ms is refused before any mutex is created.
        Dim ms As Integer
        If Not Integer.TryParse(txtWDT.Text, ms) OrElse ms < 0 Then
            MessageBox.Show("You must enter the WDT time in ms!!")
            Return
        End If
        looptime = ms
        ' Either creates the named mutex or opens the existing one. When it is created, the handle
        ' stays open, so a later press sees that it already exists.
        Dim hMutex As IntPtr = Form1.CreateMutex(New SECURITY_ATTRIBUTES(), False, "FiXiNdUsOfTiDlE")
        Dim lastError As Integer = Marshal.GetLastWin32Error()

        ' 183 is the Win32 ERROR_ALREADY_EXISTS code: a watcher has already been started, so this
        ' extra handle is closed and no second thread is created.
        If lastError = 183 Then
            Form1.CloseHandle(hMutex)
        Else
            myThread = New Thread(New ThreadStart(AddressOf ThreadFun))
            myThread.Start()
        End If
    End Sub

    Private Sub btnSelectFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectFile.Click
        OpenFileDialog1.ShowDialog()
        ' The dialog result is not checked; only a path that exists on disk replaces the current
        ' selection.
        If IO.File.Exists(OpenFileDialog1.FileName) Then
            FileName = GetFileName(OpenFileDialog1.FileName)
            txtPath.Text = OpenFileDialog1.FileName
            FilePath = txtPath.Text
            fileSelected = True
        End If

    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        If myThread IsNot Nothing Then
            ' Join after Abort waits until the worker has actually stopped before the form
            ' finishes closing.
            myThread.Abort()
            myThread.Join()
        End If
    End Sub

End Class
