Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Xml
''' <summary>
''' Checks one XML-DSig Signature element when constructed. Each Reference digest is checked by its
''' own XmlSignatureReference, and then the SignatureValue is verified over SignedInfo with the RSA
''' key of the embedded X509 certificate. The result and a readable message are fixed at
''' construction, and the properties only return them.
''' </summary>
Public Class XmlSignatureNode
	Private _SignedInfo As XmlNode
	''' <summary>
	''' Filled in the constructor with one entry per Reference element under SignedInfo, in document
	''' order.
	''' </summary>
	Private _XmlSignatureReferenceCollection As New XmlSignatureReferenceCollection
	''' <summary>
	''' Starts True so the checks below run. Each failure path sets it False, and the final value
	''' needs both the RSA signature and every reference to pass.
	''' </summary>
	Private _isValid As Boolean = True
	Private _Message As String = ""
	Private _SignMethod As String = ""
	Private _xmlNode As XmlNode
	''' <summary>
	''' Reported in the message. It stays 1024 if reading the certificate node throws before it is
	''' replaced, and it becomes 0 when the certificate text cannot be parsed.
	''' </summary>
	Private _CertPublicKeyLength As Integer = 1024
	''' <summary>
	''' These shared hash instances are reused by every signature and reference for their SHA-1 and
	''' SHA-256 digests.
	''' </summary>
	Friend Shared _sha1 As HashAlgorithm = New SHA1CryptoServiceProvider
	Friend Shared _sha2 As HashAlgorithm = New SHA256CryptoServiceProvider
	Public Sub New(ByVal xn As XmlNode, ByVal sp As BaseStreamProvider)
		_xmlNode = xn
		Dim signer As String = ""
		Try
			' The signer name is used only in messages. The XPath tries both Object and object,
			' and any failure, such as a missing node, leaves the name empty.
			signer = xn.ParentNode.SelectSingleNode("Object/異動資訊/簽核人員/姓名 | object/異動資訊/簽核人員/姓名").InnerText
		Catch ex As Exception
			signer = ""
		End Try

		_SignedInfo = xn.SelectSingleNode("SignedInfo")

		' Without SignedInfo nothing can be checked. This early Return, like the one for
		' SignatureValue, skips the algorithm and key-length suffix added at the end.
		If _SignedInfo Is Nothing Then
			_Message = String.Format("Signature Id:{0}  遺失必要節點SignedInfo ", If(xn.Attributes("Id") IsNot Nothing, xn.Attributes("Id").Value, "沒有Id"))
			If signer <> "" Then
				_Message += ", 簽核人員:" + (signer)
			End If
			_isValid = False
			Return
		End If

		' Each Reference validates its digest in its own constructor, so after this loop every
		' reference already has its isValid and Message.
		Dim xnl As XmlNodeList = _SignedInfo.SelectNodes("Reference")
		For i As Integer = 0 To xnl.Count - 1
			_XmlSignatureReferenceCollection.Add(New XmlSignatureReference(xnl(i), sp))
		Next

		'
		' 存取 SignatureValue 節點
		'
		Dim CanonicalizedDataBytes As Byte() = C14NTransform(_SignedInfo)
		' Three canonical forms of SignedInfo are prepared up front. The signature is accepted if
		' it verifies over any one of them, tried in this order.
		Dim CanonicalizedDataBytesNWP As Byte() = C14NTransformNPW(_SignedInfo)
		Dim CanonicalizedDataBytesNWPENC As Byte() = C14NTransformNPWENC(_SignedInfo)

		'
		' 以憑證上的公開金鑰驗證
		'
		Dim xmlSignatureValueNode As XmlNode = xn.SelectSingleNode("SignatureValue")
		If xmlSignatureValueNode Is Nothing Then
			_Message = String.Format("Signature Id:{0}  遺失必要節點SignatureValue ", If(xn.Attributes("Id") IsNot Nothing, xn.Attributes("Id").Value, "沒有Id"))
			If signer <> "" Then
				_Message += ", 簽核人員:" + (signer)
			End If
			_isValid = False
			Return
		End If

		' Defaults to SHA-1. Only an Algorithm value ending in SHA256, compared
		' case-insensitively, switches verification to SHA-256.
		Dim IsSha1 As Boolean = True
		Try
			If _isValid Then
				Dim SignedValue As String = xmlSignatureValueNode.InnerText
				_CertPublicKeyLength = getCertPublicKeyLength(xn.SelectSingleNode("KeyInfo/X509Data/X509Certificate").InnerText)
				' A bad Base64 certificate text raises FormatException, which has its own handler
				' below. A key that is not an RSACryptoServiceProvider fails the cast and lands in
				' the general handler.
				Dim cert As New System.Security.Cryptography.X509Certificates.X509Certificate2(Convert.FromBase64String(xn.SelectSingleNode("KeyInfo/X509Data/X509Certificate").InnerText))
				Dim key As RSACryptoServiceProvider = DirectCast(cert.PublicKey.Key, RSACryptoServiceProvider)

				Dim rv As Boolean = True

				' rv is the AND of all reference results and is folded into every verification
				' below, so one bad digest fails the signature even when the RSA check passes.
				' With no Reference elements it stays True.
				For i As Integer = 0 To _XmlSignatureReferenceCollection.Count - 1
					If _XmlSignatureReferenceCollection(i).isValid = False Then
						rv = False
					End If
				Next

				Dim SignatureValue As Byte() = Convert.FromBase64String(SignedValue)
				Dim xn1 As XmlNode = _SignedInfo.SelectSingleNode("SignatureMethod")
				' For the message, getSignMethod keeps the text after '#' in uppercase; for
				' example, an Algorithm ending in #rsa-sha256 gives RSA-SHA256.
				_SignMethod = XmlSignatureNode.getSignMethod((xn1.Attributes("Algorithm").Value))
				' The EndsWith test below also covers this exact value, so both branches lead to
				' SHA-256.
				If xn1.Attributes("Algorithm").Value.ToUpper = "HTTP://WWW.W3.ORG/2001/04/XMLDSIG-MORE#RSA-SHA256" Then
					IsSha1 = False
				ElseIf CType(xn1.Attributes("Algorithm").Value, String).ToUpper.EndsWith("SHA256") Then
					IsSha1 = False
				End If
				Try
					If IsSha1 Then
						' (Not VerifyData) = False is just VerifyData's result. An exception
						' during verification counts as a failure here instead of aborting the
						' remaining attempts.
						_isValid = (Not key.VerifyData(CanonicalizedDataBytes, _sha1, Convert.FromBase64String(SignedValue))) = False AndAlso rv
					Else
						_isValid = (Not key.VerifyData(CanonicalizedDataBytes, "SHA256", Convert.FromBase64String(SignedValue))) = False AndAlso rv
					End If
				Catch ex As Exception
					_isValid = False
				End Try

				' The second attempt uses SignedInfo re-parsed without insignificant whitespace
				' and runs only when the first form failed.
				If Not _isValid Then
					Try
						If IsSha1 Then
							_isValid = (Not key.VerifyData(CanonicalizedDataBytesNWP, _sha1, Convert.FromBase64String(SignedValue))) = False AndAlso rv
						Else
							_isValid = (Not key.VerifyData(CanonicalizedDataBytesNWP, "SHA256", Convert.FromBase64String(SignedValue))) = False AndAlso rv
						End If
					Catch ex As Exception
						_isValid = False
					End Try

				End If


				' The last attempt uses the re-parsed form re-encoded to the document's declared
				' encoding.
				If Not _isValid Then
					Try
						If IsSha1 Then
							_isValid = (Not key.VerifyData(CanonicalizedDataBytesNWPENC, _sha1, Convert.FromBase64String(SignedValue))) = False AndAlso rv
						Else
							_isValid = (Not key.VerifyData(CanonicalizedDataBytesNWPENC, "SHA256", Convert.FromBase64String(SignedValue))) = False AndAlso rv
						End If

					Catch ex As Exception
						_isValid = False
					End Try

				End If

				If _isValid Then
					_Message = String.Format("Signature Id:{0}  驗簽成功", If(xn.Attributes("Id") IsNot Nothing, xn.Attributes("Id").Value, "沒有Id"))
				Else
					_Message = String.Format("Signature Id:{0}  驗簽失敗", If(xn.Attributes("Id") IsNot Nothing, xn.Attributes("Id").Value, "沒有Id"))
				End If
			End If
		Catch ex1 As System.FormatException
			' This FormatException comes from Base64 decoding of the certificate or the
			' SignatureValue, and its message is appended so the cause is visible.
			_isValid = False
			_Message = String.Format("Signature Id:{0},錯誤訊息:{1}", If(xn.Attributes("Id") IsNot Nothing, xn.Attributes("Id").Value, "沒有Id"), ex1.Message)
		Catch ex As Exception
			' Any other error, such as a missing KeyInfo certificate path, a missing
			' SignatureMethod or a non-RSA key, is reported as being unable to get the signer
			' certificate or public key.
			_isValid = False
			_Message = String.Format("Signature Id:{0}  無法取得簽章者憑證或公開金鑰", If(xn.Attributes("Id") IsNot Nothing, xn.Attributes("Id").Value, "沒有Id"))
		End Try
		' _SignMethod is still empty here if the error happened before SignatureMethod was read.
		_Message += String.Format("(演算法:{0},金鑰長度:{1})", _SignMethod, _CertPublicKeyLength.ToString)
	End Sub
	Public ReadOnly Property isValid() As Boolean
		Get
			Return _isValid
		End Get
	End Property

	Public ReadOnly Property Message() As String
		Get
			Return _Message
		End Get
	End Property

	Public ReadOnly Property xmlNode() As XmlNode
		Get
			Return _xmlNode
		End Get
	End Property

	Public ReadOnly Property xmlSignatureReferenceCollection() As XmlSignatureReferenceCollection
		Get
			Return _XmlSignatureReferenceCollection
		End Get
	End Property

	''' <summary>
	''' Serializes the node's OuterXml to UTF-8, runs it through XmlDsigC14NTransform (inclusive
	''' canonical XML without comments) and returns all the output bytes. LoadInput parses the
	''' stream at once, so the MemoryStream can be disposed before GetOutput is called.
	''' </summary>
	Friend Shared Function C14NTransform(ByVal xn As XmlNode) As Byte()
		Dim SecondaryStageOutputByteArray As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(xn.OuterXml)
		Dim C14NTransformObj As New XmlDsigC14NTransform
		Using s As New MemoryStream(SecondaryStageOutputByteArray)
			C14NTransformObj.LoadInput(s)
		End Using

		Dim b As Byte()
		Using outputstream As System.IO.Stream = CType(C14NTransformObj.GetOutput(), System.IO.Stream)
			b = New [Byte](outputstream.Length - 1) {}
			outputstream.Read(b, 0, CInt(outputstream.Length))
		End Using
		Return b
	End Function
	''' <summary>
	''' Works like C14NTransform, except the node is first reloaded into a new XmlDocument, whose
	''' PreserveWhitespace defaults to False. Whitespace-only text between elements is therefore
	''' dropped before canonicalizing, so the bytes differ from C14NTransform's when the signed
	''' markup was indented.
	''' </summary>
	Friend Shared Function C14NTransformNPW(ByVal xn As XmlNode) As Byte()
		Dim xd As New XmlDocument
		xd.LoadXml(xn.OuterXml)
		Dim SecondaryStageOutputByteArray As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(xd.OuterXml)
		Dim C14NTransformObj As New XmlDsigC14NTransform
		Using s As New MemoryStream(SecondaryStageOutputByteArray)
			C14NTransformObj.LoadInput(s)
		End Using

		Dim b As Byte()
		Using outputstream As System.IO.Stream = CType(C14NTransformObj.GetOutput(), System.IO.Stream)
			b = New [Byte](outputstream.Length - 1) {}
			outputstream.Read(b, 0, CInt(outputstream.Length))
		End Using
		Return b
	End Function
	''' <summary>
	''' Starts from the same whitespace-dropped canonical bytes as C14NTransformNPW. When the owner
	''' document's XML declaration names UNICODE, BIG5 or CNS11643, it re-encodes them: BIG5 and
	''' CNS11643 with System.Text.Encoding.Default, UNICODE as UTF-16 little-endian. Any other or
	''' absent encoding returns the UTF-8 bytes unchanged.
	''' </summary>
	Friend Shared Function C14NTransformNPWENC(ByVal xn As XmlNode) As Byte()
		Dim b As Byte() = Nothing

		Dim Encoding As String = "UTF-8"
		' Only a declaration that is the document's first child is read. Its Encoding is empty
		' when the declaration has no encoding attribute, which falls through to UTF-8.
		If xn.OwnerDocument.FirstChild.NodeType = XmlNodeType.XmlDeclaration Then
			Encoding = CType(xn.OwnerDocument.FirstChild, XmlDeclaration).Encoding.ToUpper
		End If

		Dim xd As New XmlDocument
		xd.LoadXml(xn.OuterXml)
		Dim SecondaryStageOutputByteArray As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(xd.OuterXml)
		Dim C14NTransformObj As New XmlDsigC14NTransform
		Using s As New MemoryStream(SecondaryStageOutputByteArray)
			C14NTransformObj.LoadInput(s)
		End Using

		Using outputstream As System.IO.Stream = CType(C14NTransformObj.GetOutput(), System.IO.Stream)
			b = New [Byte](outputstream.Length - 1) {}
			outputstream.Read(b, 0, CInt(outputstream.Length))
		End Using

		If Encoding = "UNICODE" OrElse Encoding = "BIG5" OrElse Encoding = "CNS11643" Then
			' The canonical bytes are UTF-8, so they are decoded to a string first. For example,
			' with encoding="big5" in the declaration, that string is then written with the
			' process's default encoding.
			Dim unicode As New UTF8Encoding
			Dim utf8Decoder As Decoder = unicode.GetDecoder
			Dim charCount As Integer = utf8Decoder.GetCharCount(b, 0, b.Length)
			Dim chars As Char() = New Char(charCount - 1) {}
			utf8Decoder.GetChars(b, 0, b.Length, chars, 0)
			Dim strings As New String(chars)
			Dim b2 As Byte()

			'*********************************************
			' BIG5 編碼
			'*********************************************
			If Encoding.Equals("BIG5") OrElse Encoding.Equals("CNS11643") Then
				b2 = System.Text.Encoding.Default.GetBytes(strings)
			Else
				'*********************************************
				' UTF-16 編碼
				'*********************************************
				b2 = System.Text.Encoding.Unicode.GetBytes(strings)
			End If
			Return b2
		End If
		Return b
	End Function

	''' <summary>
	''' Returns the public key size in bits from a Base64 certificate, for example 2048 for a
	''' 2048-bit RSA key. Any failure, including bad Base64, returns 0.
	''' </summary>
	Shared Function getCertPublicKeyLength(ByVal certText As String) As Integer
		Dim rv As Integer = 0
		Try
			Dim cert As New System.Security.Cryptography.X509Certificates.X509Certificate2(Convert.FromBase64String(certText))
			Return cert.PublicKey.Key.KeySize
		Catch ex As Exception
		End Try
		Return rv
	End Function
	''' <summary>
	''' An algorithm value without '#' gives an empty string, so the message then shows no algorithm
	''' name.
	''' </summary>
	Friend Shared Function getSignMethod(ByVal signMethod As String) As String
		Dim rv As String = ""
		If signMethod.IndexOf("#") <> -1 Then
			rv = signMethod.Substring(signMethod.IndexOf("#") + 1).ToUpper
		End If
		Return rv
	End Function
End Class

''' <summary>
''' Checks one Reference element. It finds the referenced data, either an element with a matching Id
''' in the same document or a file beside the document. It then hashes that data and compares the
''' Base64 digest with DigestValue, and the result and message are fixed at construction.
''' </summary>
Public Class XmlSignatureReference
	Private _isValid As Boolean = True
	Private _Message As String = ""
	Private _xmlNode As XmlNode
	''' <summary>
	''' Decides the algorithm label appended to the message; on retry paths it reflects the last
	''' hash tried.
	''' </summary>
	Private _isSha1 As Boolean = True
	Public Sub New(ByVal xn As XmlNode, ByVal sp As BaseStreamProvider)
		_xmlNode = xn
		' A missing URI or DigestValue ends construction at once, so these messages get no
		' algorithm suffix.
		If xn.Attributes("URI") Is Nothing Then
			_isValid = False
			_Message = String.Format("Reference URI : {0}  遺失URI屬性", xn.ToString)
			Exit Sub
		End If
		If xn.SelectSingleNode("DigestValue") Is Nothing Then
			_isValid = False
			_Message = String.Format("Reference URI : {0}  遺失DigestValue節點", xn.Attributes("URI").Value)
			Exit Sub
		End If
		'
		' 檔案內 URI，取出目標節點
		'
		If xn.Attributes("URI").Value.StartsWith("#") Then
			' TrimStart removes every leading '#', so both #a and ##a look up Id a.
			Dim referenceId As String = xn.Attributes("URI").Value.TrimStart("#"c)
			Dim xntmp As XmlNode = Nothing
			' Scans all elements with an attribute named exactly Id in document order. The first
			' match wins, so a duplicate Id later in the document is never used.
			For Each candidate As XmlNode In xn.OwnerDocument.SelectNodes("//*[@Id]")
				If candidate.Attributes("Id").Value = referenceId Then
					xntmp = candidate
					Exit For
				End If
			Next
			If xntmp Is Nothing Then
				_isValid = False
				_Message = String.Format("Reference URI : {0}  節點遺失", xn.Attributes("URI").Value)
				Exit Sub
			End If
			' As with the signature, the digest passes if any of three canonical forms matches:
			' as-is, whitespace-dropped, or re-encoded.
			Dim CanonicalizedDataBytes As Byte() = XmlSignatureNode.C14NTransform(xntmp)
			Dim CanonicalizedDataBytesNPW As Byte() = XmlSignatureNode.C14NTransformNPW(xntmp)
			Dim CanonicalizedDataBytesNPWENC As Byte() = XmlSignatureNode.C14NTransformNPWENC(xntmp)
			Dim signMethod As XmlNode = xn.SelectSingleNode("DigestMethod")
			' This exact test and the EndsWith(SHA256) test below run the same code, so any
			' DigestMethod ending in SHA256 uses SHA-256.
			If CType(signMethod.Attributes("Algorithm").Value, String).ToUpper = "HTTP://WWW.W3.ORG/2001/04/XMLENC#SHA256" Then
				' Length tells the digest kind: the Base64 of a 20-byte SHA-1 hash is 28
				' characters and that of a 32-byte SHA-256 hash is 44. A SHA256 declaration with
				' 28 or fewer characters is reported as a mismatch and stops here.
				If xn.SelectSingleNode("DigestValue").InnerText.Length > 28 Then
					' The Base64 strings are compared exactly, so any whitespace inside the
					' DigestValue text makes the digest fail.
					_isValid = Convert.ToBase64String(XmlSignatureNode._sha2.ComputeHash(CanonicalizedDataBytes)).Equals(xn.SelectSingleNode("DigestValue").InnerText)
					_isSha1 = False
				Else
					_isValid = False
					_isSha1 = True
					_Message = String.Format("Reference URI : {0}  宣告與實際簽章值不符", xn.Attributes("URI").Value)
					Exit Sub
				End If
			ElseIf CType(signMethod.Attributes("Algorithm").Value, String).ToUpper.EndsWith("SHA256") Then
				If xn.SelectSingleNode("DigestValue").InnerText.Length > 28 Then
					_isValid = Convert.ToBase64String(XmlSignatureNode._sha2.ComputeHash(CanonicalizedDataBytes)).Equals(xn.SelectSingleNode("DigestValue").InnerText)
					_isSha1 = False
				Else
					_isValid = False
					_isSha1 = True
					_Message = String.Format("Reference URI : {0}  宣告與實際簽章值不符", xn.Attributes("URI").Value)
					Exit Sub
				End If
			Else

				' Every other DigestMethod algorithm is treated as SHA-1.
				_isValid = Convert.ToBase64String(XmlSignatureNode._sha1.ComputeHash(CanonicalizedDataBytes)).Equals(xn.SelectSingleNode("DigestValue").InnerText)
				_isSha1 = True
			End If

			' Retries choose the hash by DigestValue length, not by the declared algorithm. A
			' SHA-1 declaration with a 44-character value is therefore retried with SHA-256.
			If Not _isValid Then
				If xn.SelectSingleNode("DigestValue").InnerText.Length > 28 Then
					_isValid = Convert.ToBase64String(XmlSignatureNode._sha2.ComputeHash(CanonicalizedDataBytesNPW)).Equals(xn.SelectSingleNode("DigestValue").InnerText)
					_isSha1 = False
				Else
					_isValid = Convert.ToBase64String(XmlSignatureNode._sha1.ComputeHash(CanonicalizedDataBytesNPW)).Equals(xn.SelectSingleNode("DigestValue").InnerText)
					_isSha1 = True
				End If

			End If
			If Not _isValid Then
				If xn.SelectSingleNode("DigestValue").InnerText.Length > 28 Then
					_isValid = Convert.ToBase64String(XmlSignatureNode._sha2.ComputeHash(CanonicalizedDataBytesNPWENC)).Equals(xn.SelectSingleNode("DigestValue").InnerText)
					_isSha1 = False
				Else
					_isValid = Convert.ToBase64String(XmlSignatureNode._sha1.ComputeHash(CanonicalizedDataBytesNPWENC)).Equals(xn.SelectSingleNode("DigestValue").InnerText)
					_isSha1 = True
				End If

			End If

			If _isValid Then
				_Message = String.Format("Reference URI : {0}  雜湊值正確", xn.Attributes("URI").Value)
			Else
				_Message = String.Format("Reference URI : {0}  雜湊值不正確", xn.Attributes("URI").Value)
			End If

		Else
			' XmlSignature的標準並沒有規範有取外部檔案資料，這是與輔助規格做法
			Dim filename As String = IO.Path.GetDirectoryName(New System.Uri(xn.OwnerDocument.BaseURI).LocalPath) & "\" & xn.Attributes("URI").Value
			Dim targetStream As Stream = Nothing
			Dim targetFileInfo As New FileInfo(filename)
			If File.Exists(filename) Then
				' Files over 104857600 bytes (100 × 1024 × 1024) are opened directly with a 64 KiB
				' buffer. Smaller ones come through the stream provider passed in, and a Nothing
				' result is handled below.
				If targetFileInfo.Length > 104857600 Then
					targetStream = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read, 65536)
				Else
					targetStream = sp.getStream(filename)
				End If

				If targetStream IsNot Nothing Then
					Dim digestvalue As String
					' ComputeHash reads the stream to its end. The Finally closes it on every
					' path, including the early Exit Sub for a short SHA256 digest.
					Try
						Dim signMethod As XmlNode = xn.SelectSingleNode("DigestMethod")
						If CType(signMethod.Attributes("Algorithm").Value, String).ToUpper = "HTTP://WWW.W3.ORG/2001/04/XMLENC#SHA256" Then
							If xn.SelectSingleNode("DigestValue").InnerText.Length > 28 Then
								digestvalue = Convert.ToBase64String(XmlSignatureNode._sha2.ComputeHash(targetStream))
								_isSha1 = False
							Else
								_isValid = False
								_isSha1 = True
								_Message = String.Format("Reference URI : {0}  宣告與實際簽章值不符", xn.Attributes("URI").Value)
								Exit Sub
							End If
						ElseIf CType(signMethod.Attributes("Algorithm").Value, String).ToUpper.EndsWith("SHA256") Then
							If xn.SelectSingleNode("DigestValue").InnerText.Length > 28 Then
								digestvalue = Convert.ToBase64String(XmlSignatureNode._sha2.ComputeHash(targetStream))
								_isSha1 = False
							Else
								_isValid = False
								_isSha1 = True
								_Message = String.Format("Reference URI : {0}  宣告與實際簽章值不符", xn.Attributes("URI").Value)
								Exit Sub
							End If
						Else
							digestvalue = Convert.ToBase64String(XmlSignatureNode._sha1.ComputeHash(targetStream))
							_isSha1 = True
						End If
					Finally
						targetStream.Close()
					End Try
					' External files get a single comparison of exact Base64 strings, with no
					' canonical variants.
					_isValid = digestvalue.Equals(xn.SelectSingleNode("DigestValue").InnerText)
					If _isValid Then
						_Message = String.Format("Reference URI : {0}  雜湊值正確", xn.Attributes("URI").Value)
					Else
						_Message = String.Format("Reference URI : {0}  雜湊值不正確", xn.Attributes("URI").Value)
					End If
				Else
					_isValid = False
					' This is an exact type test, so only an EncryptedStreamProvider itself, not a
					' subclass, gets the longer message naming the certificate serial number
					' needed for decryption.
					If sp.GetType.Equals(GetType(EncryptedStreamProvider)) Then
						_Message = String.Format("Reference URI : {0}  無法取得資料流,最有可能的原因為未使用憑證序號({1})之私密金鑰進行解密。請插入機關憑證進行解密，如無法解密，請進行憑證註冊並至GCA網站下載及安裝最新版本HICOS卡片管理工具。如為移轉(交)封裝檔，請洽移交機關重新下載憑證，重製移轉(交)封裝檔。請參閱操作手冊。", xn.Attributes("URI").Value, DirectCast(sp, Entity.EncryptedStreamProvider).SerialNumber)
					Else
						_Message = String.Format("Reference URI : {0}  無法取得資料流", xn.Attributes("URI").Value)
					End If
				End If
			Else
				' A missing file is invalid. The algorithm label is guessed from the DigestValue
				' length, where more than 28 characters means SHA-256.
				_isValid = False
				_Message = String.Format("Reference URI : {0}  檔案不存在", xn.Attributes("URI").Value)
				Try
					If xn.SelectSingleNode("DigestValue").InnerText.Length > 28 Then
						_isSha1 = False

					End If
				Catch ex As Exception
				End Try

			End If
		End If
		' Reached by every path that does not Exit Sub early.
		If _isSha1 Then
			_Message += "(演算法:SHA1)"
		Else
			_Message += "(演算法:SHA256)"
		End If
	End Sub
	Public ReadOnly Property Message() As String
		Get
			Return _Message
		End Get
	End Property
	Public ReadOnly Property isValid() As Boolean
		Get
			Return _isValid
		End Get
	End Property

	Public ReadOnly Property xmlNode() As XmlNode
		Get
			Return _xmlNode
		End Get
	End Property
End Class

''' <summary>
''' This typed CollectionBase list, like SignNodeCollection, accepts only objects whose runtime type
''' is exactly XmlSignatureNode.
''' </summary>
Public Class XmlSignatureNodeCollection
	Inherits CollectionBase
	Public Sub New()

	End Sub

	Default Public Property Item(ByVal index As Integer) As XmlSignatureNode
		Get
			Return DirectCast(List(index), XmlSignatureNode)
		End Get
		Set(ByVal Value As XmlSignatureNode)
			List(index) = Value
		End Set
	End Property

	Public Function Add(ByVal value As XmlSignatureNode) As Integer
		Return (List.Add(value))
	End Function

	Public Function IndexOf(ByVal value As XmlSignatureNode) As Integer
		Return (List.IndexOf(value))
	End Function

	Public Sub Insert(ByVal index As Integer, ByVal value As XmlSignatureNode)
		List.Insert(index, value)
	End Sub

	Public Sub Remove(ByVal value As XmlSignatureNode)
		List.Remove(value)
	End Sub

	Public Function Contains(ByVal value As XmlSignatureNode) As [Boolean]
		' If value is not of type XmlSignatureNode, this will return false.
		Return (List.Contains(value))
	End Function


	Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
		If Not value.[GetType]() Is GetType(XmlSignatureNode) Then
			Throw New ArgumentException("value must be of type XmlSignatureNode.", "value")
		End If
	End Sub


	Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
		If Not value.[GetType]() Is GetType(XmlSignatureNode) Then
			Throw New ArgumentException("value must be of type XmlSignatureNode.", "value")
		End If
	End Sub


	Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
		If Not newValue.[GetType]() Is GetType(XmlSignatureNode) Then
			Throw New ArgumentException("newValue must be of type XmlSignatureNode.", "newValue")
		End If
	End Sub


	Protected Overrides Sub OnValidate(ByVal value As Object)
		If Not value.[GetType]() Is GetType(XmlSignatureNode) Then
			Throw New ArgumentException("value must be of type XmlSignatureNode.")
		End If
	End Sub

End Class

''' <summary>
''' This typed CollectionBase list accepts only objects whose runtime type is exactly
''' XmlSignatureReference, so subclasses and Nothing are refused.
''' </summary>
Public Class XmlSignatureReferenceCollection
	Inherits CollectionBase
	Public Sub New()

	End Sub

	Default Public Property Item(ByVal index As Integer) As XmlSignatureReference
		Get
			Return DirectCast(List(index), XmlSignatureReference)
		End Get
		Set(ByVal Value As XmlSignatureReference)
			List(index) = Value
		End Set
	End Property

	Public Function Add(ByVal value As XmlSignatureReference) As Integer
		Return (List.Add(value))
	End Function

	Public Function IndexOf(ByVal value As XmlSignatureReference) As Integer
		Return (List.IndexOf(value))
	End Function

	Public Sub Insert(ByVal index As Integer, ByVal value As XmlSignatureReference)
		List.Insert(index, value)
	End Sub

	Public Sub Remove(ByVal value As XmlSignatureReference)
		List.Remove(value)
	End Sub

	Public Function Contains(ByVal value As XmlSignatureReference) As [Boolean]
		' If value is not of type XmlSignatureReference, this will return false.
		Return (List.Contains(value))
	End Function


	Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
		If Not value.[GetType]() Is GetType(XmlSignatureReference) Then
			Throw New ArgumentException("value must be of type XmlSignatureReference.", "value")
		End If
	End Sub


	Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
		If Not value.[GetType]() Is GetType(XmlSignatureReference) Then
			Throw New ArgumentException("value must be of type XmlSignatureReference.", "value")
		End If
	End Sub


	Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
		If Not newValue.[GetType]() Is GetType(XmlSignatureReference) Then
			Throw New ArgumentException("newValue must be of type XmlSignatureReference.", "newValue")
		End If
	End Sub


	Protected Overrides Sub OnValidate(ByVal value As Object)
		If Not value.[GetType]() Is GetType(XmlSignatureReference) Then
			Throw New ArgumentException("value must be of type XmlSignatureReference.")
		End If
	End Sub

End Class
