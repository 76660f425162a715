' A stand-in for the HiCOS smart card (the agency's government certificate card), written for
' this project. The program reaches the card through CspParameters(1, "HiCOS PKI Smart Card
' Cryptographic Service Provider") with UseDefaultKeyContainer, KeyNumber 2 (signature) or 1
' (exchange), and finds the card's certificates in the user's My store. Under Mono those
' CspParameters open Mono's own persisted software keys (~/.config/.mono/keypairs). This tool only
' makes the card's contents exist there, with Mono's own classes:
'   - the two card keys (created on first use by Mono, reused afterwards);
'   - a test CA "(測試用) 政府測試憑證管理中心" (key kept in Mono's key store, certificate in the
'     user's Trust store, so certificate chains end there);
'   - the card's signature certificate and encryption certificate, issued by that CA for the two
'     card keys and put in the user's My store with their private keys linked.
' It writes into the given folder (default: the current folder) the CA certificate (TESTGCA.cer),
' the two card certificates (card_sign.cer, card_enc.cer: the receiver certificate for encrypted
' packages) and CAWHITELIST.XML listing the test CA, for the CA whitelist renewal.
' A software key has no PIN: whatever PIN the program is given, the key is used.
' Usage: mono HiCOSCard.exe [folder]
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports MX = Mono.Security.X509

Module HiCOSCard
    Const CardProvider As String = "HiCOS PKI Smart Card Cryptographic Service Provider"
    Const CAContainer As String = "HiCOS stand-in test CA"
    Const CAName As String = "C=TW, O=行政院, CN=(測試用) 政府測試憑證管理中心"
    Const SignName As String = "C=TW, O=測試機關, CN=測試機關 簽章憑證"
    Const EncName As String = "C=TW, O=測試機關, CN=測試機關 加密憑證"

    Function Main(ByVal args As String()) As Integer
        Dim folder As String = If(args.Length > 0, args(0), ".")
        Directory.CreateDirectory(folder)

        Dim caParams As New CspParameters(1)
        caParams.KeyContainerName = CAContainer
        Dim caKey As New RSACryptoServiceProvider(2048, caParams)
        Dim ca As X509Certificate2 = FindOrIssue(StoreName.Root, caKey, CAName, CAName, caKey, True)

        Dim signCert As X509Certificate2 = FindOrIssue(StoreName.My, CardKey(KeyNumber.Signature), SignName, CAName, caKey, False)
        Dim encCert As X509Certificate2 = FindOrIssue(StoreName.My, CardKey(KeyNumber.Exchange), EncName, CAName, caKey, False)

        File.WriteAllBytes(Path.Combine(folder, "TESTGCA.cer"), ca.RawData)
        File.WriteAllBytes(Path.Combine(folder, "card_sign.cer"), signCert.RawData)
        File.WriteAllBytes(Path.Combine(folder, "card_enc.cer"), encCert.RawData)
        File.WriteAllText(Path.Combine(folder, "CAWHITELIST.XML"),
            "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf &
            "<CAWhiteList>" & vbCrLf &
            "  <CA><subject>" & Security.SecurityElement.Escape(ca.Subject) & "</subject><issuer>" & Security.SecurityElement.Escape(ca.Issuer) &
            "</issuer><thumbprint>" & ca.Thumbprint.ToLower() & "</thumbprint></CA>" & vbCrLf &
            "</CAWhiteList>" & vbCrLf, New UTF8Encoding(False))

        Console.WriteLine("test CA       " & ca.Thumbprint & "  " & ca.Subject)
        Console.WriteLine("card (sign)   " & signCert.Thumbprint & "  " & signCert.Subject)
        Console.WriteLine("card (enc)    " & encCert.Thumbprint & "  " & encCert.Subject)
        Console.WriteLine("written to    " & Path.GetFullPath(folder))
        Return 0
    End Function

    ''' <summary>The card key the program opens: the CSP's default container, key number 2 or 1.</summary>
    Function CardKey(ByVal number As KeyNumber) As RSACryptoServiceProvider
        Dim p As New CspParameters(1, CardProvider)
        p.Flags = CspProviderFlags.UseDefaultKeyContainer
        p.KeyNumber = number
        Return New RSACryptoServiceProvider(2048, p)
    End Function

    ''' <summary>
    ''' The certificate in the store for this key and name, or a new one issued by the CA key and
    ''' imported with the private key linked to it.
    ''' </summary>
    Function FindOrIssue(ByVal storeName As StoreName, ByVal key As RSA, ByVal subject As String, ByVal issuer As String, ByVal caKey As RSA, ByVal isCA As Boolean) As X509Certificate2
        Dim modulus As String = Convert.ToBase64String(key.ExportParameters(False).Modulus)
        Dim store As New X509Store(storeName, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        For Each c As X509Certificate2 In store.Certificates
            Dim pub As RSA = TryCast(c.PublicKey.Key, RSA)
            If pub IsNot Nothing AndAlso Convert.ToBase64String(pub.ExportParameters(False).Modulus) = modulus AndAlso (isCA OrElse c.HasPrivateKey) Then
                store.Close()
                Return c
            End If
        Next
        store.Close()

        Dim b As New Builder(subject, issuer)
        Dim serial(7) As Byte
        RandomNumberGenerator.Create().GetBytes(serial)
        serial(0) = serial(0) And &H7F
        b.SerialNumber = serial
        b.NotBefore = DateTime.UtcNow.AddDays(-1)
        b.NotAfter = DateTime.UtcNow.AddYears(If(isCA, 20, 10))
        b.SubjectPublicKey = key
        b.Hash = "SHA256"
        Dim ku As New MX.Extensions.KeyUsageExtension()
        If isCA Then
            Dim bc As New MX.Extensions.BasicConstraintsExtension()
            bc.CertificateAuthority = True
            bc.Critical = True
            b.Extensions.Add(bc)
            ku.KeyUsage = MX.Extensions.KeyUsages.keyCertSign Or MX.Extensions.KeyUsages.cRLSign
        ElseIf subject = SignName Then
            ku.KeyUsage = MX.Extensions.KeyUsages.digitalSignature Or MX.Extensions.KeyUsages.nonRepudiation
        Else
            ku.KeyUsage = MX.Extensions.KeyUsages.keyEncipherment Or MX.Extensions.KeyUsages.dataEncipherment
        End If
        b.Extensions.Add(ku)

        Dim cert As New MX.X509Certificate(b.Sign(caKey))
        If isCA Then
            MX.X509StoreManager.CurrentUser.TrustedRoot.Import(cert)
        Else
            ' With the RSA key set, Mono's store keeps the private key beside the certificate.
            cert.RSA = key
            MX.X509StoreManager.CurrentUser.Personal.Import(cert)
        End If
        Return New X509Certificate2(cert.RawData)
    End Function

    ''' <summary>
    ''' Mono's builder writes non-ASCII names as BMPString, which Mono itself reads back garbled;
    ''' this one writes the issuer and subject names as UTF8String.
    ''' </summary>
    Class Builder
        Inherits MX.X509CertificateBuilder

        Private ReadOnly _subject As String
        Private ReadOnly _issuer As String

        Sub New(ByVal subject As String, ByVal issuer As String)
            MyBase.New(3)
            _subject = subject
            _issuer = issuer
            SubjectName = "CN=x"
            IssuerName = "CN=x"
        End Sub

        Protected Overrides Function ToBeSigned(ByVal oid As String) As Mono.Security.ASN1
            Dim tbs As Mono.Security.ASN1 = MyBase.ToBeSigned(oid)
            ' version, serial, signature algorithm, issuer, validity, subject, key, extensions
            Dim result As New Mono.Security.ASN1(&H30)
            For i As Integer = 0 To tbs.Count - 1
                If i = 3 Then
                    result.Add(Name(_issuer))
                ElseIf i = 5 Then
                    result.Add(Name(_subject))
                Else
                    result.Add(tbs(i))
                End If
            Next
            Return result
        End Function

        Private Shared Function Name(ByVal dn As String) As Mono.Security.ASN1
            Dim seq As New Mono.Security.ASN1(&H30)
            For Each part As String In dn.Split(","c)
                Dim kv As String() = part.Split("="c)
                Dim oid As String = Nothing
                Select Case kv(0).Trim()
                    Case "C" : oid = "2.5.4.6"
                    Case "O" : oid = "2.5.4.10"
                    Case "OU" : oid = "2.5.4.11"
                    Case "CN" : oid = "2.5.4.3"
                End Select
                Dim atv As New Mono.Security.ASN1(&H30)
                atv.Add(Mono.Security.ASN1Convert.FromOid(oid))
                atv.Add(New Mono.Security.ASN1(If(oid = "2.5.4.6", CByte(&H13), CByte(&HC)), Encoding.UTF8.GetBytes(kv(1).Trim())))
                Dim rdn As New Mono.Security.ASN1(&H31)
                rdn.Add(atv)
                seq.Add(rdn)
            Next
            Return seq
        End Function
    End Class
End Module
