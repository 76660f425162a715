Imports System.IO
Imports System.Reflection

' Windows Forms under Mono takes one window-making test at a time
<Assembly: Xunit.v3.Parallelization(Mode:=Xunit.Sdk.ParallelMode.None)>

''' <summary>
''' 測試共用：找主視窗的控制項、按下控制項、暫存資料夾、以命令列執行程式
''' </summary>
Friend Module Support
    ''' <summary>
    ''' Searches the form and every nested container (the True argument) for controls with this name
    ''' and casts the first match, so a missing name throws IndexOutOfRangeException and a control
    ''' of another type throws InvalidCastException.
    ''' </summary>
    Friend Function Find(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    Friend Sub Click(c As Control)
        ' The protected OnClick is called through reflection so the control's Click handlers run
        ' as if the user had clicked it, on any control type and not only on buttons.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {EventArgs.Empty})
        ' Messages queued by those handlers are processed here, so their effects are visible
        ' before the test goes on.
        Application.DoEvents()
    End Sub

    Friend Function NewTempDir() As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call gets a fresh folder
        ' name under the temp path; nothing here deletes the folder.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dftk_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>以使用者的方式從命令列啟動程式，等它結束，傳回結束碼</summary>
    Friend Function RunProgram(ParamArray args As String()) As Integer
        Dim psi As New ProcessStartInfo("mono")
        ' The program's path and each argument are wrapped in double quotes, so an argument
        ' containing spaces reaches the program as a single argument.
        psi.Arguments = """" & Path.Combine(Application.StartupPath, "Com.Fennono.DigitalFilesToolKits.exe") & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))
        psi.UseShellExecute = False
        psi.WorkingDirectory = Application.StartupPath
        Using p As Process = Process.Start(psi)
            ' 600000 ms is ten minutes; a run that takes longer is killed, and the exception
            ' message is the command line.
            If Not p.WaitForExit(600000) Then
                p.Kill()
                Throw New TimeoutException(psi.Arguments)
            End If
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' 桌面開啟檔案的程式換成只記下檔名的 xdg-open(放在 PATH 最前面)；執行 action，傳回它被交付開啟的檔案
    ''' </summary>
    Friend Function Opened(action As Action) As String
        Dim dir As String = NewTempDir()
        Dim record As String = Path.Combine(dir, "opened.txt")
        ' The script writes its first argument to a .tmp file and then renames it to the record
        ' file, so the polling below never sees a half-written name.
        File.WriteAllText(Path.Combine(dir, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & record & ".tmp"" && mv """ & record & ".tmp"" """ & record & """" & vbLf)
        ' The script must be executable before it is placed on PATH, so this call waits for chmod
        ' to finish.
        Process.Start(New ProcessStartInfo("chmod", "+x """ & Path.Combine(dir, "xdg-open") & """") With {.UseShellExecute = False}).WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting the folder first means this script is found before any real xdg-open, and child
        ' processes started from now on inherit this PATH.
        Environment.SetEnvironmentVariable("PATH", dir & ":" & oldPath)
        Try
            action()
            ' The file may be opened after action returns, so the code polls every 100 ms and
            ' gives up after 20 seconds.
            Dim giveUp As Date = Now.AddSeconds(20)
            While Not File.Exists(record) AndAlso Now < giveUp
                Threading.Thread.Sleep(100)
            End While
        Finally
            ' PATH is restored even when action throws, so later tests use the real opener.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        ' Nothing means no file was handed to the opener within the wait.
        Return If(File.Exists(record), File.ReadAllText(record), Nothing)
    End Function
End Module

''' <summary>
''' 測試中代使用者回答程式跳出的訊息框(MessageBox/MsgBox 在測試中會停住)：在 action 執行期間，
''' 每個跳出的對話框都以 answer 關閉；傳回各訊息框的訊息文字
''' </summary>
Friend Module MessageBoxAnswers
    ''' <summary>
    ''' A Windows Forms Timer ticks through the message loop, and a modal dialog runs its own loop,
    ''' so ticks keep firing while a message box blocks inside action. Each tick records every modal
    ''' form and sets its DialogResult, which ends that ShowDialog with answer.
    ''' </summary>
    Friend Function Answering(action As Action, Optional answer As DialogResult = DialogResult.No) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.Modal Then
                                       Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       ' Mono's message box keeps its text in the private field
                                       ' msgbox_text; when a form has no such field, its title is
                                       ' recorded instead.
                                       seen.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                                       f.DialogResult = answer
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            ' The timer is stopped and disposed even if action fails, so it cannot answer dialogs
            ' from later tests.
            t.Stop()
            t.Dispose()
        End Try
        Return seen
    End Function
End Module
