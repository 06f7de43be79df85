Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports Xunit

Public Class AssinarTests

    <Fact>
    Public Sub AssinaPeloNrInscDoArquivo()
        Dim arquivo As String = EscreveEvento("22222222000122")
        ' Called with no url, so signing happens locally. The expected signer is EMPRESA Y's
        ' certificate, the one the test data ties to nrInsc 22222222000122.
        Assert.Equal(0, New ClsAssinaXML().AssinarArquivo(arquivo, "00"))
        Assert.True(AssinadoPor(arquivo, Certificado("EMPRESA Y")))
    End Sub

    <Fact>
    Public Sub OSerialVenceONrInsc()
        Dim certX = Certificado("EMPRESA X")
        Dim arquivo As String = EscreveEvento("22222222000122")
        ' The file names Y's nrInsc but the serial is X's, written in lower case. The test expects
        ' X to sign, so a serial that matches a certificate, in any letter case, takes precedence
        ' over the file's nrInsc.
        Assert.Equal(0, New ClsAssinaXML().AssinarArquivo(arquivo, certX.SerialNumber.ToLower, ""))
        Assert.True(AssinadoPor(arquivo, certX))
    End Sub

    <Fact>
    Public Sub SemCertificadoNemArquivo_Falha()
        Dim arquivo As String = EscreveEvento("33333333000133")
        Dim obj As New ClsAssinaXML
        ' No certificate fits 33333333000133. AssinarArquivo is expected to give -1,
        ' AssinarArquivoString to return text holding the error, and the file to stay unsigned.
        Assert.Equal(-1, obj.AssinarArquivo(arquivo, "00"))
        Assert.Contains("Não encontrou cert valido", obj.AssinarArquivoString(arquivo, "00"))
        Assert.False(AssinadoPor(arquivo, Certificado("EMPRESA Y")))
        ' Replacing "evento" makes the name inexistente.xml, a file that does not exist. The
        ' expected result is -1 rather than an exception.
        Assert.Equal(-1, obj.AssinarArquivo(arquivo.Replace("evento", "inexistente"), "00", ""))
    End Sub

    <Fact>
    Public Sub ProcuraONrInscForaDoCaminhoUsual()
        Dim arquivo As String = Path.Combine(NovaPastaDeTrabalho(), "evento.xml")
        ' This event has no eSocial root and no namespace, yet its nrInsc must still be found.
        File.WriteAllText(arquivo, "<evtInfoEmpregador Id=""ID1""><ideEvento><tpAmb>2</tpAmb></ideEvento>" &
            "<ideEmpregador><tpInsc>1</tpInsc><nrInsc>22222222000122</nrInsc></ideEmpregador></evtInfoEmpregador>")
        Assert.Equal(0, New ClsAssinaXML().AssinarArquivo(arquivo, "00"))
        Assert.True(AssinadoPor(arquivo, Certificado("EMPRESA Y")))
        ' Without ideEmpregador there is no nrInsc to go by, so serial "00" leaves nothing to pick
        ' a certificate with.
        File.WriteAllText(arquivo, "<eSocial><evtInfoEmpregador Id=""ID1""><ideEvento><tpAmb>2</tpAmb></ideEvento></evtInfoEmpregador></eSocial>")
        Assert.Equal(-1, New ClsAssinaXML().AssinarArquivo(arquivo, "00"))
    End Sub

    <Fact>
    Public Sub FalhaAoAssinar_DeixaOArquivoNoLugar()
        Dim arquivo As String = EscreveEvento("22222222000122")
        Dim original As String = File.ReadAllText(arquivo)
        ' Built from RawData alone, the certificate carries only the public key. AssinarXML must
        ' therefore fail, and the input file must keep its text unchanged.
        Dim semChave As New X509Certificate2(Certificado("EMPRESA Y").RawData)
        Assert.ThrowsAny(Of Exception)(Function() New NS_Signature.Assinar().AssinarXML(arquivo, semChave))
        Assert.Equal(original, File.ReadAllText(arquivo))
    End Sub

End Class
