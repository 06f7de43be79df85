Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports Xunit

Public Class SignXMLTests

    <Fact>
    Public Sub AssinaturaConfereComAChave()
        ' A fresh 2048-bit key with no certificate, so the check below depends on the key alone.
        Dim chave As New RSACryptoServiceProvider(2048)
        Dim xDoc As New XmlDocument
        xDoc.LoadXml("<evento><nrInsc>22222222000122</nrInsc></evento>")
        ' Signs xDoc in place, and the Signature is read back from that same document.
        SignXML.SignXml(xDoc, chave)

        Dim signed As New SignedXml(xDoc)
        signed.LoadXml(CType(xDoc.GetElementsByTagName("Signature")(0), XmlElement))
        Assert.True(signed.CheckSignature(chave))

        ' A null document or a null key is each expected to raise ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() SignXML.SignXml(Nothing, chave))
        Assert.Throws(Of ArgumentException)(Sub() SignXML.SignXml(xDoc, Nothing))
    End Sub

End Class
