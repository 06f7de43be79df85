Imports System.Security.Cryptography

Namespace NS_RSAPKCS1SHA256SD
''' <summary>
''' RSA PKCS#1 v1.5 signatures over a SHA-256 digest. Assinar.AssinarXML registers it for
''' "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256" so SignedXml can sign and check with it.
''' </summary>
Public Class RSAPKCS1SHA256SignatureDescription
    Inherits SignatureDescription

    Public Sub New()
        KeyAlgorithm = GetType(RSACryptoServiceProvider).FullName
        DigestAlgorithm = GetType(SHA256Managed).FullName
        FormatterAlgorithm = GetType(RSAPKCS1SignatureFormatter).FullName
        DeformatterAlgorithm = GetType(RSAPKCS1SignatureDeformatter).FullName
    End Sub

End Class

End Namespace
