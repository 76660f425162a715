' Scans a chosen folder tree for transfer-envelope XML files and loads each one into a
' TransferEnvelope. It then counts checked and failed envelopes at three nesting levels and shows
' the totals in the form's labels. The start handler first counts .xml files to size the progress
' bar. Next, countFiles1 walks the tree and fills arr6, and a nested loop sums the results. The
' stop button sets the shared _break flag, which Application.DoEvents lets it do mid-scan, and
' that ends the walk or the tally early. Reset then restores the buttons and clears arr6 and the
' flag.
Imports System.IO
Imports Com.Fennono.DigitalFilesToolKits.Entity

Public Class CheckTransferEnvelope
    Private _break As Boolean = False
    Dim arr6 As New ArrayList
    Dim transferEnvelopes As New ArrayList
    Private Sub BtnEnveStartCheck_Click(sender As Object, e As EventArgs) Handles BtnEnveStartCheck.Click
        If Not Directory.Exists(TxtEnvePath.Text) Then
            MessageBox.Show("指定路徑不存在")
            Exit Sub
        End If
        ' countFiles counts every .xml file, not only envelopes, so the bar's range can exceed the
        ' steps that countFiles1 performs.
        Dim total_files As Integer = countFiles(TxtEnvePath.Text)
        pBarEnve.Visible = True
        pBarEnve.Minimum = 1
        ' Math.Max keeps the range at least 1..1 when the tree holds no .xml files.
        pBarEnve.Maximum = Math.Max(total_files, 1)
        pBarEnve.Value = 1
        pBarEnve.Step = 1

        BtnEnveSelectFolder.Enabled = False
        BtnEnveStopCheck.Enabled = True
        BtnEnveStartCheck.Enabled = False

        ' Fills arr6. A stop during the walk leaves arr6 partial, so the run is abandoned below
        ' instead of tallied.
        Call countFiles1(TxtEnvePath.Text)

        If _break Then
            Reset()
            Exit Sub
        End If

        Dim countElectronicEnvelope As Integer = 0
        Dim countMediaEnvelope As Integer = 0
        Dim countTransferEnvelope As Integer = 0
        Dim countElectronicEnvelopeCheck As Integer = 0
        Dim countMediaEnvelopeCheck As Integer = 0
        Dim countTransferEnvelopeCheck As Integer = 0
        Dim countTransferErrEnvelopeCheck As Integer = 0
        For i As Integer = 0 To arr6.Count - 1
            Application.DoEvents()
            Dim tEnvelope As TransferEnvelope = CType(arr6(i), TransferEnvelope)
            If Not tEnvelope.xMLFile驗證結果 = Entity.xMLFile驗證結果.無錯誤 Then
                countTransferErrEnvelopeCheck += 1
            End If
            ' Each TransferEnvelope carries both the media envelopes actually loaded and a
            ' separate declared MediaEnvelopeCount, and both are summed so the labels can compare
            ' them.
            countTransferEnvelopeCheck += tEnvelope.MediaEnvelope.Count
            countTransferEnvelope += tEnvelope.MediaEnvelopeCount
            For ii As Integer = 0 To tEnvelope.MediaEnvelope.Count - 1
                Dim mEnvelope As MediaEnvelope = CType(tEnvelope.MediaEnvelope(ii), MediaEnvelope)
                If Not mEnvelope.xMLFile驗證結果 = Entity.xMLFile驗證結果.無錯誤 Then
                    countMediaEnvelopeCheck += 1
                End If
                countMediaEnvelope += mEnvelope.ElectronicFileEnvelope.Count
                countElectronicEnvelope += mEnvelope.ElectronicFileEnvelopeCount
                For iii As Integer = 0 To mEnvelope.ElectronicFileEnvelope.Count - 1
                    Dim eEnvelope As Entity.XMLFile = CType(mEnvelope.ElectronicFileEnvelope(iii), Entity.XMLFile)
                    If Not eEnvelope.xMLFile驗證結果 = Entity.xMLFile驗證結果.無錯誤 Then
                        countElectronicEnvelopeCheck += 1
                    End If
                Next
            Next
            If _break Then ' 使用者按下停止檢測按鈕
                Reset()
                Exit Sub
            End If
        Next

        Dim str1 As String = ""
        Dim str2 As String = ""
        str1 = str1 + "(應檢數量：" + countElectronicEnvelope.ToString + ")"
        str2 = str2 + "(應檢數量：" + countTransferEnvelope.ToString + ")"
        ' Error figure is failed plus declared minus found, so each envelope that was declared but
        ' not found also counts as an error: declared 5, found 4 and 1 failed gives 1 + 5 - 4 = 2.
        LblElectronicEnvelopeCount.Text = "受檢數量：" + countMediaEnvelope.ToString + "，錯誤數量：" + ((countElectronicEnvelopeCheck + countElectronicEnvelope) - countMediaEnvelope).ToString + str1
        LblMediaEnvelopeCount.Text = "受檢數量：" + countTransferEnvelopeCheck.ToString + "，錯誤數量：" + (countMediaEnvelopeCheck + countTransferEnvelope - countTransferEnvelopeCheck).ToString + str2
        LblTransferEnvelopeCount.Text = "受檢數量：" + arr6.Count.ToString + "，錯誤數量：" + countTransferErrEnvelopeCheck.ToString
        ' Fills the bar to its end, because XML files that are not envelopes gave it no step.
        While pBarEnve.Value < pBarEnve.Maximum
            pBarEnve.PerformStep()
        End While
        MessageBox.Show("封裝檔檢測完成")
        Reset()
    End Sub

    Private Sub BtnEnveSelectFolder_Click(sender As Object, e As EventArgs) Handles BtnEnveSelectFolder.Click
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtEnvePath.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Function countFiles(ByVal path As String) As Integer
        Dim dir As New DirectoryInfo(path)
        Dim subDir() As DirectoryInfo = dir.GetDirectories
        Dim cntTotal As Integer = 0
        'カレントディレクトリ内のサブディレクトリを取得
        For i As Integer = 0 To subDir.Length - 1
            cntTotal += countFiles(subDir(i).FullName)
        Next

        Dim fi() As FileInfo = dir.GetFiles("*.xml")

        Return cntTotal + fi.Length
    End Function
    Private Sub countFiles1(ByVal path As String)
        Dim dir As New DirectoryInfo(path)
        Dim subDir() As DirectoryInfo = dir.GetDirectories
        'カレントディレクトリ内のサブディレクトリを取得
        Dim i As Integer
        For i = 0 To subDir.Length - 1
            countFiles1(subDir(i).FullName)
            ' Stops descending once a nested call has seen the stop flag.
            If _break Then Exit Sub
        Next

        Dim fi() As FileInfo = dir.GetFiles("*.xml")

        For j As Integer = 0 To fi.Length - 1
            Application.DoEvents()
            ' Only files classified as the transfer-envelope format are loaded. Other XML files
            ' are skipped without a step.
            Dim fType As 封裝檔類型 = Util.是否為封裝檔(fi(j).FullName)
            If fType = 封裝檔類型.移轉交電子媒體封裝檔格式 Then
                arr6.Add(New TransferEnvelope(fi(j).FullName, fi(j).DirectoryName, pBarEnve))
                pBarEnve.PerformStep()
            End If
            If _break = True Then
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts the .. segments in toPath and drops that many trailing segments from fromDirectory.
    ''' It then appends the segments of toPath from index uppers on. With a backslash separator,
    ''' C:\a\b and ..\c\d.xml give uppers 1, base C:\a and result C:\a\c\d.xml. If fromDirectory has
    ''' no more segments than uppers, it is kept whole.
    ''' </summary>
    Public Shared Function RelativePathTo(ByVal fromDirectory As String, ByVal toPath As String) As String
        Dim uppers As Integer = 0
        Dim parts() As String = toPath.TrimEnd(Path.DirectorySeparatorChar).Split(Path.DirectorySeparatorChar)

        For i As Integer = 0 To parts.Length - 1
            If parts(i) = ".." Then
                uppers += 1
            End If
        Next

        Dim old() As String = fromDirectory.Split(Path.DirectorySeparatorChar)
        If (old.Length > uppers) Then
            Array.Resize(old, (old.Length - uppers))
        End If

        Dim temp As String = ""
        For i As Integer = 0 To old.Length - 1
            temp += old(i) & Path.DirectorySeparatorChar
        Next

        For i As Integer = uppers To parts.Length - 1
            temp += parts(i) & Path.DirectorySeparatorChar
        Next

        temp = temp.TrimEnd(Path.DirectorySeparatorChar)
        Return temp
    End Function
    ''' <summary>
    ''' Runs after a completed or stopped run. Clearing _break lets the next start proceed.
    ''' </summary>
    Private Sub Reset()
        BtnEnveStartCheck.Enabled = True
        BtnEnveStopCheck.Enabled = False
        BtnEnveSelectFolder.Enabled = True
        arr6.Clear()
        transferEnvelopes.Clear()
        pBarEnve.Value = pBarEnve.Minimum
        _break = False
    End Sub

    Private Sub BtnEnveStopCheck_Click(sender As Object, e As EventArgs) Handles BtnEnveStopCheck.Click
        ' Only sets the flag. The loops see it at their next check, which DoEvents allows while
        ' the scan is running.
        _break = True
    End Sub

    Private Sub CheckTransferEnvelope_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
