''' <summary>
''' 提供封裝檔所參照外部檔案的資料流。一般封裝檔直接開啟檔案；
''' 封裝檔內有金鑰信封(EncryptedKey)時，外部檔案已用TripleDES加密，改由 EncryptedStreamProvider 解密後提供。
''' </summary>
Public Class BaseStreamProvider

    ''' <summary>
    ''' 依封裝檔內容建立資料流提供者。沒有金鑰信封時為一般檔案；
    ''' 有金鑰信封時為解密提供者，金鑰信封缺少憑證或密文、或金鑰解密錯誤時傳回 Nothing。
    ''' </summary>
    Public Shared Function Create(ByVal xf As XMLFile, ByVal pincode As String) As BaseStreamProvider
        ' Whether the package is treated as encrypted depends only on an EncryptedKey element
        ' appearing anywhere in the document. With none, files are read exactly as stored on disk.
        Dim doc As Xml.XmlDocument = xf.xmlDocument
        If doc.DocumentElement.SelectSingleNode("//EncryptedKey") Is Nothing Then
            Return New BaseStreamProvider
        End If

        '取得封裝檔內的密文及憑證(與 DecodeProcess 相同的節點)
        Dim encDEK As Byte()
        Dim b64Obj As Security.Cryptography.X509Certificates.X509Certificate2
        ' Any failure reading the envelope makes Create return Nothing. This covers a CipherValue
        ' or X509Certificate node that SelectSingleNode does not find, and text that is not valid
        ' Base64. Callers must test for Nothing before calling getStream.
        Try
            Dim EncNode As Xml.XmlNode = doc.DocumentElement.SelectSingleNode("//CipherValue")
            Dim certNode As Xml.XmlNode = doc.DocumentElement.SelectSingleNode("//EncryptedKey/KeyInfo/X509Data/X509Certificate")
            encDEK = Convert.FromBase64String(EncNode.InnerText)
            b64Obj = New Security.Cryptography.X509Certificates.X509Certificate2(Convert.FromBase64String(certNode.InnerText))
        Catch ex As Exception
            Return Nothing
        End Try

        '取得加密的憑證(目前使用者的個人存放區 My)
        Dim cert As Security.Cryptography.X509Certificates.X509Certificate2 = Nothing
        ' Only the current user's personal store is searched. A certificate matches when its hash
        ' string equals that of the certificate embedded in the envelope, and the first match
        ' wins.
        Dim store As New Security.Cryptography.X509Certificates.X509Store(Security.Cryptography.X509Certificates.StoreName.My, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
        For Each xcert In store.Certificates
            If xcert.GetCertHashString.Equals(b64Obj.GetCertHashString) Then
                cert = xcert
                Exit For
            End If
        Next
        store.Close()

        '找不到憑證時無法解密，各檔案取資料流時傳回 Nothing
        Dim deckey As Byte() = Nothing
        ' If no matching certificate is installed, deckey stays Nothing but an
        ' EncryptedStreamProvider is still returned. Each later getStream call then returns
        ' Nothing, rather than Create failing once.
        If cert IsNot Nothing Then
            Try
                ' The cast and the decryption both throw on failure, for example when the private
                ' key is not accessible. The False argument selects PKCS#1 v1.5 padding rather
                ' than OAEP, so the envelope must have been encrypted that way.
                Dim rsa As Security.Cryptography.RSACryptoServiceProvider = CType(cert.PrivateKey, Security.Cryptography.RSACryptoServiceProvider)
                deckey = rsa.Decrypt(encDEK, False)
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        ' The serial number is taken from the envelope's certificate rather than the store's. It
        ' is therefore available for messages even when no matching key was found.
        Return New EncryptedStreamProvider(b64Obj.SerialNumber, deckey)
    End Function

    ''' <summary>
    ''' 取得檔案資料流，失敗時傳回 Nothing
    ''' </summary>
    Public Overridable Function getStream(ByVal path As String) As IO.Stream
        Try
            ' FileShare.Read lets other readers open the file at the same time. The caller owns
            ' the returned stream and must close it.
            Return New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 資料流是否經過解密
    ''' </summary>
    Public Overridable ReadOnly Property IsDecrypt As Boolean
        Get
            Return False
        End Get
    End Property
End Class

''' <summary>
''' 加密封裝檔的資料流提供者：以受移轉機關憑證私密金鑰解出的TripleDES金鑰(IV為8個0)解密外部檔案
''' </summary>
Public Class EncryptedStreamProvider
    Inherits BaseStreamProvider

    Private _serialNumber As String
    Private _key As Byte()

    ''' <summary>
    ''' The constructor is Friend, so outside this assembly instances come only from Create.
    ''' </summary>
    Friend Sub New(ByVal serialNumber As String, ByVal key As Byte())
        _serialNumber = serialNumber
        _key = key
    End Sub

    ''' <summary>
    ''' 封裝檔加密所用憑證(金鑰信封內X509Certificate)的序號
    ''' </summary>
    Public ReadOnly Property SerialNumber As String
        Get
            Return _serialNumber
        End Get
    End Property

    Public Overrides ReadOnly Property IsDecrypt As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' 傳回解密後內容的 MemoryStream；沒有金鑰或解密失敗時傳回 Nothing
    ''' </summary>
    Public Overrides Function getStream(ByVal path As String) As IO.Stream
        ' A Nothing key means Create found no matching certificate.
        If _key Is Nothing Then
            Return Nothing
        End If
        Try
            ' The provider's defaults are CBC mode and PKCS7 padding. A key that is not a valid
            ' TripleDES key makes the assignment throw, and the Catch below turns that into
            ' Nothing.
            Dim MYDES As New Security.Cryptography.TripleDESCryptoServiceProvider
            MYDES.Key = _key
            MYDES.IV = New Byte(7) {}
            ' The whole decrypted file is held in memory, so memory use grows with file size.
            ' Position is reset so the caller reads from the first byte.
            Dim ms As New IO.MemoryStream
            Using fsIF As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                Using cs As New Security.Cryptography.CryptoStream(fsIF, MYDES.CreateDecryptor(), Security.Cryptography.CryptoStreamMode.Read)
                    cs.CopyTo(ms)
                End Using
            End Using
            ms.Position = 0
            Return ms
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
