Imports System.IO
Imports Com.Fennono.DigitalFilesToolKits.Entity

Public Class XMLFileTests
    <Fact>
    Public Sub MalformedFileIsFlaggedAsNotValidXml()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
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
        dt.Rows.Add(" 3")
        Dim xp As New XMLFileProcess()
        Assert.Contains("<函類別 代碼=""3""/>", xp.GenrateAtt7XML(dt.DefaultView(0), dt.Columns, "案件"))

        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Try
            xp.GenrateAtt4XML_99(Nothing, dt.Rows(0), Nothing, dt.Columns, Nothing, path)
            Dim doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
            doc.Load(path)
            Assert.Equal("3", doc.SelectSingleNode("//函類別/@代碼").Value)
        Finally
            File.Delete(path)
        End Try
    End Sub
End Class
