Imports System.IO
Imports System.Reflection
Imports Com.Fennono.DigitalFilesToolKits
Imports Com.Fennono.DigitalFilesToolKits.DataAcess

''' <summary>
''' 文書檔案檢測：選單1 → 文書檔案檢測，以 DIChecker 依 DOCTYPE 所指 DTD 檢測 DI/DM/CO，
''' DI 轉 PDF 預覽，每次檢測寫一筆 Files 紀錄
''' </summary>
Public Class DocumentCheckTests
    ''' <summary>
    ''' The test without a DOCTYPE removes this exact DOCTYPE string with Replace, so the two must
    ''' stay identical. The 發文日期 14:00:00 is what the date-switch test expects rendered as 下午2時00分.
    ''' </summary>
    Private Const ValidDi As String = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf &
        "<!DOCTYPE 函 SYSTEM ""99_di_utf8.dtd"">" & vbLf &
        "<函><發文機關>測試市政府</發文機關><受文者>測試區公所</受文者><發文日期>110/08/24 14:00:00</發文日期>" &
        "<發文字號>府文字第1100001號</發文字號><主旨>請查照辦理電子公文測試事項</主旨></函>"

    ''' <summary>開啟文書檔案檢測，選好檔案類別與路徑，按開始檢測</summary>
    Private Shared Sub Check(form As frmDetailScreen, path As String, Optional dmCo As Boolean = False)
        ' Submenu 1_2 opens document checking. RadioDM_CO serves both .dm and .co files, and
        ' Button6 starts the check.
        Click(Find(Of Label)(form, "lblSubMenu1_2"))
        Find(Of RadioButton)(form, If(dmCo, "RadioDM_CO", "RadioDI")).Checked = True
        Find(Of TextBox)(form, "txtCheckDIPath").Text = path
        Click(Find(Of Button)(form, "Button6"))
    End Sub

    Private Shared Function WriteDoc(name As String, xml As String) As String
        Dim p As String = Path.Combine(NewTempDir(), name)
        File.WriteAllText(p, xml)
        Return p
    End Function

    ''' <summary>Files 表中此檔的檢測訊息(依寫入先後)</summary>
    Private Shared Function LoggedMessages(path As String) As List(Of String)
        ' Every Files row is read and filtered in memory by exact FileName equality. The query has
        ' no ORDER BY, so the list keeps the order in which rows are returned. The .di tests use
        ' GUID file names so rows from earlier runs do not match.
        Return CommonDB.ExecuteSelectQuery("Select FileName, ErrorMessage From Files").Rows.Cast(Of DataRow)().
            Where(Function(r) r("FileName").ToString() = path).Select(Function(r) r("ErrorMessage").ToString()).ToList()
    End Function

    Private Shared Function PdfText(pdf As String) As String
        ' pdftotext writes the extracted text to standard output when given "-". The text is
        ' decoded as UTF-8 so Chinese content compares correctly. Standard output is read to the
        ' end before WaitForExit, so a full output pipe cannot block the child.
        Dim psi As New ProcessStartInfo("pdftotext", """" & pdf.Replace("\", "/") & """ -")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.StandardOutputEncoding = Text.Encoding.UTF8
        Using p As Process = Process.Start(psi)
            Dim s As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s
        End Using
    End Function

    <Fact>
    Public Sub ValidDiShowsNoErrorItsPdfAndIsLogged()
        Dim di As String = WriteDoc(Guid.NewGuid().ToString("N") & ".di", ValidDi)
        Using form As New frmDetailScreen()
            form.Show()
            Check(form, di)

            ' A valid DI shows the success text, previews a PDF named after the file's base name
            ' plus _di.pdf, and logs exactly one 無錯誤 row.
            Assert.Equal("DTD驗證格式正確", Find(Of Label)(form, "labelDTDErrorDetailDI").Text)
            Dim pdf As String = Find(Of PDFView.PDFViewer)(form, "PdfViewer2").FileName
            Assert.EndsWith(Path.GetFileNameWithoutExtension(di) & "_di.pdf", pdf)
            Assert.Contains("請查照辦理電子公文測試事項", PdfText(pdf))
            Assert.Equal({"無錯誤"}, LoggedMessages(di))
        End Using
    End Sub

    <Fact>
    Public Sub DiWithoutDoctypeGivesTheMissingDtdMessage()
        Dim di As String = WriteDoc(Guid.NewGuid().ToString("N") & ".di", ValidDi.Replace("<!DOCTYPE 函 SYSTEM ""99_di_utf8.dtd"">", ""))
        Using form As New frmDetailScreen()
            form.Show()
            Dim shown = Answering(Sub() Check(form, di))

            ' Without a DOCTYPE, three dialogs appear in order: the missing-declaration error, the
            ' PDF conversion failure, and the open-another-file prompt. Only the PDF failure is
            ' written to Files, yet the counter still reports one error.
            Assert.Equal({"文書本文檔缺少DTD宣告", "無法順利將文書本文檔轉置為PDF，因此無法預覽，請確認是否有安裝JAVA執行環境(JRE)。", "是否要另開啟檔案?"}, shown)
            Assert.Equal("共有1個錯誤,目前在第1個錯誤", Find(Of Label)(form, "labelDTDErrorCountDI").Text)
            Assert.Equal({"無法順利將文書本文檔轉置為PDF，因此無法預覽，請確認是否有安裝JAVA執行環境(JRE)。"}, LoggedMessages(di))
        End Using
    End Sub

    <Fact>
    Public Sub DtdViolationsAreListedWithNextAndPrevious()
        ' 缺 受文者、多一個未宣告的 附件：兩個DTD錯誤
        Dim di As String = WriteDoc(Guid.NewGuid().ToString("N") & ".di", ValidDi.Replace("<受文者>測試區公所</受文者>", "").Replace("</函>", "<附件>多出的元素</附件></函>"))
        Using form As New frmDetailScreen()
            form.Show()
            Assert.Equal({"DTD驗證格式錯誤"}, Answering(Sub() Check(form, di)))
            Dim count = Find(Of Label)(form, "labelDTDErrorCountDI")
            Dim detail = Find(Of Label)(form, "labelDTDErrorDetailDI")
            Dim nextErr = Find(Of Button)(form, "buttonDTDNextErrDI")
            Dim prevErr = Find(Of Button)(form, "buttonDTDPreErrDI")

            Assert.Equal("共有2個錯誤,目前在第1個錯誤", count.Text)
            Click(nextErr)
            Assert.Equal("共有2個錯誤,目前在第2個錯誤", count.Text)
            Assert.Contains("附件", detail.Text)
            ' Next on the last error stays at 2, and two Previous clicks from 2 stop at 1.
            ' Navigation clamps at both ends rather than wrapping.
            Click(nextErr)
            Assert.Equal("共有2個錯誤,目前在第2個錯誤", count.Text)
            Click(prevErr)
            Click(prevErr)
            Assert.Equal("共有2個錯誤,目前在第1個錯誤", count.Text)
            Assert.Equal({"DTD驗證格式錯誤"}, LoggedMessages(di))
        End Using
    End Sub

    <Fact>
    Public Sub DmAndCoAreCheckedAgainstTheirOwnDtdsWithoutPdf()
        Dim dm As String = WriteDoc("msg.dm", "<?xml version=""1.0"" encoding=""UTF-8""?><!DOCTYPE 文書訊息 SYSTEM ""99_dm_utf8.dtd"">" &
            "<文書訊息><發文機關>測試市政府</發文機關><受文者>測試區公所</受文者><發文日期>110/08/24</發文日期><發文字號>府文字第1號</發文字號><主旨>訊息</主旨></文書訊息>")
        ' 會稿表單缺 受會機關
        Dim co As String = WriteDoc("form.co", "<?xml version=""1.0"" encoding=""UTF-8""?><!DOCTYPE 會稿表單 SYSTEM ""99_co_utf8.dtd"">" &
            "<會稿表單><發文機關>測試市政府</發文機關><發文日期>110/08/24</發文日期><發文字號>府文字第2號</發文字號><主旨>會稿</主旨></會稿表單>")
        Using form As New frmDetailScreen()
            form.Show()
            ' The DM validates against its own DTD. The CO is missing 受會機關 and reports one error.
            ' Neither sets a PDF preview, so the viewer's FileName stays empty.
            Check(form, dm, dmCo:=True)
            Assert.Equal("DTD驗證格式正確", Find(Of Label)(form, "labelDTDErrorDetailDI").Text)
            Answering(Sub() Check(form, co, dmCo:=True))
            Assert.Equal("共有1個錯誤,目前在第1個錯誤", Find(Of Label)(form, "labelDTDErrorCountDI").Text)

            Assert.True(String.IsNullOrEmpty(Find(Of PDFView.PDFViewer)(form, "PdfViewer2").FileName))
            Assert.Equal({"無錯誤"}, LoggedMessages(dm))
            Assert.Equal({"DTD驗證格式錯誤"}, LoggedMessages(co))
        End Using
    End Sub

    <Fact>
    Public Sub EmptyPathGivesTheWarning()
        Using form As New frmDetailScreen()
            form.Show()
            ' An empty path produces only the path warning.
            Assert.Equal({"檔案路徑不正確"}, Answering(Sub() Check(form, "")))
        End Using
    End Sub

    <Fact>
    Public Sub DateSwitchRendersTheDiAgainWithItsExample()
        Dim di As String = WriteDoc(Guid.NewGuid().ToString("N") & ".di", ValidDi)
        Using form As New frmDetailScreen()
            form.Show()
            Check(form, di)
            Find(Of ComboBox)(form, "CboDateSwitchDI").SelectedIndex = 2
            ' Index 2 of the date-format list makes the DI render again. DoEvents lets pending
            ' messages run before the viewer's file is read.
            Application.DoEvents()

            Assert.Contains("110年08月24日 下午2時00分", PdfText(Find(Of PDFView.PDFViewer)(form, "PdfViewer2").FileName))
        End Using
    End Sub
End Class
