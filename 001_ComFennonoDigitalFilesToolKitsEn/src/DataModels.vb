Imports System.Security
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Linq
Imports System.Reflection
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Collections.ObjectModel

Public Module EnumModule
    ''' <summary>
    ''' Plain value holder for three string fields. Being a Structure, it is copied on assignment,
    ''' so changing a copy leaves the original untouched.
    ''' </summary>
    Public Structure DocInfo
        Public 年度號 As String
        Public 分類號 As String
        Public 案次號 As String
    End Structure
    ''' <summary>
    ''' Explicit integer values 0 to 6 keep each mode's number fixed wherever the mode is stored or
    ''' compared as an integer.
    ''' </summary>
    Public Enum CardMode As Integer
        SERVER_HSM = 0 'in service
        SERVER_CERTSTORE = 1
        CLIENT_GCA = 2 ' GCA from smart card
        CLIENT_MOICA = 3 ' MOICA from smart card
        CLIENT_TEMP = 4 ' Temp from smart card
        CLIENT_CERTSTORE = 5
        CLIENT_JOB = 6 'Server CERTSTORE's cert,with have both public and privatekey
    End Enum
    ''' <summary>
    ''' No explicit values, so GCA is 0, MOICA is 1 and Temp is 2. These do not line up with
    ''' CardMode, where CLIENT_GCA is 2 and CLIENT_MOICA is 3, so moving between the two enums needs
    ''' an explicit mapping rather than an integer cast.
    ''' </summary>
    Public Enum AvailableCard As Integer
        GCA
        MOICA
        Temp
    End Enum

    ''' <summary>
    ''' 詮釋資料檔格式
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum MetaDataFileFormat
        ''' <summary>
        ''' Values start at 1, so a variable of this type left at its default of 0 holds no named
        ''' member.
        ''' </summary>
        XML = 1
        CSV = 2
    End Enum

    ''' <summary>
    ''' XMLFile.txt 之類型
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum MetaDataDTDFormat
        ''' <summary>
        ''' Like MetaDataFileFormat, numbering starts at 1, so 0 means no type has been chosen.
        ''' </summary>
        Att4 = 1
        Att7_in_1 = 2
        Att7_Separate = 3
        Att3 = 4
    End Enum

    ''' <summary>
    ''' XML檔案驗證結果
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()>
    Public Enum XMLFile驗證結果
        無錯誤 = 0
        格式錯誤 = 1
        資料錯誤 = 2
        簽章錯誤 = 4
        時戳錯誤 = 8
        憑證錯誤 = 16
        文件型別未指定 = 32
        外部檔案雜湊值錯誤 = 64
        外部檔案遺失 = 128
        外部檔案不符規定 = 256
        其他錯誤 = 512
        不合法的XML = 1024
        不是封裝檔 = 2048
        尚未驗證 = 4096
        無法驗證 = 8192
        編碼錯誤 = 16384
        檔案路徑錯誤 = 32768
        文書本文檔錯誤 = 65536
        解壓縮失敗 = 131072
    End Enum

    ''' <summary>
    ''' 數位檔案與資料夾的對應規則
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DigitFileFolderMappingRule
        ''' <summary>
        ''' Members start at 1, so the default value 0 matches no rule.
        ''' </summary>
        FollowDocNo = 1
        FollowFileNo = 2
        FollowUserDefined = 3
    End Enum

    ''' <summary>
    ''' Implicit values are 0 for EnveElecFile and 1 for EnveElecPhoto.
    ''' </summary>
    Public Enum EnumEnveFormatType
        EnveElecFile '電子檔案
        EnveElecPhoto '電子相片
    End Enum
    ''' <summary>
    ''' The first two members share names and values (0 and 1) with EnumEnveFormatType. EnveMedia is
    ''' 2 and EnveTransfer is 3.
    ''' </summary>
    Public Enum EnumEnveFileType
        EnveElecFile '電子檔案
        EnveElecPhoto '電子相片
        EnveMedia '媒體
        EnveTransfer '交換檔案
    End Enum

    '已開立、待人員簽入、簽入完成
    Public Enum EnumEnveStatus
        ''' <summary>
        ''' Implicit values run 0 to 3 in declaration order, ending with PreparingUpLoad as 3.
        ''' </summary>
        ENVE_WAITADD
        ENVE_WAITSIGN
        ENVE_FULL
        PreparingUpLoad
    End Enum

    'Err Info
    Public Enum ErrName
        ''' <summary>
        ''' No member has an explicit value, so each number comes from its position. Inserting a
        ''' member in the middle renumbers every member after it.
        ''' </summary>
        UnAllowEmpty  '(必輸入<xxx>)
        InFormatErr1  '(<xxx>輸入資料格式錯誤)/(填表日期 輸入資料格式不合)
        InFormatErr2  '(<xxx>輸入資料長度錯誤)
        InFormatErr3  '(<xxx>:起始時間 不可大於 <xxx>:結束時間)
        TimeOut1  '((尚未到<yyyy/mm/dd>)....   
        TimeOut2  '    (已過期(<yyyy/mm/dd>)=>(尚未到"来函日期-來函文號")...
        ' (已過期(<yyyy/mm/dd>)=>(過了"来函日期-來函文號")...
        CodeErr   ' <XXX> Code輸入有誤
        CustErr   ' <xxx>
        NoData   ' <xxx>查無資料
        NoExecPriv  '無使用權限
        ReadNoCtrlErr   '(唯讀元件出現於空白模式)"
        CustMsg   ' <xxx> ..對應輸入欄位的輸入訊息
        PostOk   ' 資料<傳送...> 成功 
        IsCancel   '是否要取消執行？
        IsDelete   '是否確定刪除<\xxx>？
        KeyExist   '鍵值已存在，新增失敗。
        DelFault1   '無法刪除<xxx>!  
        DelOk   ' <xxx>資料刪除成功。
        PrintOk1   '報表列印成功，請至預設位置查看!!
        StatisOk   '統計完畢。
        CodeInUsed   'Code已使用
        遺失外部檔案
        簽章資料未正確
        文書資料未正確
        外部檔案資料未正確
        雜湊值資料未正確
        雜湊值資料未計算
        XML值未ENCODING
        驗章失敗
        時間戳得TOKEN資料不正確
        系統無此功能

    End Enum

    '檢測項目
    <Flags()>
    Public Enum XMLVerifyItems
        格式錯誤 = 1
        違反保存原則 = 2
        簽章錯誤 = 4
        文件型別未設定 = 32
        檔案雜湊錯誤 = 64
        遺失外部檔案 = 128
        檔案格式不符 = 256
        不是XML檔 = 1024
        不是數位封裝檔XML檔 = 2048
        驗簽前解密失敗 = 8192
    End Enum

    ''' <summary>
    ''' Implicit values run from None = 0 up to Finished = 4 in declaration order.
    ''' </summary>
    Public Enum VerifyState
        None
        Step1
        Step2
        Step3
        Finished
    End Enum
End Module

''' <summary>
''' Explicit values 1 to 9, so the default 0 of an unset variable matches none of them.
''' </summary>
Public Enum 封裝檔類型
    不是封裝檔 = 1
    公文檔案管理傳輸格式 = 2
    電子檔案封裝檔 = 3
    電子檔案詮釋資料格式 = 4
    電子媒體封裝檔格式 = 5
    移轉交電子媒體封裝檔格式 = 6
    檔案目錄彙送格式 = 7
    分類表彙送格式 = 8
    無法判斷 = 9
End Enum

#Region " X509憑證 "
''' <summary>
''' Groups the result and certificate-type enumerations used for certificate revocation checks,
''' together with the CRL and OCSP query entry points.
''' </summary>
Public Class CertUtil
    ''' <summary>
    ''' 查詢失敗 is set to -1 and the rest follow implicitly: 未廢止 = 0, 已廢止 = 1, 無此憑證 = 2, 無 = 3.
    ''' </summary>
    Public Enum OCSP查詢結果 As Short
        查詢失敗 = -1
        未廢止
        已廢止
        無此憑證
        無
    End Enum
    ''' <summary>
    ''' Same pattern as the OCSP enum, with 查詢失敗 = -1, 未廢止 = 0 and 已廢止 = 1.
    ''' </summary>
    Public Enum CRL查詢結果 As Short
        查詢失敗 = -1
        未廢止
        已廢止
    End Enum

    'cards/gca/MOICA/MOEA/XCA()
    Public Enum 憑證類型 As Short
        ''' <summary>
        ''' ANY is 0, so a 憑證類型 variable that was never assigned reads as ANY.
        ''' </summary>
        [ANY] = 0
        GCA = 1
        MOICA = 2
        MOEACA = 3
        XCA = 4
    End Enum

    Public Shared Function CRL查詢(certFile As String) As CertUtil.CRL查詢結果
        Return CertUtil.CRL查詢結果.查詢失敗 '未實作
    End Function

    Public Function OCSP查詢(cer As System.Security.Cryptography.X509Certificates.X509Certificate) As CertUtil.OCSP查詢結果
        Return CertUtil.OCSP查詢結果.查詢失敗 '未實作
    End Function
End Class

#End Region

''' <summary>
''' Parses a file with XmlReader under a caller-chosen ValidationType and gathers every message.
''' Call Validate first, then read Success and GetErrorMsg, which report on the most recent call
''' only.
''' </summary>
Public Class XmlValidator
    ''' <summary>
    ''' Starts True, so Success reports True before Validate has ever run.
    ''' </summary>
    Private m_success As Boolean = True
    ''' <summary>
    ''' Receives messages both from the validation callback and from the exception handler in
    ''' Validate.
    ''' </summary>
    Private ErrorAl As New ArrayList
    Public ReadOnly Property Success() As Boolean
        Get
            Return m_success
        End Get
    End Property

    Public Sub Validate(ByVal filename As String, ByVal vt As ValidationType)
        Try
            Dim settings As New XmlReaderSettings()
            ' Lets the reader process a document's DTD. This is needed when vt is
            ' ValidationType.DTD, because with ProhibitDtd set to True the reader throws as soon
            ' as it meets a DTD.
            settings.ProhibitDtd = False
            settings.ValidationType = vt
            ' With a handler attached, validation problems are reported through ValidationCallBack
            ' instead of being thrown, so reading continues and several errors can be collected in
            ' one pass.
            AddHandler settings.ValidationEventHandler, AddressOf ValidationCallBack
            ' Resetting the list and the flag here keeps results from an earlier file out of this
            ' run.
            ErrorAl.Clear()
            m_success = True
            ' The empty loop below exists only to read to the end, because validation happens as
            ' each node is read.
            Dim reader As XmlReader = XmlReader.Create(filename, settings)
            'Read the XML.
            Do While reader.Read()

            Loop
        Catch ex As Exception

            ' Every exception's message is recorded, but Success is cleared only when the
            ' exception is an XmlException, meaning the XML was not well formed.
            ErrorAl.Add("Validation Error:" & ex.Message)
            If TypeOf ex Is XmlException Then m_success = False
        End Try
    End Sub

    ''' <summary>
    ''' Appends each event's message and marks the run as failed, without looking at e.Severity.
    ''' </summary>
    Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As ValidationEventArgs)
        ErrorAl.Add("Validation Error:" & e.Message)
        m_success = False
    End Sub
    ''' <summary>
    ''' Puts vbNewLine after every message, including the last. Two errors give "Validation Error:a"
    ''' &amp; vbNewLine &amp; "Validation Error:b" &amp; vbNewLine, and an empty list gives "".
    ''' </summary>
    Public Function GetErrorMsg() As String
        Dim str As String = ""
        For Each tmps As String In ErrorAl
            str = str + tmps + vbNewLine
        Next
        Return str
    End Function
End Class

''' <summary>
''' A display-tree model bound to one XMLFile. Children go into DataNodes, and makeTree turns the
''' whole subtree into WinForms TreeNodes.
''' </summary>
Public Class DataNode
    ''' <summary>
    ''' Back reference to the owning file. makeTreeNode uses its filePath to build attachment paths.
    ''' </summary>
    Private _xMLFile As XMLFile
    Private _Text As String
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
        End Set
    End Property
    Public Sub New(Text As String, xMLFile As XMLFile)
        _Text = Text
        _xMLFile = xMLFile
        ' Created here so DataNodes is never Nothing. The property returns this same list, so
        ' callers add children by adding to it directly.
        _dataNodes = New List(Of DataNode)
    End Sub
    Public ReadOnly Property xmlFile As XMLFile
        Get
            Return _xMLFile
        End Get
    End Property

    Private _dataNodes As List(Of DataNode)
    Public ReadOnly Property DataNodes As List(Of DataNode)
        Get
            Return _dataNodes
        End Get
    End Property

    '將此節點與子節點轉成 TreeView 的節點
    Public Sub makeTree(tv As TreeView)
        ' Adds a single root node that already carries the full subtree.
        tv.Nodes.Add(makeTreeNode())
    End Sub
    ''' <summary>
    ''' Picks the TreeNode class from this object's runtime type. Subclasses not tested here, such
    ''' as ImageDataNode or PageDataNode, get a plain TreeNode showing _Text. Children are converted
    ''' recursively, depth first, keeping their list order.
    ''' </summary>
    Private Function makeTreeNode() As TreeNode
        Dim tn As TreeNode
        If TypeOf Me Is FlowNodeDataNode Then
            tn = New FlowNodeTreeNode(DirectCast(Me, FlowNodeDataNode))
        ElseIf TypeOf Me Is ScanPageGroupDataNode Then
            tn = New ScanPageGroupTreeNode(DirectCast(Me, ScanPageGroupDataNode))
        ElseIf TypeOf Me Is AttachmentDataNode Then
            ' With filePath "C:\pkg" and _Text "a.pdf", the FileTreeNode receives "C:\pkg\a.pdf".
            tn = New FileTreeNode(_Text, _xMLFile.filePath & "\" & _Text)
        Else
            tn = New TreeNode(_Text)
        End If
        For Each child As DataNode In _dataNodes
            tn.Nodes.Add(child.makeTreeNode())
        Next
        Return tn
    End Function
End Class

''' <summary>
''' Ties a node to a SignNode. makeTreeNode wraps it in a FlowNodeTreeNode.
''' </summary>
Public Class FlowNodeDataNode
    Inherits DataNode
    Private _signNode As SignNode
    Public Sub New(Text As String, xMLFile As XMLFile, signNode As SignNode)
        MyBase.New(Text, xMLFile)
        _signNode = signNode
    End Sub
    Public ReadOnly Property signNode As SignNode
        Get
            Return _signNode
        End Get
    End Property
End Class
''' <summary>
''' Ties a node to a ScanPageGroupNode. makeTreeNode wraps it in a ScanPageGroupTreeNode.
''' </summary>
Public Class ScanPageGroupDataNode
    Inherits DataNode
    Private _scanPageGroupNode As ScanPageGroupNode
    Public Sub New(Text As String, xMLFile As XMLFile, scanPageGroupNode As ScanPageGroupNode)
        MyBase.New(Text, xMLFile)
        _scanPageGroupNode = scanPageGroupNode
    End Sub
    Public ReadOnly Property scanPageGroupNode As ScanPageGroupNode
        Get
            Return _scanPageGroupNode
        End Get
    End Property
End Class
''' <summary>
''' Has no state of its own. Its type alone tells makeTreeNode to build a FileTreeNode from the file
''' folder and Text.
''' </summary>
Public Class AttachmentDataNode
    Inherits DataNode
    Public Sub New(Text As String, xMLFile As XMLFile)
        MyBase.New(Text, xMLFile)
    End Sub

End Class

''' <summary>
''' Page-count state that subclass constructors fill in. Nothing outside a subclass can change it
''' after construction.
''' </summary>
Public MustInherit Class BaseImageDataNode
    Inherits DataNode
    ''' <summary>
    ''' Stays True unless a subclass finds a TIFF with more than one frame.
    ''' </summary>
    Protected _isOneFileOnePage As Boolean = True
    ''' <summary>
    ''' Stays 0 for single-frame and non-TIFF files.
    ''' </summary>
    Protected _oneFileMutiPageCount As Integer
    Protected _pageCount As Integer

    Public Sub New(Text As String, xMLFile As XMLFile)
        MyBase.New(Text, xMLFile)
    End Sub
    Public ReadOnly Property pageCount As Integer
        Get
            Return _pageCount
        End Get
    End Property
    Public ReadOnly Property isOneFileOnePage As Boolean
        Get
            Return _isOneFileOnePage
        End Get
    End Property
    Public ReadOnly Property oneFileMutiPageCount As Integer
        Get
            Return _oneFileMutiPageCount
        End Get
    End Property

    ''' <summary>
    ''' Each instance gets its own collection, created along with the object.
    ''' </summary>
    Public ReadOnly Property ErrFileCollection As stringCollection = New stringCollection()
End Class
''' <summary>
''' Finds the element whose 文件夾識別碼 equals fid and collects its page nodes. It then resolves the
''' first page's file to learn the file extension and the page count.
''' </summary>
Public Class ImageDataNode
    Inherits BaseImageDataNode
    Private _fid As String
    Private _signNode As SignNode
    Private _nlPages As XmlNodeList = Nothing

    ''' <summary>
    ''' Created per instance, so no two nodes share this collection.
    ''' </summary>
    Public 貼式物件集合 As New 貼式物件集合
    Private _fileExtension As String

    Public Sub New(Text As String, xMLFile As XMLFile, fid As String, signNode As SignNode, isAtt As Boolean)

        MyBase.New(Text, xMLFile)
        ' The first element in document order that has a matching 文件夾識別碼 attribute is used,
        ' whatever its element name.
        Dim xNode = xMLFile.xmlDocument.SelectSingleNode("//*[@文件夾識別碼=""" & fid & """]")
        ' If nothing matches, the page count stays 0 and the extension stays Nothing. Only fid and
        ' signNode get stored.
        If xNode IsNot Nothing Then
            ' 簽核文稿 takes only the 頁面 nodes under its own 頁面清單. The other names take every
            ' descendant 頁面, and 附件 also counts descendant 電子檔格式附件 elements as pages.
            Select Case xNode.Name
                Case "簽核文稿"
                    _nlPages = xNode.SelectNodes("頁面清單/頁面")
                Case "附件參照"
                    _nlPages = xNode.SelectNodes(".//頁面")
                Case "來文內容"
                    _nlPages = xNode.SelectNodes(".//頁面")
                Case "文稿"
                    _nlPages = xNode.SelectNodes(".//頁面")
                Case "附件"
                    _nlPages = xNode.SelectNodes(".//頁面 | .//電子檔格式附件")
            End Select

            ' The node count is the page count unless the file later proves to be a PDF.
            _pageCount = _nlPages.Count
            Dim xDataFileNode As XmlNode = Nothing

            ' If any 電子檔案資訊 carries a 原始檔序號 attribute, the first page's 影像檔序號 is matched against
            ' 原始檔序號; otherwise against 序號. Any failure here, such as no pages or a missing
            ' attribute, leaves xDataFileNode as Nothing.
            Try
                If (xMLFile.xmlDocument.SelectSingleNode("//電子檔案資訊[@原始檔序號]") IsNot Nothing) Then
                    xDataFileNode = xMLFile.xmlDocument.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" & _nlPages(0).Attributes("影像檔序號").Value & """]")
                Else
                    xDataFileNode = xMLFile.xmlDocument.SelectSingleNode("//電子檔案資訊[@序號=""" & _nlPages(0).Attributes("影像檔序號").Value & """]")
                End If
            Catch ex As Exception
            End Try

            Dim path = xMLFile.filePath & "\"
            ' When no file element was matched, the fallback looks the file up by the first page's
            ' own 原始檔序號 attribute.
            If xDataFileNode IsNot Nothing Then
                path = path & xDataFileNode.SelectSingleNode("檔案名稱").InnerText
            Else
                path = path & xMLFile.xmlDocument.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" & _nlPages(0).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
            End If

            Dim fi As New FileInfo(path)
            ' The extension check is case-insensitive, so ".TIF" matches and ".tiff" does not. A
            ' file with more than one frame switches the node to multi-page mode.
            If fi.Extension.ToString.ToLower.Equals(".tif") Then

                If System.IO.File.Exists(path) Then
                    ' Backslashes are swapped for the platform directory separator before the
                    ' image is opened.
                    Dim myImage = Image.FromFile(path.Replace("\"c, IO.Path.DirectorySeparatorChar))
                    Dim myGuid = myImage.FrameDimensionsList(0)
                    'Next, the FrameDimension class is created using the Guid object.
                    Dim myFrameDimension = New FrameDimension(myGuid)
                    'Next, pass the FrameDimension object to GetFrameCount to get the page count.
                    Dim numberOfPages = myImage.GetFrameCount(myFrameDimension)
                    If numberOfPages > 1 Then
                        _isOneFileOnePage = False
                        _oneFileMutiPageCount = numberOfPages
                    End If
                End If
            End If
            ' For a PDF, the page count from scanning the file replaces the page-node count.
            If fi.Extension.ToString.ToUpper = ".PDF" Then
                _pageCount = GetNoOfPagesPDF(path)
            End If

            ' Stored in upper case with its dot, for example ".PDF".
            _fileExtension = fi.Extension.ToString.ToUpper
        End If

        _fid = fid
        _signNode = signNode
    End Sub
    ''' <summary>
    ''' Reads the whole file as text and counts "/Type /Page" followed by any character other than
    ''' "s", which leaves out "/Type /Pages" tree nodes. "/Type/Page&gt;&gt;" counts and "/Type
    ''' /Pages" does not. An occurrence at the very end of the text has no following character and
    ''' so is not counted.
    ''' </summary>
    Public Function GetNoOfPagesPDF(ByVal fileName As String) As Integer

        Dim PageCount As Integer = 0

        Dim objfilestream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Dim objstreamReader As New StreamReader(objfilestream)
        Dim pdfText As String
        pdfText = objstreamReader.ReadToEnd()

        Dim objregex As Regex
        Dim matchcol As MatchCollection

        objregex = New Regex("/Type\s*/Page[^s]")
        matchcol = objregex.Matches(pdfText)
        PageCount = matchcol.Count


        Return PageCount
    End Function
    ''' <summary>
    ''' pageNumber is 1-based. The "//" XPath searches the whole document that holds the sign node,
    ''' matching the page's 影像檔序號 against 序號 only. Any failure, such as page 0, a missing node or no
    ''' sign node, returns an empty string.
    ''' </summary>
    Public Function imageFile(pageNumber As Integer) As String
        If pageNumber > _pageCount Then
            Return String.Empty
        End If
        Dim ImageName As String
        Try
            ImageName = ""
            ImageName = _signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@序號=""" & _nlPages(pageNumber - 1).Attributes("影像檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
            ' The folder and file name are joined with a backslash, for example "C:\pkg\001.tif".
            Return String.Format("{0}\{1}", xmlFile.filePath, ImageName)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Uses the same 1-based rule and bounds check as imageFile. A page without the attribute, or
    ''' an index below 1, gives an empty string through the catch.
    ''' </summary>
    Public Function 文件夾識別碼(pageNumber As Integer) As String

        If pageNumber > _pageCount Then
            Return String.Empty
        End If
        Try
            Return _nlPages(pageNumber - 1).Attributes("文件夾識別碼").Value
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public ReadOnly Property fid As String
        Get
            Return _fid
        End Get
    End Property
    Public ReadOnly Property signNode As SignNode
        Get
            Return _signNode
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing when the constructor matched no element for fid.
    ''' </summary>
    Public ReadOnly Property getFileExtension As String
        Get
            Return _fileExtension
        End Get
    End Property

End Class

''' <summary>
''' Stores the path given by the caller without touching the file system.
''' </summary>
Public Class DiDataNode
    Inherits DataNode
    Private _diPath As String
    Public Sub New(Text As String, diPath As String, xMLFile As XMLFile)
        MyBase.New(Text, xMLFile)
        _diPath = diPath
    End Sub
    Public ReadOnly Property diPath As String
        Get
            Return _diPath
        End Get
    End Property

End Class

''' <summary>
''' Stores the path given by the caller without touching the file system.
''' </summary>
Public Class FileDataNode
    Inherits DataNode
    Private _filePath As String
    Public Sub New(Text As String, filePath As String, xMLFile As XMLFile)
        MyBase.New(Text, xMLFile)
        _filePath = filePath
    End Sub
    Public ReadOnly Property filePath As String
        Get
            Return _filePath
        End Get
    End Property

End Class

''' <summary>
''' Keeps its own multi-page count instead of inheriting BaseImageDataNode, and fills it while being
''' constructed.
''' </summary>
Public Class PageDataNode
    Inherits DataNode
    Private _imagePath As String
    Protected _oneFileMutiPageCount As Integer

    Public ReadOnly Property oneFileMutiPageCount As Integer
        Get
            Return _oneFileMutiPageCount
        End Get
    End Property
    Public Sub New(Text As String, imagePath As String, xMLFile As XMLFile)
        MyBase.New(Text, xMLFile)
        _imagePath = imagePath
        Dim fi As New FileInfo(imagePath)
        If fi.Extension.ToString.ToLower.Equals(".tif") Then
            ' The Using block disposes the image, which releases the file once the frames are
            ' counted.
            Using myImage = Image.FromFile(imagePath)
                Dim myGuid = myImage.FrameDimensionsList(0)
                Dim myFrameDimension = New FrameDimension(myGuid)
                Dim numberOfPages = myImage.GetFrameCount(myFrameDimension)
                ' A single-frame TIFF or a non-TIFF file leaves the count at 0.
                If numberOfPages > 1 Then
                    _oneFileMutiPageCount = numberOfPages
                End If
            End Using
        End If
    End Sub
    Public ReadOnly Property imagePath As String
        Get
            Return _imagePath
        End Get
    End Property

End Class
''' <summary>
''' Pairs a DataTable with a second text, Text1, alongside the node's Text.
''' </summary>
Public Class CommentDataNode
    Inherits DataNode
    Private _table As DataTable
    Public Property Text1 As String
    Public Sub New(Text As String, table As DataTable, xMLFile As XMLFile, Text1 As String)
        MyBase.New(Text, xMLFile)
        _table = table
        ' Sets the auto-property's backing field directly.
        _Text1 = Text1
    End Sub
    Public ReadOnly Property table As DataTable
        Get
            Return _table
        End Get
    End Property

End Class


''' <summary>
''' Defaults to one page. For a TIFF it counts the frames, and if the file cannot be read it falls
''' back to 1.
''' </summary>
Public Class ScanImageDataNode
    Inherits BaseImageDataNode

    Public Sub New(Text As String, xMLFile As XMLFile)
        MyBase.New(Text, xMLFile)
        _pageCount = 1
        ' The parts are joined with AltDirectorySeparatorChar. A filePath of "D:\scan" and Text
        ' "p1.tif" give "D:\scan/p1.tif".
        Dim fullPath As String = xMLFile.filePath & Path.AltDirectorySeparatorChar & Text
        Dim fi As New FileInfo(fullPath)
        If fi.Extension.ToString.ToLower.Equals(".tif") Then
            Try
                _pageCount = pageNumber(fullPath)
            Catch ex As Exception
                _pageCount = 1
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Converts backslashes to the platform separator, loads the image and counts its frames.
    ''' </summary>
    Public Function pageNumber(filePath As String) As Integer
        Dim img1 As Image = Image.FromFile(filePath.Replace("\"c, Path.DirectorySeparatorChar))
        Return getPageNumber(img1)
    End Function
    ''' <summary>
    ''' Overload for an image the caller has already loaded.
    ''' </summary>
    Public Function pageNumber(image As Image) As Integer
        Return getPageNumber(image)
    End Function
    ''' <summary>
    ''' Counts frames along the image's first frame dimension, which for a multi-page TIFF is its
    ''' pages.
    ''' </summary>
    Private Function getPageNumber(image As Image) As Integer
        Dim myGuid = image.FrameDimensionsList(0)
        'Next, the FrameDimension class is created using the Guid object.
        Dim myFrameDimension = New FrameDimension(myGuid)
        'Next, pass the FrameDimension object to GetFrameCount to get the page count.
        Dim numberOfPages = image.GetFrameCount(myFrameDimension)
        Return numberOfPages
    End Function

End Class
Public Class DecodeProcess
    ''' <summary>
    ''' Loads the envelope XML and takes the encrypted key and certificate from it. It then finds
    ''' the matching certificate in the current user's store and rebuilds the envelope's folder
    ''' under decPath. Top-level files listed as a Reference are decrypted, the other top-level
    ''' files are copied, and every file in a subfolder is decrypted. The result is always a status
    ''' string, but the Load call below sits outside any Try.
    ''' </summary>
    Public Function ExeDecode(ByVal mediaFile As String, ByVal decPath As String) As String
        Dim cert As X509Certificate2 = Nothing
        Dim encDEK As Byte()
        Dim xEnve As XmlDocument = New XmlDocument()
        ' With no resolver, loading fetches no external DTDs or entities.
        xEnve.XmlResolver = Nothing
        xEnve.Load(mediaFile)


        Try

            '取得封裝檔內的密文及憑證
            Dim EncNode = xEnve.DocumentElement.SelectSingleNode("//CipherValue")
            ' "//" searches the whole document, so the first CipherValue and the first matching
            ' certificate element are the ones used.
            Dim certNode = xEnve.DocumentElement.SelectSingleNode("//EncryptedKey/KeyInfo/X509Data/X509Certificate")
            Dim enc As String = EncNode.InnerText
            encDEK = Convert.FromBase64String(enc)

            Dim b64Cert As String = certNode.InnerText
            Dim b64Obj As X509Certificate2 = New X509Certificate2(Convert.FromBase64String(b64Cert))

            '取得加密的憑證
            Dim store As New X509Store(StoreLocation.CurrentUser)
            store.Open(OpenFlags.[ReadOnly])
            For Each xcert In store.Certificates
                ' GetCertHashString is the SHA-1 thumbprint, so the store certificate must be
                ' exactly the one embedded in the envelope. The X509Store constructor used here
                ' opens the current user's "My" store.
                If xcert.GetCertHashString.Equals(b64Obj.GetCertHashString) Then
                    cert = xcert
                    Exit For
                End If
            Next
            store.Close()
        Catch ex As Exception
            Return "解密失敗，原因：" & ex.Message
        End Try

        ' Also reached when the store holds no certificate with that thumbprint.
        If cert Is Nothing Then
            Return "解密失敗，原因：找不到正確解密憑證"
        End If

        '將每一筆檔案區塊解密
        Try
            Dim myMediaFileInfo = New FileInfo(mediaFile)
            Dim myMediaFilePath As String = myMediaFileInfo.DirectoryName
            ' The output folder is named after the envelope's own folder. "D:\in\media01" gives
            ' "media01", so output goes to decPath\media01.
            Dim myMediaFilePaths() As String = myMediaFilePath.Split("\"c)
            Dim myMediaFileName As String = myMediaFilePaths(myMediaFilePaths.Count - 1)
            ' Top level only. Files in subfolders are handled by the second loop.
            Dim EncFiles = My.Computer.FileSystem.GetFiles(myMediaFilePath, FileIO.SearchOption.SearchTopLevelOnly)
            Dim EncFilePaths As New ArrayList
            Dim Siglefiles As ReadOnlyCollection(Of String)
            Dim SigleFilePaths As ArrayList
            ' Turns each Reference URI, taken relative to the envelope's folder, into a full path
            ' so it can be compared with the listed files.
            For Each EncNode As XmlNode In xEnve.DocumentElement.SelectNodes("//Reference")
                Dim EncFileInfo As New System.IO.FileInfo(myMediaFilePath & "\" & EncNode.Attributes("URI").Value)
                EncFilePaths.Add(EncFileInfo.FullName)
            Next

            For Each encp In EncFiles
                ' Matching is an exact, case-sensitive string comparison of full paths. Files not
                ' named by any Reference, including the envelope itself, are copied unchanged.
                If EncFilePaths.Contains(encp) Then
                    '-- 解密的作業 --------------
                    Dim rsa As RSACryptoServiceProvider = CType(cert.PrivateKey, RSACryptoServiceProvider)
                    ' The key is RSA-decrypted with PKCS#1 v1.5 padding (fOAEP is False) and
                    ' becomes the TripleDES key. This is redone for each file.
                    Dim deckey() As Byte = rsa.Decrypt(encDEK, False)
                    Dim MYDES As New TripleDESCryptoServiceProvider
                    MYDES.Key = deckey
                    MYDES.IV = New Byte(7) {}

                    Dim myInFileInfo = New FileInfo(encp)
                    ' Copies in chunks of up to 1000 bytes until Read returns 0.
                    Dim buf(999) As Byte
                    Dim fsIF = New FileStream(myInFileInfo.FullName, FileMode.Open)

                    Dim replacePath As String = myInFileInfo.FullName.Replace(myMediaFilePath, "")
                    Dim myOutFileInfo = New FileInfo(decPath & "\" & myMediaFileName & replacePath)
                    My.Computer.FileSystem.CreateDirectory(myOutFileInfo.DirectoryName)
                    ' Top-level output keeps only the file name: decPath\media01\name.
                    Dim fsOF = New FileStream(decPath & "\" & myMediaFileName & "\" & myInFileInfo.Name, FileMode.Create)
                    Dim cs = New CryptoStream(fsIF, MYDES.CreateDecryptor(), CryptoStreamMode.Read)
                    Dim iRead = cs.Read(buf, 0, 1000)
                    Do While iRead > 0
                        fsOF.Write(buf, 0, iRead)
                        iRead = cs.Read(buf, 0, 1000)
                    Loop

                    cs.Close()
                    fsIF.Close()
                    fsOF.Close()
                Else

                    Dim myInFileInfo = New FileInfo(encp)



                    My.Computer.FileSystem.CopyFile(encp, decPath & "\" & myMediaFileName & "\" & myInFileInfo.Name, True)

                End If
            Next

            ' Every file in any subfolder is decrypted, whether or not a Reference names it.
            Siglefiles = My.Computer.FileSystem.GetFiles(myMediaFilePath, FileIO.SearchOption.SearchAllSubDirectories)
            SigleFilePaths = New ArrayList
            For Each fpath In Siglefiles
                If Not EncFiles.Contains(fpath) Then
                    SigleFilePaths.Add(fpath)
                End If
            Next
            For Each fpath As String In SigleFilePaths
                '-- 解密的作業 --------------
                Dim rsa As RSACryptoServiceProvider = CType(cert.PrivateKey, RSACryptoServiceProvider)
                Dim deckey() As Byte = rsa.Decrypt(encDEK, False)
                Dim MYDES As New TripleDESCryptoServiceProvider
                MYDES.Key = deckey
                MYDES.IV = New Byte(7) {}

                Dim myInFileInfo = New FileInfo(fpath)
                Dim buf(999) As Byte
                Dim fsIF = New FileStream(myInFileInfo.FullName, FileMode.Open)

                ' "D:\in\media01\sub\a.bin" gives replacePath "\sub\a.bin", so the output is
                ' decPath\media01\sub\a.bin.
                Dim replacePath As String = myInFileInfo.FullName.Replace(myMediaFilePath, "")
                Dim myOutFileInfo = New FileInfo(decPath & "\" & myMediaFileName & replacePath)
                My.Computer.FileSystem.CreateDirectory(myOutFileInfo.DirectoryName)
                Dim fsOF = New FileStream(decPath & "\" & myMediaFileName & replacePath, FileMode.Create)
                Dim cs = New CryptoStream(fsIF, MYDES.CreateDecryptor(), CryptoStreamMode.Read)
                Dim iRead = cs.Read(buf, 0, 1000)
                Do While iRead > 0
                    fsOF.Write(buf, 0, iRead)
                    iRead = cs.Read(buf, 0, 1000)
                Loop

                cs.Close()
                fsIF.Close()
                fsOF.Close()
            Next


        Catch ex As Exception
            ' Any failure stops the run. Files written before the failure stay on disk.
            Return "解密失敗，原因：" & ex.Message
        End Try
        Return "解密成功"

    End Function
End Class
