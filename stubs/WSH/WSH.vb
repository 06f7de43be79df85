' Stand-in for the remote WSH signing web service (WSH.asmx), which cannot be had here. Listens on
' 127.0.0.1 at the port given as its argument and answers the SOAP 1.1 requests that
' HSoapDotnet.SoapNetExt sends: AssinarArquivo(pXML, pSerialN) and listaCertificados(pRet).
Imports System.Net
Imports System.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports SyveLin.NS_Signature

Module WSH

    Sub Main(ByVal args() As String)
        Dim ouvinte As New HttpListener
        ouvinte.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        ouvinte.Start()
        Console.WriteLine("WSH ouvindo em http://127.0.0.1:" & args(0) & "/WSH.asmx")
        Do
            Dim contexto As HttpListenerContext = ouvinte.GetContext()
            Dim leitor As New IO.StreamReader(contexto.Request.InputStream, Encoding.UTF8)
            Dim pedido As New XmlDocument
            pedido.LoadXml(leitor.ReadToEnd)
            Dim metodo As XmlNode = pedido.GetElementsByTagName("Body", "http://schemas.xmlsoap.org/soap/envelope/")(0).FirstChild

            Dim resposta As String
            Select Case metodo.LocalName
                Case "AssinarArquivo"
                    resposta = New Assinar().AssinarArquivoXML(metodo.ChildNodes(0).InnerText, metodo.ChildNodes(1).InnerText, "")
                    If resposta = "" Then resposta = CInt(ResultadoAssinatura.XMLAssinadoSucesso).ToString
                Case "listaCertificados"
                    resposta = ListaCertificados()
                Case Else
                    resposta = "Método desconhecido: " & metodo.LocalName
            End Select

            Dim corpo As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                "<" & metodo.LocalName & "Response xmlns=""http://tempuri.org/""><" & metodo.LocalName & "Result>" &
                SecurityElement.Escape(resposta) & "</" & metodo.LocalName & "Result></" & metodo.LocalName & "Response>" &
                "</soap:Body></soap:Envelope>")
            contexto.Response.ContentType = "text/xml; charset=utf-8"
            contexto.Response.OutputStream.Write(corpo, 0, corpo.Length)
            contexto.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The valid certificates of this machine's stores, each "PJ=...RZ=...DV=...NS=..." followed by LF.
    ''' </summary>
    Private Function ListaCertificados() As String
        Dim lista As New StringBuilder
        For Each local As StoreLocation In {StoreLocation.CurrentUser, StoreLocation.LocalMachine}
            For Each nome As StoreName In {StoreName.My, StoreName.TrustedPeople}
                Dim loja As New X509Store(nome, local)
                loja.Open(OpenFlags.ReadOnly)
                For Each cert As X509Certificate2 In loja.Certificates.Find(X509FindType.FindByTimeValid, DateTime.Now, False)
                    Dim cn() As String = cert.GetNameInfo(X509NameType.SimpleName, False).Split(New Char() {":"c}, 2)
                    lista.Append("PJ=" & If(cn.Length > 1, cn(1), " ") & "RZ=" & cn(0) & "DV=" & cert.GetExpirationDateString & "NS=" & cert.SerialNumber & Chr(10))
                Next
                loja.Close()
            Next
        Next
        Return lista.ToString
    End Function

End Module
