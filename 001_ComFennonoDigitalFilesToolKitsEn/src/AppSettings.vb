Imports System.Xml
Imports System.Configuration
Imports System.Drawing
Imports System.Security.Cryptography.X509Certificates

Public Class AppSettings
    ''' <summary>
    ''' Every path property below reads its key through this reader on each access, so config values
    ''' are not cached. A missing key makes GetValue throw InvalidOperationException.
    ''' </summary>
    Private Shared configurationAppSettings As New System.Configuration.AppSettingsReader
    Public Shared datasPath As String = ""
    Public Shared DTDPath As String = ""
    Public Shared CustomDTDPath As String = ""
    Public Shared OrgID As Integer = 3181
    Public Shared OrgFullName As String = ""

    Public Shared ReadOnly Property ocspCertFile As String
        Get
            ' datasPath must be set before any of these paths are read, since it is joined with a
            ' backslash to the configured file name at each call.
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("ocspCertFile", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property caCertFile As String
        Get
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("caCertFile", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property rqCertFile As String
        Get
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("rqCertFile", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property testCertFile As String
        Get
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("testCertFile", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property settingsFile As String
        Get
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("settingsFile", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property rulesFile As String
        Get
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("rulesFile", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property sampleXml As String
        Get
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("sampleXml", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property logdb As String
        Get
            Return datasPath + "\" + CStr(configurationAppSettings.GetValue("logdb", GetType(System.String)))
        End Get
    End Property

    Public Shared ReadOnly Property evnelopCheckCertType As Boolean
        Get
            ' GetValue converts the stored string to Boolean, so a value that is not a Boolean
            ' literal throws instead of returning False.
            Return CBool(configurationAppSettings.GetValue("evnelopCheckCertType", GetType(System.Boolean)))
        End Get
    End Property


    Private Shared _XMLErrorCollection As XMLErrorCollection
    Public Shared ReadOnly Property XMLErrorCollection As XMLErrorCollection
        Get
            ' The collection is created on first read, which loads the ErrorCategory table from
            ' the database; later reads return the same collection.
            If _XMLErrorCollection Is Nothing Then
                _XMLErrorCollection = New XMLErrorCollection
            End If
            Return _XMLErrorCollection
        End Get
    End Property

    Public Shared ReadOnly Property CheckCert As String
        Get
            Return CStr(configurationAppSettings.GetValue("CheckCert", GetType(System.String)))
        End Get
    End Property

    Public Shared useSoftwareCert As Boolean = False

End Class

#Region " XMLFileCollection "
''' <summary>
''' Represents a collection of XMLFile objects.
''' </summary>
''' <seealso cref="XMLFile"/>
Public Class XMLFileCollection
    Inherits CollectionBase
#Region " Indexer "
    ''' <summary>
    ''' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the underlying list.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As XMLFile
        Get
            Return List(index)
        End Get
        Set(ByVal value As XMLFile)
            List(index) = value
        End Set
    End Property
#End Region

#Region " Methods "

#Region " Add "
    ''' <summary>
    ''' Adds a XMLFile to the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="XMLFile"/>
    Public Function Add(ByVal value As XMLFile) As Integer
        Return (List.Add(value))
    End Function
#End Region

#Region " IndexOf "
    ''' <summary>
    ''' Retrieves the index of a XMLFile object in the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="XMLFile"/>
    Public Function IndexOf(ByVal value As XMLFile) As Integer
        Return (List.IndexOf(value))
    End Function
#End Region

#Region " Insert "
    ''' <summary>
    ''' Inserts a XMLFile object into a specified place in the collection.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    ''' <seealso cref="XMLFile"/>
    Public Sub Insert(ByVal index As Integer, ByVal value As XMLFile)
        List.Insert(index, value)
    End Sub
#End Region

#Region " Remove "
    ''' <summary>
    ''' Removes a XMLFile object from the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <seealso cref="XMLFile"/>
    Public Sub Remove(ByVal value As XMLFile)
        List.Remove(value)
    End Sub
#End Region

#Region " Contains "
    ''' <summary>
    ''' Determines if a particular XMLFile object is in the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="XMLFile"/>
    Public Function Contains(ByVal value As XMLFile) As Boolean
        Return (List.Contains(value))
    End Function
#End Region

#Region " OnInsert "
    ''' <summary>
    ''' Performs additional custom processes when inserting 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
        ' The check is on the exact type, so subclasses of XMLFile are refused. Nothing fails
        ' earlier, at value.GetType, with NullReferenceException.
        If value.GetType IsNot GetType(XMLFile) Then
            Throw New ArgumentException("value must be of type XMLFile.", "value")
        End If
    End Sub
#End Region

#Region " OnRemove "
    ''' <summary>
    ''' Performs additional custom processes when removing 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
        If value.GetType IsNot GetType(XMLFile) Then
            Throw New ArgumentException("value must be of type XMLFile.", "value")
        End If
    End Sub
#End Region

#Region " OnSet "
    ''' <summary>
    ''' Performs additional custom processes when setting 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="oldValue"></param>
    ''' <param name="newValue"></param>
    Protected Overrides Sub OnSet(ByVal index As Integer, _
                   ByVal oldValue As [Object], ByVal newValue As [Object])
        If newValue.GetType IsNot GetType(XMLFile) Then
            Throw New ArgumentException("newValue must be of type XMLFile.", "newValue")
        End If
    End Sub
#End Region

#Region " OnValidate "
    ''' <summary>
    ''' Performs additional custom processes when validating 
    ''' </summary>
    ''' <param name="value"></param>
    Protected Overrides Sub OnValidate(ByVal value As [Object])
        ' CollectionBase calls OnValidate before OnInsert, OnSet and OnRemove, so this check runs
        ' first and the others repeat it.
        If value.GetType IsNot GetType(XMLFile) Then
            Throw New ArgumentException("value must be of type XMLFile.")
        End If
    End Sub
#End Region

#End Region

End Class
#End Region

''' <summary>
''' One error category row. Instances are created only inside this assembly, through the DataRow
''' constructor.
''' </summary>
Public Class XMLError
    Dim _errDescription As String
    Dim _errId As Integer
    ''' <summary>
    ''' for XMLErrorCollection建立用
    ''' </summary>
    ''' <param name="r"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal r As DataRow)
        _errDescription = r("CategoryDescription").ToString
        ' A CategoryID that is null or not an integer makes Integer.Parse throw, which aborts the
        ' whole XMLErrorCollection load.
        _errId = Integer.Parse(r("CategoryID").ToString)
    End Sub

    Public ReadOnly Property ErrDescription() As String
        Get
            Return _errDescription
        End Get
    End Property

    Public ReadOnly Property ErrId() As Integer
        Get
            Return _errId
        End Get
    End Property

End Class

Public Class XMLErrorCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Loads every row of ErrorCategory in table order. Construction fails if the query or any row
    ''' conversion fails.
    ''' </summary>
    Public Sub New()
        Dim dt As DataTable = DataAcess.CommonDB.Select("*", "", "ErrorCategory")
        For i As Integer = 0 To dt.Rows.Count - 1
            Me.Add(New XMLError(dt.Rows(i)))
        Next
    End Sub

    Default Public Property Item(ByVal index As Integer) As XMLError
        Get
            Return CType(List(index), XMLError)
        End Get
        Set(ByVal value As XMLError)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Linear search that returns the first entry with the given ID, or Nothing when none matches.
    ''' With duplicate IDs the later entries are never returned.
    ''' </summary>
    Public Function getXMLError(ByVal ErrId As Integer) As XMLError

        For idx As Integer = 0 To Me.Count - 1
            ' Me(idx).ErrId is the property; the bare ErrId is the parameter, which shadows the
            ' property name inside this method.
            If Me(idx).ErrId.Equals(ErrId) Then Return Me(idx)
        Next
        Return Nothing
    End Function


#Region " Methods "

#Region " Add "
    ''' <summary>
    ''' Adds a XMLError to the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="XMLError"/>
    Public Function Add(ByVal value As XMLError) As Integer
        Return (List.Add(value))
    End Function
#End Region

#Region " IndexOf "
    ''' <summary>
    ''' Retrieves the index of a XMLError object in the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="XMLError"/>
    Public Function IndexOf(ByVal value As XMLError) As Integer
        Return (List.IndexOf(value))
    End Function
#End Region

#Region " Insert "
    ''' <summary>
    ''' Inserts a XMLError object into a specified place in the collection.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    ''' <seealso cref="XMLError"/>
    Public Sub Insert(ByVal index As Integer, ByVal value As XMLError)
        List.Insert(index, value)
    End Sub
#End Region

#Region " Remove "
    ''' <summary>
    ''' Removes a XMLError object from the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <seealso cref="XMLError"/>
    Public Sub Remove(ByVal value As XMLError)
        ' XMLError does not override Equals, so Remove and Contains match only the same instance.
        ' An absent value makes CollectionBase throw ArgumentException.
        List.Remove(value)
    End Sub
#End Region

#Region " Contains "
    ''' <summary>
    ''' Determines if a particular XMLError object is in the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="XMLError"/>
    Public Function Contains(ByVal value As XMLError) As Boolean
        Return (List.Contains(value))
    End Function
#End Region

#Region " OnInsert "
    ''' <summary>
    ''' Performs additional custom processes when inserting 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
        ' Exact type check as in XMLFileCollection, so subclasses of XMLError are refused.
        If value.GetType IsNot GetType(XMLError) Then
            Throw New ArgumentException("value must be of type XMLError.", "value")
        End If
    End Sub
#End Region

#Region " OnRemove "
    ''' <summary>
    ''' Performs additional custom processes when removing 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
        If value.GetType IsNot GetType(XMLError) Then
            Throw New ArgumentException("value must be of type XMLError.", "value")
        End If
    End Sub
#End Region

#Region " OnSet "
    ''' <summary>
    ''' Performs additional custom processes when setting 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="oldValue"></param>
    ''' <param name="newValue"></param>
    Protected Overrides Sub OnSet(ByVal index As Integer, _
                   ByVal oldValue As [Object], ByVal newValue As [Object])
        If newValue.GetType IsNot GetType(XMLError) Then
            Throw New ArgumentException("newValue must be of type XMLError.", "newValue")
        End If
    End Sub
#End Region

#Region " OnValidate "
    ''' <summary>
    ''' Performs additional custom processes when validating 
    ''' </summary>
    ''' <param name="value"></param>
    Protected Overrides Sub OnValidate(ByVal value As [Object])
        If value.GetType IsNot GetType(XMLError) Then
            Throw New ArgumentException("value must be of type XMLError.")
        End If
    End Sub
#End Region

#End Region

End Class


Public Class imageUtil
    Public Shared refImage As System.Drawing.Image
    Public Shared imgHeight As Integer = 80
    Public Shared imgWidth As Integer = 80
    Public Shared waterMarkImage As Bitmap

    Shared Sub New()
        ' The resource name carries the root namespace and folder prefix. Renaming either makes
        ' the stream Nothing and FromStream throw, and the type initializer fails; after that
        ' every use of imageUtil throws TypeInitializationException.
        refImage = System.Drawing.Image.FromStream(GetType(imageUtil).Assembly.GetManifestResourceStream("數位內容檢測及瀏覽器.pic.gif"))
        waterMarkImage = My.Resources.watermark
        waterMarkImage.MakeTransparent()
    End Sub

    ''' <summary>
    ''' 把冷門的函式寫成通則
    ''' </summary>
    ''' <param name="img"></param>
    ''' <param name="cm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function draw_adjusted_image(ByVal img As Image, ByVal cm As Imaging.ColorMatrix) As Boolean
        ' Redraws img in place through the colour matrix and reports success as True or False
        ' instead of throwing. The Bitmap copy keeps the original pixels as the source while img
        ' is the drawing target. An image with an indexed pixel format cannot give a Graphics, so
        ' it returns False unchanged.
        Try
            '把圖片轉為bitmap格式
            Dim chgbit As Bitmap = New Bitmap(img)
            'ImageAttributes物件包含有關在呈現時如何操作點陣結構顏色之資訊。
            Dim ia As Imaging.ImageAttributes = New Imaging.ImageAttributes()
            'Rectangle結構會儲存一組整數：Left、Top、Right 及 Bottom。這個結構亦具有Width 和 Height 屬性，沒有儲存在結構內。這個結構的大小是 16 個位元組。
            Dim rec As Rectangle = New Rectangle(0, 0, img.Width, img.Height)
            'Graphics類別提供GDI+繪圖表面。
            Dim gra As Graphics = Graphics.FromImage(img)
            ia.SetColorMatrix(cm)
            '使用元件影像、定位點和未加修飾的影像屬性，呈現特定的影像部分。
            'param-name: image 要繪製的 Image。
            'param-name: destRect 用來指定繪製影像之位置和大小的 Rectangle 結構。
            'param-name: srcX 要繪製之 image 部分的左上角 x 座標。
            'param-name: srcY 要繪製之 image 部分的左上角 y 座標。
            'param-name: srcWidth 要繪製之 image 部分的寬度。
            'param-name: srcHeight 要繪製之 image 部分的高度。
            'param-name: srcUnit 由 srcX、srcY、srcWidth 和 srcHeight 所指定之測量單位的 GraphicsUnit 列舉值。
            'param-name: imageAttr 指定含有映像屬性之色彩和灰階資訊的 ImageAttributes。
            gra.DrawImage(chgbit, rec, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, ia)
            gra.Dispose()
            ia.Dispose()
            chgbit.Dispose()
            Return True
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Renders only stroke curridx of loadedInk into a width by height bitmap at that stroke's
    ''' pixel position. Every other stroke is deleted from loadedInk itself, so the caller's Ink is
    ''' altered. The caller owns the returned Bitmap.
    ''' </summary>
    Public Shared Function procInkStroke(ByVal loadedInk As Microsoft.Ink.Ink, ByVal curridx As Integer, ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim inkBitMap As New Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = System.Drawing.Graphics.FromImage(inkBitMap)
        Dim inPoint As New Point
        Dim saveStream As New System.IO.MemoryStream
        Dim deleteStrokeArray As New ArrayList
        Dim saveByte As Byte()
        Dim inImage As Bitmap

        ' Strokes are collected first and deleted after the loop, because deleting inside the loop
        ' would shift the indices being walked.
        For i As Integer = 0 To loadedInk.Strokes.Count - 1
            ' curridx must be a valid stroke index. Otherwise every stroke is deleted, inPoint
            ' stays at the origin and Strokes(0) below fails.
            If Not (i = curridx) Then
                deleteStrokeArray.Add(loadedInk.Strokes.Item(i))
            Else
                ''計算主像的點陣左上角座標為何
                Dim re As New Microsoft.Ink.Renderer
                ' The bounding box is in ink space; InkSpaceToPixel converts inPoint in place to
                ' pixels for this Graphics.
                inPoint.X = loadedInk.Strokes.Item(i).GetBoundingBox.Location.X
                inPoint.Y = loadedInk.Strokes.Item(i).GetBoundingBox.Location.Y
                re.InkSpaceToPixel(g, inPoint)
            End If

        Next
        For i As Integer = 0 To deleteStrokeArray.Count - 1
            loadedInk.DeleteStroke(TryCast(deleteStrokeArray(i), Microsoft.Ink.Stroke))
        Next
        '存檔的部分可參考http://msdn.microsoft.com/zh-tw/ms840063%28v=office.11%29.aspx
        saveByte = loadedInk.Save(Microsoft.Ink.PersistenceFormat.Gif)
        saveStream.Write(saveByte, 0, saveByte.Length)
        saveStream.Position = 0
        inImage = (TryCast(Image.FromStream(saveStream), Bitmap))
        g.DrawImage(inImage, 0, 0)
        ' Drawing inkBitMap offset by inPoint onto a canvas of the same size clips whatever
        ' extends past width or height.
        Dim pic As New Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        inkBitMap.MakeTransparent()
        inImage.Dispose()
        saveStream.Close()
        saveStream.Dispose()
        g.Dispose()
        g = System.Drawing.Graphics.FromImage(pic)
        ' After the deletions Strokes(0) is the single remaining stroke, so its Transparency
        ' decides the alpha scaling.
        If Not loadedInk.Strokes(0).DrawingAttributes.Transparency = 0 Then
            Dim imgAttr As New System.Drawing.Imaging.ImageAttributes
            Dim cm As System.Drawing.Imaging.ColorMatrix = New System.Drawing.Imaging.ColorMatrix
            cm.Matrix00 = 1
            cm.Matrix11 = 1
            cm.Matrix22 = 1
            ' Only the alpha channel is scaled. Transparency 51 gives (255 - 51) / 255 = 0.8, so every
            ' pixel's alpha is multiplied by 0.8.
            cm.Matrix33 = (255.0F - Convert.ToSingle(loadedInk.Strokes(0).DrawingAttributes.Transparency)) / 255.0F
            cm.Matrix44 = 1
            imgAttr.SetColorMatrix(cm, System.Drawing.Imaging.ColorMatrixFlag.Default, System.Drawing.Imaging.ColorAdjustType.Bitmap)
            g.DrawImage(inkBitMap, _
                                  New Rectangle(inPoint.X, inPoint.Y, inkBitMap.Width, inkBitMap.Height), _
                                  0, 0, inkBitMap.Width, inkBitMap.Height, GraphicsUnit.Pixel, imgAttr)
        Else
            g.DrawImage(inkBitMap, New Rectangle(inPoint.X, inPoint.Y, inkBitMap.Width, inkBitMap.Height), _
                     0, 0, inkBitMap.Width, inkBitMap.Height, GraphicsUnit.Pixel)
        End If
        inkBitMap.Dispose()
        g.Dispose()
        Return pic
    End Function

End Class

Public Class myXmlResolver
    Inherits XmlUrlResolver

    Dim _dtdPath As String

    Public Sub New(ByVal DTDPath As String)
        _dtdPath = DTDPath
    End Sub

    ''' <summary>
    ''' Names ending in .dtd or .ent, in any letter case, are looked up in _dtdPath whatever the
    ''' base URI is. Other relative names resolve against baseUri.
    ''' </summary>
    Public Overrides Function ResolveUri(baseUri As Uri, relativeUri As String) As Uri
        If relativeUri.ToUpper.EndsWith(".DTD") Then
            Return resolveInDtdPath(MyBase.ResolveUri(Nothing, _dtdPath + "\" + relativeUri), relativeUri)
        ElseIf relativeUri.ToUpper.EndsWith(".ENT") Then
            Return resolveInDtdPath(MyBase.ResolveUri(Nothing, _dtdPath + "\" + relativeUri), relativeUri)
        ElseIf baseUri Is Nothing Then
            Return MyBase.ResolveUri(baseUri, relativeUri)
        Else
            Return resolveInDtdPath(MyBase.ResolveUri(baseUri, relativeUri), relativeUri)
        End If
    End Function

    Private Function resolveInDtdPath(ByVal resolved As Uri, ByVal relativeUri As String) As Uri
        ' Only absolute file URIs are accepted; http and other schemes fall through to the
        ' exception.
        If resolved IsNot Nothing AndAlso resolved.IsAbsoluteUri AndAlso resolved.IsFile Then
            ' The trailing separator stops a sibling folder with the same prefix from matching:
            ' with basePath C:\dtd\, the path C:\dtd2\a.dtd fails. GetFullPath also collapses ".."
            ' segments first, so a path climbing out of the folder fails the prefix test.
            Dim basePath As String = System.IO.Path.GetFullPath(_dtdPath.Replace("\"c, System.IO.Path.DirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar)
            Dim fullPath As String = System.IO.Path.GetFullPath(resolved.LocalPath)
            If fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
                Return resolved
            End If
        End If
        Throw New XmlException("Cannot resolve external resource: " + relativeUri)
    End Function

End Class


''' <summary>
''' 表示一個憑證物件,需處理二種狀況,一是將XML中的憑證(base64),二是由檔案系統中載入憑證
''' </summary>
''' <remarks></remarks>
Public Class Cert
    Public Enum CertificateType
        File
        Base64
    End Enum

    ''' <summary>
    ''' One instance is shared by every Cert, and it must be assigned before checkOCSP is called.
    ''' </summary>
    Public Shared certUtil As CertUtil

    Private _certType As CertificateType = CertificateType.Base64
    Private _certContent As String = ""
    Private _X509Certificate As X509Certificate2 = Nothing
    ''' <summary>
    ''' Friend, so code in this assembly can set the status without a query. It stays 無 until
    ''' checkOCSP or such code changes it.
    ''' </summary>
    Friend _憑證狀態 As CertUtil.OCSP查詢結果 = CertUtil.OCSP查詢結果.無
    Private _ocspNeeded As Boolean = False
    Private _signTime As DateTime
    Public SignNode As XmlNode ''保留簽章節點,為了要取來源群組
    Public Message As String

    ''' <summary>
    ''' The constructor never throws. Unreadable Base64, a bad file path or invalid certificate data
    ''' leave X509Certificate as Nothing and 需作OCSP檢查 as False.
    ''' </summary>
    Public Sub New(ByVal certType__1 As CertificateType, ByVal certContent As String)
        Me._certType = certType__1
        Me._certContent = certContent
        Message = ""
        Try
            If Me._certType = CertificateType.Base64 Then
                Me._X509Certificate = New X509Certificate2(System.Convert.FromBase64String(Me._certContent))
            Else
                Me._X509Certificate = New X509Certificate2(Me._certContent)
            End If
            ' An OCSP check is marked as needed only when the issuer name contains 內政部憑證管理中心.
            Me._ocspNeeded = Me._X509Certificate.Issuer.Contains("內政部憑證管理中心")
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' 設定打包或簽章時間
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property signTime As DateTime
        Get
            Return Me._signTime
        End Get
        Set(ByVal value As DateTime)
            Me._signTime = value
        End Set
    End Property

    Public ReadOnly Property X509Certificate As X509Certificate2
        Get
            Return Me._X509Certificate
        End Get
    End Property

    Public ReadOnly Property certType As CertificateType
        Get
            Return Me._certType
        End Get
    End Property

    Public ReadOnly Property certContent As String
        Get
            Return Me._certContent
        End Get
    End Property

    Public ReadOnly Property 需作OCSP檢查 As Boolean
        Get
            Return Me._ocspNeeded
        End Get
    End Property

    Public ReadOnly Property 憑證狀態 As CertUtil.OCSP查詢結果
        Get
            Return Me._憑證狀態
        End Get
    End Property


    ''' <summary>
    ''' 作內政部憑證檢查
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function checkOCSP() As CertUtil.OCSP查詢結果
        ' The result is stored, so 憑證狀態 returns the latest check.
        Me._憑證狀態 = certUtil.OCSP查詢(Me._X509Certificate)
        ''0:無例外 1:撤銷(註銷續效查詢主機失效(緊急需求)) 2:有例外 3:查詢OCSP中

        Return Me._憑證狀態
    End Function


End Class

#Region " StringCollection "
''' <summary>
''' Represents a collection of string objects.
''' </summary>
Public Class stringCollection
    Inherits CollectionBase
#Region " Indexer "
    ''' <summary>
    ''' Values pass through the exact-type checks below, so only non-Nothing String instances can be
    ''' stored.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As String
        Get
            Return List(index)
        End Get
        Set(ByVal value As String)
            List(index) = value
        End Set
    End Property
#End Region

#Region " Methods "

#Region " Add "
    ''' <summary>
    ''' Adds a string to the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="string"/>
    Public Function Add(ByVal value As String) As Integer
        Return (List.Add(value))
    End Function
#End Region

#Region " IndexOf "
    ''' <summary>
    ''' Retrieves the index of a string object in the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="string"/>
    Public Function IndexOf(ByVal value As String) As Integer
        Return (List.IndexOf(value))
    End Function
#End Region

#Region " Insert "
    ''' <summary>
    ''' Inserts a string object into a specified place in the collection.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    ''' <seealso cref="string"/>
    Public Sub Insert(ByVal index As Integer, ByVal value As String)
        List.Insert(index, value)
    End Sub
#End Region

#Region " Remove "
    ''' <summary>
    ''' Removes a string object from the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <seealso cref="string"/>
    Public Sub Remove(ByVal value As String)
        ' Removes the first entry that is equal in value. A string not in the list makes
        ' CollectionBase throw ArgumentException.
        List.Remove(value)
    End Sub
#End Region

#Region " Contains "
    ''' <summary>
    ''' Determines if a particular string object is in the collection.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <seealso cref="string"/>
    Public Function Contains(ByVal value As String) As Boolean
        Return (List.Contains(value))
    End Function
#End Region

#Region " OnInsert "
    ''' <summary>
    ''' Performs additional custom processes when inserting 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
        If value.GetType IsNot GetType(String) Then
            Throw New ArgumentException("value must be of type string.", "value")
        End If
    End Sub
#End Region

#Region " OnRemove "
    ''' <summary>
    ''' Performs additional custom processes when removing 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
        If value.GetType IsNot GetType(String) Then
            Throw New ArgumentException("value must be of type string.", "value")
        End If
    End Sub
#End Region

#Region " OnSet "
    ''' <summary>
    ''' Performs additional custom processes when setting 
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="oldValue"></param>
    ''' <param name="newValue"></param>
    Protected Overrides Sub OnSet(ByVal index As Integer, _
                   ByVal oldValue As [Object], ByVal newValue As [Object])
        If newValue.GetType IsNot GetType(String) Then
            Throw New ArgumentException("newValue must be of type string.", "newValue")
        End If
    End Sub
#End Region

#Region " OnValidate "
    ''' <summary>
    ''' Performs additional custom processes when validating 
    ''' </summary>
    ''' <param name="value"></param>
    Protected Overrides Sub OnValidate(ByVal value As [Object])
        If value.GetType IsNot GetType(String) Then
            Throw New ArgumentException("value must be of type string.")
        End If
    End Sub
#End Region

#End Region

End Class
#End Region
