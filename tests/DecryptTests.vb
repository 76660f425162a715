Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits

''' <summary>
''' 工具箱的數位信封解密：以封裝作業加密給受移轉機關憑證的封裝檔，用卡片(替身)的私鑰解密
''' </summary>
Public Class DecryptTests
    ''' <summary>卡片替身寫出的資料夾(card_enc.cer 為卡片的加密憑證)；卡片金鑰與憑證已有則沿用</summary>
    Private Shared ReadOnly CardFolder As New Lazy(Of String)(
        Function()
            ' The Lazy runs this function only on the first read of Value, so the card program is
            ' started once and every test shares one card folder. It runs under mono with the
            ' folder as its sole argument. Waiting for exit matters because callers read
            ' card_enc.cer from the folder right after Value returns.
            Dim folder As String = NewTempDir()
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Application.StartupPath, "HiCOSCard.exe") & """ """ & folder & """") With {.UseShellExecute = False}
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
            End Using
            Return folder
        End Function)

    ''' <summary>
    ''' 使用者：PIN 碼視窗輸入 PIN 後按確定(pinAsked 記下)，訊息方塊記下內容後按確定
    ''' </summary>
    Private Shared Function User(seen As List(Of String), Optional pinAsked As List(Of Boolean) = Nothing) As IDisposable
        ' A WinForms timer ticks on the UI thread. Because of that, dialogs opened modally inside
        ' a button click are still answered while that click's modal loop runs. Returning the
        ' timer as IDisposable lets each caller stop the polling with Using.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick,
            Sub()
                ' The open forms are copied with ToList before looping, because answering a dialog
                ' closes it and changes OpenForms mid-iteration.
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If TypeOf f Is frmPinCode AndAlso f.Visible Then
                        ' One True is added on every tick that finds a visible PIN window. A test
                        ' can therefore check whether the PIN was asked, but not how many times.
                        ' When the caller passed Nothing, the null-conditional skips recording.
                        pinAsked?.Add(True)
                        Find(Of TextBox)(f, "textBoxPinCode").Text = "0000"
                        Click(Find(Of Button)(f, "buttonOK"))
                    ElseIf f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                        seen.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                        f.DialogResult = DialogResult.OK
                    End If
                Next
            End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' 以封裝作業(選「是否加密：是」與受移轉機關憑證)封裝一件兩頁的案件，傳回媒體封裝檔；影像檔在 dir\img\1040000011
    ''' </summary>
    Private Shared Function PackageFor(dir As String, receiverCert As String) As String
        ' 封裝以卡片簽章：卡片替身須已建立
        Dim unusedCard As String = CardFolder.Value
        ' The metadata describes one volume (104, 0101, volume 1) holding one document with
        ' quantity 2. That quantity matches the two page images below. The number in 收文字號,
        ' 1040000011, is also the image folder's name.
        File.WriteAllText(Path.Combine(dir, "case.xml"), "<ROWSET><案卷><年度號>104</年度號><分類號>0101</分類號><案次號>1</案次號><案名>測試案</案名><保存年限>10</保存年限><密等 代碼=""1""/></案卷></ROWSET>")
        File.WriteAllText(Path.Combine(dir, "doc.xml"), "<ROWSET><案件><年度號>104</年度號><分類號>0101</分類號><案次號>1</案次號><卷次號>1</卷次號><目次號>1</目次號><案由>案由</案由>" &
                          "<文件產生日期>1040101</文件產生日期><收文字號><文字>府授字第1040000011號</文字></收文字號><密等 代碼=""1""/><數量>2</數量></案件></ROWSET>")
        Dim img As String = Path.Combine(dir, "img", "1040000011")
        Directory.CreateDirectory(img)
        For p As Integer = 1 To 2
            ' Page p is 10*p+3 pixels wide (13 and 23) and has its red pixel at (p,1). The two
            ' TIFs therefore differ in size and content, so mixed-up pages would fail the later
            ' byte comparison.
            Using bmp As New Bitmap(10 * p + 3, 7)
                bmp.SetPixel(p, 1, Color.Red)
                bmp.Save(Path.Combine(img, "P" & p & ".tif"), ImageFormat.Tiff)
            End Using
        Next
        ' Messages shown during packaging are answered into a throwaway list and never asserted.
        Using form As New frmDetailScreen(), answering As IDisposable = User(New List(Of String))
            form.Show()
            ' Menu 3 and then submenu 3_1 open the packaging screen. rbDesYes turns encryption on,
            ' and txtCert names the certificate the package is encrypted to.
            Click(Find(Of Label)(form, "lblMenu3"))
            Click(Find(Of Label)(form, "lblSubMenu3_1"))
            Find(Of TextBox)(form, "txtOrgNo").Text = "A12345678"
            Find(Of TextBox)(form, "txtOrgName").Text = "測試機關"
            Find(Of RadioButton)(form, "rbDesYes").Checked = True
            Find(Of TextBox)(form, "txtCert").Text = receiverCert
            Find(Of TextBox)(form, "txtMetaDataCasePath").Text = Path.Combine(dir, "case.xml")
            Find(Of TextBox)(form, "txtMetaDataDocPath").Text = Path.Combine(dir, "doc.xml")
            Find(Of TextBox)(form, "txtDigitFilePath").Text = Path.Combine(dir, "img")
            Find(Of TextBox)(form, "txtEnvelopOutputPath").Text = Path.Combine(dir, "out")
            Find(Of TextBox)(form, "txtLogPath").Text = dir
            ' 測試程式帶參數執行時，程式把它們當成自己的命令列，封裝的 PIN 碼便取自命令列模式 3 設定的 password
            GetType(frmDetailScreen).GetField("password", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, "0000")
            Click(Find(Of Button)(form, "btnStartEnvelop"))
        End Using
        ' Single fails unless packaging wrote exactly one MEDIA_ENVE.XML somewhere under out.
        Return Directory.GetFiles(Path.Combine(dir, "out"), "MEDIA_ENVE.XML", SearchOption.AllDirectories).Single()
    End Function

    ''' <summary>如重新啟動程式的使用者：工具箱中填入媒體封裝檔與存放路徑後按「開始解密」</summary>
    Private Shared Sub Decrypt(media As String, dest As String, seen As List(Of String), Optional pinAsked As List(Of Boolean) = Nothing)
        ' Each call builds a fresh form, so nothing held by the packaging form carries over into
        ' decryption.
        Using form As New frmDetailScreen(), answering As IDisposable = User(seen, pinAsked)
            form.Show()
            Click(Find(Of Label)(form, "lblMenu4"))
            Find(Of TextBox)(form, "txtMediaPath").Text = media
            Find(Of TextBox)(form, "txtDecPath").Text = dest
            Click(Find(Of Button)(form, "btnDec"))
        End Using
    End Sub

    <Fact>
    Public Sub J9_PackageEncryptedForTheCardDecryptsToTheOriginalFiles()
        Dim dir As String = NewTempDir()
        ' The package is encrypted to the card's own encryption certificate, so the card's private
        ' key should open it.
        Dim media As String = PackageFor(dir, Path.Combine(CardFolder.Value, "card_enc.cer"))
        Dim dest As String = NewTempDir()
        Dim seen As New List(Of String), pinAsked As New List(Of Boolean)

        Decrypt(media, dest, seen, pinAsked)

        Assert.NotEmpty(pinAsked)
        Assert.Equal({"解密成功"}, seen)
        ' 卷資料夾連同其下的目錄結構，每個檔案都在存放路徑下
        Dim volume As String = Path.GetDirectoryName(media)
        ' The decrypted volume must appear under dest with the same folder name as the volume
        ' holding MEDIA_ENVE.XML. Each root prefix is stripped and the relative paths are sorted
        ' before comparing. For example, volume\X\P1.TIF and outVolume\X\P1.TIF both become
        ' \X\P1.TIF.
        Dim outVolume As String = Path.Combine(dest, Path.GetFileName(volume))
        Assert.Equal(Directory.GetFiles(volume, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(volume.Length)).OrderBy(Function(f) f),
                     Directory.GetFiles(outVolume, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(outVolume.Length)).OrderBy(Function(f) f))
        For Each tif As String In Directory.GetFiles(outVolume, "*.TIF", SearchOption.AllDirectories)
            ' Each decrypted TIF is mapped back by base name to P1.tif or P2.tif in the source
            ' image folder and compared byte for byte.
            Assert.Equal(File.ReadAllBytes(Path.Combine(dir, "img", "1040000011", Path.GetFileNameWithoutExtension(tif) & ".tif")), File.ReadAllBytes(tif))
        Next
        For Each xml As String In Directory.GetFiles(outVolume, "*.XML", SearchOption.AllDirectories)
            ' Each decrypted XML must load as well-formed XML. A Nothing XmlResolver stops the
            ' loader from resolving external DTDs or entities.
            Call New XmlDocument With {.XmlResolver = Nothing}.Load(xml)
        Next
    End Sub

    <Fact>
    Public Sub EmptyPathsAndPackageForAnotherReceiverAreRefusedWithoutAskingThePin()
        ' 受移轉機關憑證：私鑰只在此處的暫時金鑰中，不在使用者的憑證存放區
        Dim key As New RSACryptoServiceProvider(2048) With {.PersistKeyInCsp = False}
        ' The certificate is self-signed, since issuer equals subject and it is signed with its
        ' own key. The card holds no matching private key, so decrypting this package must stop at
        ' key lookup.
        Dim b As New Mono.Security.X509.X509CertificateBuilder(3) With {.SerialNumber = {1, 2, 3}, .SubjectName = "CN=Other Receiver", .IssuerName = "CN=Other Receiver",
            .NotBefore = Date.Now.AddDays(-1), .NotAfter = Date.Now.AddYears(1), .SubjectPublicKey = key, .Hash = "SHA256"}
        Dim dir As String = NewTempDir()
        Dim cer As String = Path.Combine(dir, "other.cer")
        File.WriteAllBytes(cer, b.Sign(key))
        Dim media As String = PackageFor(dir, cer)
        Dim dest As String = NewTempDir()
        Dim seen As New List(Of String), pinAsked As New List(Of Boolean)

        ' The three calls share the same lists: first an empty media path, then an empty
        ' destination, then the foreign package. Each call is expected to add exactly one message,
        ' in this order.
        Decrypt("", dest, seen, pinAsked)
        Decrypt(media, "", seen, pinAsked)
        Decrypt(media, dest, seen, pinAsked)

        Assert.Equal({"路徑不可為空白", "路徑不可為空白", "解密失敗，找不到對應私鑰憑證"}, seen)
        ' None of the refusals may reach the PIN prompt, and the destination must stay empty.
        Assert.Empty(pinAsked)
        Assert.Empty(Directory.GetFileSystemEntries(dest))
    End Sub

    <Fact>
    Public Sub MediaFileThatIsNotXmlShowsDecryptionFailure()
        Dim bad As String = Path.Combine(NewTempDir(), "MEDIA_ENVE.XML")
        File.WriteAllText(bad, "not xml")
        Dim seen As New List(Of String)

        Decrypt(bad, NewTempDir(), seen)

        ' Only the failure prefix is asserted. Assert.Single also requires that exactly one
        ' message was shown.
        Assert.StartsWith("解密失敗：", Assert.Single(seen))
    End Sub
End Class
