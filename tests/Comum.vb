Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

' The tests share the working folder and SyveLin.config beside SyveLin.dll, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Module Comum

    ''' <summary>A new empty folder, made the working folder.</summary>
    Function NovaPastaDeTrabalho() As String
        Dim pasta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(pasta)
        Environment.CurrentDirectory = pasta
        Return pasta
    End Function

    ''' <summary>Writes an employer event with that nrInsc and returns its full path.</summary>
    Function EscreveEvento(ByVal nrInsc As String) As String
        Dim arquivo As String = Path.Combine(NovaPastaDeTrabalho(), "evento.xml")
        File.WriteAllText(arquivo, "<eSocial xmlns=""http://www.esocial.gov.br/schema/evt/evtInfoEmpregador/v_S_01_02_00"">" &
            "<evtInfoEmpregador Id=""ID1""><ideEvento><tpAmb>2</tpAmb></ideEvento>" &
            "<ideEmpregador><tpInsc>1</tpInsc><nrInsc>" & nrInsc & "</nrInsc></ideEmpregador></evtInfoEmpregador></eSocial>")
        Return arquivo
    End Function

    ''' <summary>The test certificate (see stubs/certificados.sh) whose subject holds that name.</summary>
    Function Certificado(ByVal nome As String) As X509Certificate2
        Dim loja As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        loja.Open(OpenFlags.ReadOnly)
        Return loja.Certificates.Find(X509FindType.FindBySubjectName, nome, False)(0)
    End Function

    ''' <summary>Whether the file holds a Signature that verifies with the certificate.</summary>
    Function AssinadoPor(ByVal arquivo As String, ByVal cert As X509Certificate2) As Boolean
        Dim xDoc As New XmlDocument
        xDoc.PreserveWhitespace = True
        xDoc.Load(arquivo)
        Dim assinaturas As XmlNodeList = xDoc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)
        If assinaturas.Count = 0 Then Return False
        Dim signed As New SignedXml(xDoc)
        signed.LoadXml(CType(assinaturas(0), XmlElement))
        Return signed.CheckSignature(cert, True)
    End Function

End Module
