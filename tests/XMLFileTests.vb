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
End Class
