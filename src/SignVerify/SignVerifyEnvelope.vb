Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

Namespace SignVerify
''' <summary>
''' Enveloped XML signatures made with a certificate's private key.
''' </summary>
Public Class SignVerifyEnvelope

    ''' <summary>
    ''' Signs the whole document read from pArquivoEntrada with RSA-SHA256, appends the Signature
    ''' (with the certificate in its KeyInfo) to the root element and saves it to pArquivoSaida.
    ''' Returns "" on success; failures throw.
    ''' </summary>
    Public Function SignXmlFile(ByVal pArquivoEntrada As String, ByVal pArquivoSaida As String, ByVal pCertificado As X509Certificate2) As String
        Dim xDoc As New XmlDocument
        xDoc.PreserveWhitespace = True
        xDoc.Load(pArquivoEntrada)

        Dim signedXml As New SignedXml(xDoc)
        signedXml.SigningKey = pCertificado.PrivateKey
        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"

        Dim reference As New Reference("")
        reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        reference.AddTransform(New XmlDsigC14NTransform())
        reference.DigestMethod = "http://www.w3.org/2001/04/xmlenc#sha256"
        signedXml.AddReference(reference)

        Dim keyInfo As New KeyInfo()
        keyInfo.AddClause(New KeyInfoX509Data(pCertificado))
        signedXml.KeyInfo = keyInfo

        signedXml.ComputeSignature()
        xDoc.DocumentElement.AppendChild(xDoc.ImportNode(signedXml.GetXml(), True))
        xDoc.Save(pArquivoSaida)
        Return ""
    End Function

End Class

End Namespace
