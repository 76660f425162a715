''' <summary>
''' 文書本文檔(DI/DM/CO)檢測：依文件的DOCTYPE所指DTD(在DTD資料夾內)驗證
''' </summary>
Public Class DIChecker

    ''' <summary>
    ''' 檢測結果。Errs 為無法載入(非合法XML、找不到DTD等)的訊息，此時 Document 為 Nothing；
    ''' SchemaErrs 為DTD驗證錯誤；OrigDocument 為保留空白載入的原文件，行號與驗證錯誤相符。
    ''' </summary>
    Public Class DICheckResult
        Public Errs As New List(Of String)
        Public SchemaErrs As New List(Of Xml.Schema.XmlSchemaException)
        Public Document As Xml.XmlDocument
        Public OrigDocument As Xml.XmlDocument
    End Class

    Public Sub New()

    End Sub

    Public Function checkDI(ByVal path As String) As DICheckResult
        Dim result As New DICheckResult

        ' This first load keeps whitespace and has no resolver, so the DOCTYPE's DTD is not
        ' fetched. It only tests that the file is well-formed XML, and a failure returns with
        ' Document left Nothing.
        result.OrigDocument = New Xml.XmlDocument
        result.OrigDocument.PreserveWhitespace = True
        result.OrigDocument.XmlResolver = Nothing
        Try
            result.OrigDocument.Load(path)
        Catch ex As Exception
            result.Errs.Add(ex.Message)
            Return result
        End Try

        Dim xrs As New Xml.XmlReaderSettings
        ' The second read resolves the DTD from AppSettings.DTDPath and validates against it.
        ' Validation problems go to the handler instead of being thrown, so loading continues past
        ' them.
        xrs.XmlResolver = New myXmlResolver(AppSettings.DTDPath)
        xrs.DtdProcessing = Xml.DtdProcessing.Parse
        xrs.ValidationType = Xml.ValidationType.DTD
        AddHandler xrs.ValidationEventHandler, Sub(sender As Object, e As Xml.Schema.ValidationEventArgs)
                                                   result.SchemaErrs.Add(e.Exception)
                                               End Sub

        Dim doc As New Xml.XmlDocument
        doc.PreserveWhitespace = True
        Dim xr As Xml.XmlReader = Nothing
        Try
            xr = Xml.XmlReader.Create(path, xrs)
            doc.Load(xr)
            result.Document = doc
        Catch ex As Exception
            result.Errs.Add(ex.Message)
        Finally
            If xr IsNot Nothing Then
                xr.Close()
            End If
        End Try
        Return result
    End Function
End Class
