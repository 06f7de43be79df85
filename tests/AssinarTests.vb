Imports Xunit

Public Class AssinarTests

    <Fact>
    Public Sub J1_AssinaPeloNrInscDoArquivo()
        Dim arquivo As String = EscreveEvento("22222222000122")
        Assert.Equal(0, New ClsAssinaXML().AssinarArquivo(arquivo, "00"))
        Assert.True(AssinadoPor(arquivo, Certificado("EMPRESA Y")))
    End Sub

    <Fact>
    Public Sub J1_OSerialVenceONrInsc()
        Dim certX = Certificado("EMPRESA X")
        Dim arquivo As String = EscreveEvento("22222222000122")
        Assert.Equal(0, New ClsAssinaXML().AssinarArquivo(arquivo, certX.SerialNumber.ToLower, ""))
        Assert.True(AssinadoPor(arquivo, certX))
    End Sub

    <Fact>
    Public Sub J1_SemCertificadoNemArquivo_Falha()
        Dim arquivo As String = EscreveEvento("33333333000133")
        Dim obj As New ClsAssinaXML
        Assert.Equal(-1, obj.AssinarArquivo(arquivo, "00"))
        Assert.Contains("Não encontrou cert valido", obj.AssinarArquivoString(arquivo, "00"))
        Assert.False(AssinadoPor(arquivo, Certificado("EMPRESA Y")))
        Assert.Equal(-1, obj.AssinarArquivo(arquivo.Replace("evento", "inexistente"), "00", ""))
    End Sub

End Class
