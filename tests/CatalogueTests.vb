Imports System.IO
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits

''' <summary>
''' 封裝作業 → 批次加入附註項、批次修改分類號：附件七檔案目錄與附件八分類表經 DTD 資料夾載入，
''' 改好另存新檔
''' </summary>
Public Class CatalogueTests
    ' 附件七案卷目錄，DOCTYPE 與 CreateAtt7XMLFile 所寫相同
    Private Const FolderCatalogue As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
        "<!DOCTYPE ROWSET SYSTEM ""附件七.DTD""[<!ENTITY  % 基本標籤  SYSTEM ""94_檔案基本標籤.ent"" ><!ENTITY  % 交換用標籤  SYSTEM ""94_檔案交換用標籤.ent"" >]>" & vbLf &
        "<ROWSET><案卷><年度號>110</年度號><分類號>0101</分類號><案名>案卷一</案名><主題><其他>人事</其他></主題><保存年限>10</保存年限></案卷>" &
        "<案卷><年度號>110</年度號><分類號>0102</分類號><案名>案卷二</案名><主題><其他>總務</其他></主題></案卷></ROWSET>"

    ''' <summary>
    ''' The two 類目 carry the same 分類號 values as the catalogue's two 案卷, 0101 and 0102.
    ''' </summary>
    Private Const ClassificationTable As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
        "<!DOCTYPE 檔案分類 SYSTEM ""附件八.DTD"">" & vbLf &
        "<檔案分類><類目><分類號>0101</分類號><類目名稱>人事</類目名稱></類目><類目><分類號>0102</分類號><類目名稱>總務</類目名稱></類目></檔案分類>"

    Private Shared Function Load(path As String) As XmlDocument
        ' A Nothing XmlResolver stops the DOCTYPE's external DTD and entity files from being
        ' fetched, so loading does not depend on them being present.
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        doc.Load(path)
        Return doc
    End Function

    ''' <summary>各案卷 主題 之後相連的 附註 內容，每個案卷以 "|" 結尾</summary>
    Private Shared Function AfterSubject(doc As XmlDocument) As List(Of String)
        ' Only 附註 nodes that follow 主題 directly are collected; the walk stops at the first sibling
        ' with another name. The "|" closes each folder's group, so one flat list keeps the
        ' per-folder order.
        Dim result As New List(Of String)
        For Each subject As XmlNode In doc.SelectNodes("//案卷/主題")
            Dim n = subject.NextSibling
            While n IsNot Nothing AndAlso n.Name = "附註"
                result.Add(n.InnerText)
                n = n.NextSibling
            End While
            result.Add("|")
        Next
        Return result
    End Function

    Private Shared Sub AddNote(form As frmDetailScreen, kind As Integer, content As String)
        ' kind is the CboNoteType index. The tests show index 0 gives the prefix G_ and index 1
        ' gives F_.
        Find(Of ComboBox)(form, "CboNoteType").SelectedIndex = kind
        Find(Of TextBox)(form, "txtNoteContent").Text = content
        Click(Find(Of Button)(form, "BtnAddNote"))
    End Sub

    ''' <summary>開啟批次修改分類號，填好兩個來源、兩個存檔路徑與附加內容，按修改分類號；table 為 Nothing 時分類表不存在</summary>
    Private Shared Function ChangeCatNo(form As frmDetailScreen, dir As String, toAdd As String, Optional suffix As Boolean = False, Optional table As String = ClassificationTable) As List(Of String)
        Click(Find(Of Label)(form, "lblMenu3"))
        Click(Find(Of Label)(form, "lblSubMenu3_3"))
        File.WriteAllText(Path.Combine(dir, "folder.xml"), FolderCatalogue)
        ' With table Nothing, class.xml is not written, but its path is still entered below, so
        ' the change runs against a file that does not exist.
        If table IsNot Nothing Then File.WriteAllText(Path.Combine(dir, "class.xml"), table)
        Find(Of TextBox)(form, "txtCatAtt7SourcePath").Text = Path.Combine(dir, "folder.xml")
        Find(Of TextBox)(form, "txtCatAtt8SourcePath").Text = Path.Combine(dir, "class.xml")
        If suffix Then
            ' Index 1 switches the added text to a suffix. Otherwise the combo keeps its default,
            ' which gives a prefix.
            Find(Of ComboBox)(form, "CboCatFix").SelectedIndex = 1
        End If
        Find(Of TextBox)(form, "TxtCatNoToAdd").Text = toAdd
        Find(Of TextBox)(form, "txtCatAtt7SavePath").Text = Path.Combine(dir, "folder_new.xml")
        Find(Of TextBox)(form, "txtCatAtt8SavePath").Text = Path.Combine(dir, "class_new.xml")
        ' The click runs inside Answering, and the message texts it collects are returned to the
        ' caller.
        Return Answering(Sub() Click(Find(Of Button)(form, "btnCatChangeCatNo")))
    End Function

    Private Shared Function CatNos(path As String) As String()
        ' Every 分類號 in the file is returned in document order, whether it sits in a 案卷 or a 類目.
        Return Load(path).SelectNodes("//分類號").Cast(Of XmlNode)().Select(Function(n) n.InnerText).ToArray()
    End Function

    <Fact>
    Public Sub NoteIsAddedAfterEachFolderSubjectAndSaved()
        Dim dir As String = NewTempDir()
        File.WriteAllText(Path.Combine(dir, "folder.xml"), FolderCatalogue)
        Using form As New frmDetailScreen()
            form.Show()
            Click(Find(Of Label)(form, "lblMenu3"))
            Click(Find(Of Label)(form, "lblSubMenu3_2"))
            Find(Of TextBox)(form, "txtAtt7SourcePath").Text = Path.Combine(dir, "folder.xml")
            Find(Of TextBox)(form, "txtNoteContent").Text = "徵集數量：100"
            Click(Find(Of Button)(form, "BtnAddNote"))
            Find(Of TextBox)(form, "txtAtt7SavePath").Text = Path.Combine(dir, "new.xml")

            Assert.Equal({"批次加入附註項完成"}, Answering(Sub() Click(Find(Of Button)(form, "BtnStartAddNote"))))
        End Using
        ' One note of the default kind is saved with the prefix G_ directly after the 主題 of both
        ' 案卷.
        Assert.Equal({"G_徵集數量：100", "|", "G_徵集數量：100", "|"}, AfterSubject(Load(Path.Combine(dir, "new.xml"))))
    End Sub

    <Fact>
    Public Sub NoteKindsGiveTheirPrefixInTableOrder()
        Dim dir As String = NewTempDir()
        File.WriteAllText(Path.Combine(dir, "folder.xml"), FolderCatalogue)
        Using form As New frmDetailScreen()
            form.Show()
            Click(Find(Of Label)(form, "lblMenu3"))
            Click(Find(Of Label)(form, "lblSubMenu3_2"))
            Find(Of TextBox)(form, "txtAtt7SourcePath").Text = Path.Combine(dir, "folder.xml")
            AddNote(form, 1, "移自舊館")
            AddNote(form, 0, "徵集數量：100")
            Find(Of TextBox)(form, "txtAtt7SavePath").Text = Path.Combine(dir, "new.xml")
            Answering(Sub() Click(Find(Of Button)(form, "BtnStartAddNote")))
        End Using
        ' Notes added as kind 1 then kind 0 are written F_ before G_, and the same pair is
        ' repeated after each folder's 主題.
        Assert.Equal({"F_移自舊館", "G_徵集數量：100", "|", "F_移自舊館", "G_徵集數量：100", "|"}, AfterSubject(Load(Path.Combine(dir, "new.xml"))))
    End Sub

    <Fact>
    Public Sub PrefixIsAddedToEveryCatNoOfCatalogueAndTable()
        Dim dir As String = NewTempDir()
        Using form As New frmDetailScreen()
            form.Show()
            Assert.Equal({"批次加入分類號完成"}, ChangeCatNo(form, dir, "A-"))
            ' LblExample previews the chosen placement of the added text around 原分類號.
            Assert.Equal("A-原分類號", Find(Of Label)(form, "LblExample").Text)
        End Using
        ' The prefix must reach both the catalogue and the classification table, in the order the
        ' codes appear.
        Assert.Equal({"A-0101", "A-0102"}, CatNos(Path.Combine(dir, "folder_new.xml")))
        Assert.Equal({"A-0101", "A-0102"}, CatNos(Path.Combine(dir, "class_new.xml")))
    End Sub

    <Fact>
    Public Sub SuffixIsAddedWhenChosen()
        Dim dir As String = NewTempDir()
        Using form As New frmDetailScreen()
            form.Show()
            ChangeCatNo(form, dir, "-9", suffix:=True)
            Assert.Equal("原分類號-9", Find(Of Label)(form, "LblExample").Text)
        End Using
        Assert.Equal({"0101-9", "0102-9"}, CatNos(Path.Combine(dir, "folder_new.xml")))
        Assert.Equal({"0101-9", "0102-9"}, CatNos(Path.Combine(dir, "class_new.xml")))
    End Sub

    <Fact>
    Public Sub MissingTableOrTableWithoutCatNosIsRefusedAndNoCatalogueIsSaved()
        Dim dir As String = NewTempDir()
        Using form As New frmDetailScreen()
            form.Show()
            ' 分類表不存在
            Assert.Single(ChangeCatNo(form, dir, "A-", table:=Nothing))
            Assert.False(File.Exists(Path.Combine(dir, "folder_new.xml")))
            ' This second run reopens the screen and rewrites folder.xml. A table that loads but
            ' has no 分類號 gives this message, and again nothing is saved.
            Assert.Equal({"分類號節點，請確定輸入的XML是正確的分類表"}, ChangeCatNo(form, dir, "A-", table:="<檔案分類></檔案分類>"))
            Assert.False(File.Exists(Path.Combine(dir, "folder_new.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub EmptySourcePathsGiveTheWarnings()
        Using form As New frmDetailScreen()
            form.Show()
            Click(Find(Of Label)(form, "lblMenu3"))
            Click(Find(Of Label)(form, "lblSubMenu3_2"))
            Assert.Equal({"請輸入檔案來源路徑"}, Answering(Sub() Click(Find(Of Button)(form, "BtnStartAddNote"))))
            Click(Find(Of Label)(form, "lblSubMenu3_3"))
            ' Each screen checks its own empty source path before doing anything else.
            Assert.Equal({"請輸入來源檔案目錄路徑"}, Answering(Sub() Click(Find(Of Button)(form, "btnCatChangeCatNo"))))
        End Using
    End Sub
End Class
