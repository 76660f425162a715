Imports System.IO
Imports Com.Fennono.DigitalFilesToolKits
Imports Com.Fennono.DigitalFilesToolKits.Entity

''' <summary>
''' These tests check XMLFile's validation flags and the XML text that XMLFileProcess builds from
''' DataTable rows.
''' </summary>
Public Class XMLFileTests
    <Fact>
    Public Sub MalformedFileIsFlaggedAsNotValidXml()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' The element is never closed, so parsing fails; the assertion masks the single flag out
        ' of the combined result.
        File.WriteAllText(path, "<電子封裝檔><未結束>")
        Try
            Dim xf As New XMLFile(path, False, False)
            Assert.True((xf.xMLFile驗證結果 And EnumModule.XMLFile驗證結果.不合法的XML) = EnumModule.XMLFile驗證結果.不合法的XML)
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>文別第一字空白、第二字為數字：函類別的代碼是第二字(目錄片段與封裝時寫出的詮釋資料檔)</summary>
    <Fact>
    Public Sub BlankCategoryWithASubcategoryGivesTheSubcategoryCode()
        Dim dt As New DataTable
        dt.Columns.Add("文別")
        ' The first character is a space and the second is "3", so the expected 代碼 is "3".
        dt.Rows.Add(" 3")
        Dim xp As New XMLFileProcess()
        Assert.Contains("<函類別 代碼=""3""/>", xp.GenrateAtt7XML(dt.DefaultView(0), dt.Columns, "案件"))

        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Try
            xp.GenrateAtt4XML_99(Nothing, dt.Rows(0), Nothing, dt.Columns, Nothing, path)
            ' With XmlResolver set to Nothing, loading the file does not try to fetch any external
            ' DTD the output may reference.
            Dim doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
            doc.Load(path)
            Assert.Equal("3", doc.SelectSingleNode("//函類別/@代碼").Value)
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>欄位值含 &amp; 與角括號：組成的詮釋資料與目錄片段仍是合式的 XML</summary>
    <Fact>
    Public Sub FieldValuesWithMarkupCharactersAreEscaped()
        Dim dt As New DataTable
        dt.Columns.Add("案由")
        dt.Columns.Add("數量")
        ' "&", "<" and ">" would break the XML if written unescaped; LoadXml below succeeds only
        ' if they were escaped, and InnerText must then give back the original text.
        dt.Rows.Add("A&B <C>", "2<3")
        Dim xp As New XMLFileProcess()
        Dim doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
        doc.LoadXml(xp.GenrateAtt4XML(Nothing, dt.Rows(0), Nothing, dt.Columns, Nothing))
        Assert.Equal("A&B <C>", doc.SelectSingleNode("//案件/案由").InnerText)
        ' GenrateAtt7XML returns a fragment, so it is wrapped in a ROWSET root before parsing.
        doc.LoadXml("<ROWSET>" & xp.GenrateAtt7XML(dt.DefaultView(0), dt.Columns, "案件") & "</ROWSET>")
        Assert.Equal("2<3", doc.SelectSingleNode("//案件/數量").InnerText)
    End Sub

    ''' <summary>媒體封裝檔的參照路徑最後一段含等號：檔名有問題，不是不合法的 XML</summary>
    <Fact>
    Public Sub MediaReferenceWhoseFileNameHasAnEqualsSignIsANameError()
        Using form As New frmDetailScreen()
            form.Show()
            Dim dir As String = NewTempDir()
            Dim path As String = IO.Path.Combine(dir, "MEDIA_ENVE.XML")
            File.WriteAllText(path, "<?xml version=""1.0"" encoding=""utf-8""?><!DOCTYPE 媒體封裝檔 SYSTEM ""104_ermedia_utf8.dtd"">" &
                "<媒體封裝檔><Signature><SignedInfo><Reference URI=""0000000000\105\a=b.xml""/></SignedInfo></Signature></媒體封裝檔>")
            Dim xf As New XMLFile(path, False, False)
            ' A mask result of 0 means the malformed-XML flag is clear, and the reference path
            ' must appear among 檔名錯誤集合.
            Assert.Equal(0, xf.xMLFile驗證結果 And EnumModule.XMLFile驗證結果.不合法的XML)
            Assert.Contains("0000000000\105\a=b.xml", xf.檔名錯誤集合.Cast(Of String))
        End Using
    End Sub

    ''' <summary>自訂 DTD 本身有誤：以自訂 DTD 重驗時記為其他錯誤，不中斷檢測</summary>
    <Fact>
    Public Sub CustomDtdThatCannotBeParsedIsAnOtherError()
        Using form As New frmDetailScreen()
            form.Show()
            Dim dir As String = NewTempDir()
            ' The declaration stops after "(", so this DTD cannot be parsed; the document below
            ' contains an element it never declares.
            File.WriteAllText(IO.Path.Combine(dir, "104_ermeta_utf8.dtd"), "<!ELEMENT ROWSET (")
            Dim path As String = IO.Path.Combine(NewTempDir(), "meta.xml")
            File.WriteAllText(path, "<?xml version=""1.0"" encoding=""utf-8""?><!DOCTYPE ROWSET SYSTEM ""104_ermeta_utf8.dtd""><ROWSET><未宣告/></ROWSET>")
            ' CustomDTDPath is shared application state, so it is cleared in Finally to keep later
            ' tests from using the broken DTD.
            AppSettings.CustomDTDPath = dir
            Try
                Dim xf As New XMLFile(path, False, False)
                Assert.Equal(EnumModule.XMLFile驗證結果.其他錯誤, xf.xMLFile驗證結果 And EnumModule.XMLFile驗證結果.其他錯誤)
            Finally
                AppSettings.CustomDTDPath = ""
            End Try
        End Using
    End Sub
End Class
