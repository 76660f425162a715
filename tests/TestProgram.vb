Imports System.Runtime.InteropServices

''' <summary>
''' 測試程式進入點：執行全部測試後，以結果碼直接結束行程。
''' Mono 在關閉時偶爾於收掉 WinForms 的執行緒時中止（SIGABRT），因此不經過執行階段的關閉程序。
''' </summary>
Friend Module TestProgram
    ''' <summary>
    ''' libc's _exit ends the process at once and skips the runtime shutdown that can abort.
    ''' </summary>
    <DllImport("libc", EntryPoint:="_exit")>
    Private Sub ExitProcess(code As Integer)
    End Sub

    Function Main(args As String()) As Integer
        Dim code As Integer = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
        ' _exit does not flush .NET's console buffers, so the test report would be lost without
        ' this flush.
        Console.Out.Flush()
        ExitProcess(code)
        ' This line is never reached and only satisfies the Function signature.
        Return code
    End Function
End Module
