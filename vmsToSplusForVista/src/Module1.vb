''' <summary>
''' Drives a statistics application through its COM automation interface and then shuts it down.
''' Main starts the application by its ProgID and runs two script strings: one builds a small data
''' frame, which is then fetched and dropped, and one removes a report window. Main then releases
''' its COM reference and forces a garbage collection before it calls closeSPLUS. closeSPLUS finds
''' the main window by class name, posts WM_CLOSE to it, and polls until the window is gone.
''' </summary>
Module Module1

    Private statusF, exeF, parmF As String
    Public stopF As String
    Private ansF As String
    Private isRunning As Boolean

    Private Const WM_CLOSE As Short = &H10S
    Private Const WM_KEYDOWN As Short = &H100S
    Private Const WM_KEYUP As Short = &H101S
    Private Const VK_ESCAPE As Short = &H1BS
    Private Const INFINITE As Integer = -1
    Private Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, ByVal wUnique As Integer, ByVal lpTempFileName As String) As Integer
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As Integer
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function IsWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Private hWindow As Integer

    <STAThread()> _
    Public Sub Main()
        Dim splusCommand As String
        Dim splus, data As Object
        Console.WriteLine("SPLUS登録中......")
        Try
            ' CreateObject throws when the ProgID is not registered, and the catch turns that into
            ' Nothing so that only the Else branch touches the object.
            splus = CreateObject("S-PLUS.Application")
        Catch ex As Exception
            splus = Nothing
        End Try
        If splus Is Nothing Then
            Console.WriteLine("S-PLUSがインストールされていません.")
            System.Threading.Thread.Sleep(1500)
        Else
            splusCommand = "foo <- data.frame(a=1:5, b=sin(1:5));"
            splus.executeString(splusCommand)
            data = splus.GetObject("DataFrame", "foo")
            data = Nothing
            splusCommand = "guiRemove(""Report"",name=""Report1"")"
            splus.executeString(splusCommand)
            Console.WriteLine("SPLUS 終了処理中......")
            ' Releasing the reference and then waiting for finalizers lets the runtime drop its
            ' hold on the automation object before the window is asked to close.
            splus = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            closeSPLUS()
        End If
    End Sub


    Public Sub closeSPLUS()
        Dim WindowClass, WindowTitle As String
        ' This local hides the module-level hWindow, so the handle lasts only for this call.
        Dim hWindow As Integer

        WindowClass = "SPlus40MainWindowClass"
        WindowTitle = Nothing
        ' A Nothing title makes FindWindow match on the class alone, and it returns 0 when no such
        ' window exists.
        hWindow = FindWindow(WindowClass, WindowTitle)


        ' PostMessage queues WM_CLOSE and returns at once, without waiting for the window to
        ' close.
        PostMessage(hWindow, WM_CLOSE, 1, 1)
        ' A window handle cannot be waited on, so the wait lasts while the window still exists.
        Do While IsWindow(hWindow) <> 0
            ' The check repeats every 100 ms with no time limit. A zero handle makes IsWindow
            ' return 0, so the loop then ends at once.
            System.Threading.Thread.Sleep(100)
        Loop


    End Sub

End Module
