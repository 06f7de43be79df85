' Signs XML files with an X509 certificate and lets a user choose a certificate, either through a
' SOAP web service when a URL is given or locally on this machine. Each remote entry point hands
' over to its "old" local counterpart when the URL is empty. The local path gathers certificates
' from the My and TrustedPeople stores of the current user and the local machine. It finds the
' employer's nrInsc in the XML, picks a currently valid certificate by serial number, friendly
' name or subject, and passes it to AssinarXML, which signs through a temporary copy of the file.
' All methods share the Resultado and Mensagem fields, and AssinarXML appends to Mensagem without
' clearing it first.
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Security
Imports System.Xml
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports System.IO


Namespace NS_Signature
''' <summary>
''' The attribute stops COM interop from generating a class interface for this type.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.None)> _
Public Class Assinar

    ''' <summary>
    ''' Holds the raw service reply in the remote paths and a ResultadoAssinatura status in
    ''' AssinarXML; GetCertificado and AssinarArquivoXML return it as their result.
    ''' </summary>
    Private Resultado As String
    ''' <summary>
    ''' Collects status and error text; AssinarXML appends the signer's output to it and returns it,
    ''' and AssinarArquivoXMLold folds it into the exceptions it throws.
    ''' </summary>
    Private Mensagem As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Because "" = Nothing is True in VB, a null pUrl also falls back to local signing. Any
    ''' exception is returned as the result text, so a caller tells an error from a signed result
    ''' only by its content.
    ''' </summary>
    Public Function AssinarArquivoXML(ByVal pXML As String, ByVal pSerialN As String, ByVal pUrl As String) As String
        Try
            If pUrl = "" Then
                Return AssinarArquivoXMLold(pXML, pSerialN)
            End If
            Dim soap As New HSoapDotnet.SoapNetExt
            Dim sUrlEndPoint As String
            Dim webservice As String = "WSH"
            Dim metodo As String = "AssinarArquivo"

            Dim parameters(1) As Object
            ' Concatenating with "" turns Nothing into an empty string, so the service always
            ' receives two strings.
            parameters(0) = pXML & ""
            parameters(1) = pSerialN & ""

            Dim esquema As String = If(pUrl.StartsWith("https://", StringComparison.Ordinal), "https://", "http://")
            sUrlEndPoint = esquema + Replace(Replace(Replace(Replace(pUrl, "https://", ""), "http://", ""), webservice & ".asmx", "") + "/" + webservice + ".asmx", "//", "/")

            Resultado = soap.CallWebService(sUrlEndPoint, webservice, metodo, parameters)


            ' A Nothing reply becomes an empty string.
            AssinarArquivoXML = Resultado & ""

        Catch ex As Exception
            AssinarArquivoXML = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' With a URL, the listaCertificados service is sent only pRet; pFiltro is used only by the
    ''' local fallback. The returned list is shown in frmCerts. On OK the user's choice is returned,
    ''' otherwise the raw list. Outer failures return the message plus the stack trace.
    ''' </summary>
    Public Function GetCertificado(ByVal pRet As Int16, ByVal pUrl As String, Optional pFiltro As String = "") As String
        Try
            If pUrl = "" Then
                Return GetCertificadoold(pRet, pFiltro)
            End If
            Dim soap As New HSoapDotnet.SoapNetExt
            Dim sUrlEndPoint As String
            Dim webservice As String = "WSH"
            Dim metodo As String = "listaCertificados"

            Dim parameters(0) As Object
            parameters(0) = pRet

            Dim esquema As String = If(pUrl.StartsWith("https://", StringComparison.Ordinal), "https://", "http://")
            sUrlEndPoint = esquema + Replace(Replace(Replace(Replace(pUrl, "https://", ""), "http://", ""), webservice & ".asmx", "") + "/" + webservice + ".asmx", "//", "/")

            Resultado = soap.CallWebService(sUrlEndPoint, webservice, metodo, parameters)

            ' A failure here in the call or in the dialog is swallowed, so the method still
            ' returns whatever Resultado last held.
            Try
                Resultado = soap.CallWebService(sUrlEndPoint, webservice, metodo, parameters)
                Dim resposta As DialogResult = showDialog(Resultado & "")
                If resposta = Windows.Forms.DialogResult.OK Then
                    ' On OK, the selection is read back from frmCerts.strCerts, which showDialog
                    ' seeded with the service's list.
                    Resultado = frmCerts.strCerts
                End If
            Catch ex As Exception

            End Try

            GetCertificado = Resultado & ""

        Catch ex As Exception
            GetCertificado = ex.Message & " - " & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' pArquivoXML is a file path. The signed XML replaces the file in place, and the return value
    ''' is the signer's text appended to Mensagem. A missing certificate returns a fixed XML comment
    ''' without touching the file. Security and other general errors are returned as text with
    ''' Resultado set to an error. Cryptographic errors are rethrown with advice to reimport the
    ''' certificate together with its private key.
    ''' </summary>
    Public Function AssinarXML(ByVal pArquivoXML As String, ByVal pCertificado As X509Certificate2) As String

        Dim strReader As StreamReader = File.OpenText(pArquivoXML)
        Dim strXML As String = strReader.ReadToEnd()
        Dim retorno As String = String.Empty
1248:
        ' Closing the reader releases the file handle before the file is copied and then
        ' overwritten by the signer.
        strReader.Close()
        ' Set to success up front; only the security and general handlers overwrite it, and the
        ' cryptographic handler leaves it unchanged.
        Resultado = ResultadoAssinatura.XMLAssinadoSucesso

        If pCertificado Is Nothing Then
            Return "<!-- não assinado - não encontrou certificado válido -->"
        End If
        Try

1258:
            ' Registering this signature description lets CryptoConfig resolve the xmldsig
            ' rsa-sha256 URI when the signature is computed.
            CryptoConfig.AddAlgorithm(GetType(SyveLin.NS_RSAPKCS1SHA256SD.RSAPKCS1SHA256SignatureDescription), New String() {"http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"})
            Dim xSignVerifyEnvelope As New SignVerify.SignVerifyEnvelope
1267:
            ' The original is copied aside so SignXmlFile can read the "_tmp.xml" copy and write
            ' the signed result back under the original path, which keeps the original if signing
            ' fails. The temporary copy is deleted only after signing returns.
            FileCopy(pArquivoXML, pArquivoXML.Replace(".xml", "_tmp.xml"))
1268:
1269:
            ' Example paths: "C:\lote\evt.xml" is read from "C:\lote\evt_tmp.xml", and the signed
            ' output is written to "C:\lote\evt.xml".
            Mensagem += xSignVerifyEnvelope.SignXmlFile(pArquivoXML.Replace(".xml", "_tmp.xml"), pArquivoXML, pCertificado)
1270:
1271:
            Kill(pArquivoXML.Replace(".xml", "_tmp.xml"))
            retorno = Mensagem & ""
        Catch ex As System.Security.SecurityException
            Resultado = ResultadoAssinatura.ErroAssinarDocumento
            Mensagem += "Erro ao assinar o documento - Security" & ex.Message
            retorno = Mensagem
        Catch ex As System.Security.Cryptography.CryptographicException
            Mensagem += "Erro ao assinar o documento - Crypto linha: " & Erl() & " " & ex.Message
            ' pCertificado is known to be non-null here because the check before the Try returned
            ' early.
            Throw New Exception(Mensagem & " Tente remover e reimportar o certificado (SerialNumber:" & pCertificado.SerialNumber & " ou outro válido) com a chave privada! " & vbCrLf & ex.Message & " linha:" & Erl())
        Catch ex As Exception
            Resultado = ResultadoAssinatura.ErroAssinarDocumento
            Mensagem += "Erro ao assinar o documento - " & ex.Message
            retorno = Mensagem
1335:
        End Try
        Return retorno
    End Function


    ''' <summary>
    ''' pXML is a file path. The method loads it to find the employer's nrInsc, chooses a time-valid
    ''' certificate, and signs the file through AssinarXML. A missing certificate returns a message,
    ''' while other failures are thrown, each wrapped again by the outer handler.
    ''' </summary>
    Public Function AssinarArquivoXMLold(ByVal pXML As String, Optional pSerialN As String = "") As String

        Dim CNPJ As String = ""
1430:
        Try
1432:
            Dim mCert As X509Certificate2
            Dim cParaColocarCertificado As New X509Certificates.X509Store(X509Certificates.StoreName.My, X509Certificates.StoreLocation.CurrentUser)
1437:
            ' OpenExistingOnly does not create a missing store; opening one that is absent throws
            ' into the outer handler.
            cParaColocarCertificado.Open(X509Certificates.OpenFlags.OpenExistingOnly)
            ' A copy: under Mono, closing the store empties the collection that Certificates returned.
            Dim certCollection As New X509Certificate2Collection(cParaColocarCertificado.Certificates)
            Dim cParaColocarCertificado2 As New X509Certificates.X509Store(X509Certificates.StoreName.TrustedPeople, X509Certificates.StoreLocation.CurrentUser)
1438:
            cParaColocarCertificado2.Open(X509Certificates.OpenFlags.OpenExistingOnly)
1439:
            ' Certificates present in more than one store are added again, so the collection can
            ' hold duplicates.
            certCollection.AddRange(cParaColocarCertificado2.Certificates)

            Dim cParaColocarCertificado3 As New X509Certificates.X509Store(X509Certificates.StoreName.My, X509Certificates.StoreLocation.LocalMachine)
1440:
            cParaColocarCertificado3.Open(X509Certificates.OpenFlags.OpenExistingOnly)
1441:
            certCollection.AddRange(cParaColocarCertificado3.Certificates)
1442:
1443:
            Dim cParaColocarCertificado4 As New X509Certificates.X509Store(X509Certificates.StoreName.TrustedPeople, X509Certificates.StoreLocation.LocalMachine)
1444:
            cParaColocarCertificado4.Open(X509Certificates.OpenFlags.OpenExistingOnly)
1445:
            certCollection.AddRange(cParaColocarCertificado4.Certificates)
1446:
1447:
            ' The stores are closed only after every certificate has been copied into
            ' certCollection.
            cParaColocarCertificado.Close()
            cParaColocarCertificado2.Close()
            cParaColocarCertificado3.Close()
1448:
            cParaColocarCertificado4.Close()
1449:
1450:
            Dim xDoc As New XmlDocument
1451:
            xDoc.Load(pXML)
            ' The attribute removals affect only the in-memory document used for the lookup; xDoc
            ' is never saved.
            xDoc.LastChild.Attributes.RemoveNamedItem("xmlns:xsi")
            xDoc.LastChild.Attributes.RemoveNamedItem("xmlns:xsd")
            ' Empregador / ideEmpregador / nrInsc
            ' empregador, nrInsc
            Try
1452:
                ' The element indexer returns the first child element with that name, or Nothing,
                ' which keeps the test from throwing.
                If xDoc.LastChild.FirstChild("ideEmpregador") IsNot Nothing Then
1453:
                    ' The usual place of the tax ID: root element, then its first child, then
                    ' ideEmpregador, then nrInsc. Elsewhere, the search below looks for it.
                    CNPJ = xDoc.LastChild.FirstChild("ideEmpregador")("nrInsc").InnerText
1454:
                ElseIf xDoc.Name = "eSocial" Then
1455:
                    CNPJ = xDoc.FirstChild("ideEmpregador")("nrInsc").InnerText
1456:
                ElseIf xDoc.SelectSingleNode("ideEmpregador") IsNot Nothing Then
1457:
                    CNPJ = xDoc.SelectSingleNode("ideEmpregador")("nrInsc").InnerText
                Else
                    ' Fallback search through the document's children and up to three levels below
                    ' them; the first nrInsc found wins, and GoTo leaves all the nested loops at
                    ' once.
                    For Each NODO As XmlNode In xDoc.ChildNodes
                        If NODO.Name = "nrInsc" Then
                            CNPJ = NODO.InnerText
                            Exit For
                        End If
                        For Each NODO2 As XmlNode In NODO.ChildNodes
                            If NODO2.Name = "nrInsc" Then
                                CNPJ = NODO2.InnerText
                                GoTo CNPJEncontrado
                            End If
                            For Each NODO3 As XmlNode In NODO2.ChildNodes
                                If NODO3.Name = "nrInsc" Then
                                    CNPJ = NODO3.InnerText
                                    GoTo CNPJEncontrado
                                End If
                                For Each NODO4 As XmlNode In NODO3.ChildNodes
                                    If NODO4.Name = "nrInsc" Then
                                        CNPJ = NODO4.InnerText
                                        GoTo CNPJEncontrado
                                    End If
                                Next

                            Next

                        Next
                    Next
                    ' No nrInsc anywhere: the Catch below reports it.
                    If CNPJ = "" Then Throw New Exception("nrInsc não encontrado")

                End If
CNPJEncontrado:
                xDoc = Nothing
            Catch ex As Exception
                Mensagem = ex.Message & "  linha: " & Erl() & vbCrLf
                ' Any failure in the lookup, including a null node on one of the fixed paths,
                ' becomes this exception.
                Throw New Exception("Não encontrou o CNPJ no xml - CN" & vbCrLf & vbCrLf & ex.Message)
            End Try

            Try

1462:
                ' Keeps only certificates whose validity period includes the current time; with
                ' validOnly False, chain trust is not checked.
                Dim coll As X509Certificate2Collection = certCollection.Find(X509FindType.FindByTimeValid, DateTime.Now, False)

1464:
                Dim colSelected As New X509Certificate2Collection()

1466:
                Dim xCert2 As X509Certificate2
                ' The comparison ignores case and spaces, so a pSerialN of "0a 1b" matches the
                ' serial "0A1B".
                For Each xCert2 In coll
                    If UCase(xCert2.SerialNumber).Replace(" ", "") = (UCase(pSerialN).Replace(" ", "")) Then
                        colSelected.Add(xCert2)
                        Exit For
                    End If

                Next

                ' Each of the three passes adds at most one certificate, in priority order:
                ' serial, then friendly name with the CNPJ and "(eSocial)", then subject. Item(0)
                ' therefore comes from the first pass that matched.
                For Each xCert2 In coll
                    If xCert2.FriendlyName.Contains(CNPJ) And xCert2.FriendlyName.Contains("(eSocial)") Then
1469:
                        colSelected.Add(xCert2)
                        Exit For
                    End If
                Next

                ' An empty CNPJ makes Contains true for every certificate, so the first valid
                ' certificate matches.
                For Each xCert2 In coll
                    If xCert2.Subject.Contains(CNPJ) Then
                        colSelected.Add(xCert2)
                        Exit For
                    End If
                Next

1474:

                ' This case returns text instead of throwing, so the caller receives " Não
                ' encontrou cert valido" appended to the earlier Mensagem.
                If colSelected Is Nothing OrElse colSelected.Count = 0 Then
                    Mensagem += " Não encontrou cert valido"
1476:
                    Return Mensagem
                End If
1479:
                mCert = colSelected.Item(0)
            Catch ex As Exception
                Mensagem = ex.Message
1485:
                Throw New Exception(Mensagem & ex.Message & " linha:" & Erl())
            End Try

1488:
            Mensagem = AssinarXML(pXML, mCert)
1491:
1492:
            Return Mensagem
        Catch ex As Exception
1500:
            Mensagem = Mensagem & ex.Message & " linha:" & Erl() & vbCrLf
            Throw New Exception(Mensagem & " ex messege: " & ex.Message & " linha:" & Erl())
        End Try


    End Function

    ''' <summary>
    ''' Opens the same four stores read-only and filters them by a case-insensitive friendly-name
    ''' substring. The Windows single-selection certificate picker is then shown. The result depends
    ''' on pRet: 0 a composite PJ/RZ/DV/NS string, 1 and 2 parts of the CN, 3 the expiry, 4 the
    ''' subject, 5 the serial, 6 the subject and serial. Cancelling, or any pRet outside 0–6,
    ''' returns Nothing.
    ''' </summary>
    Public Function GetCertificadoold(Optional ByVal pRet As Int16 = 0, Optional ByVal pFiltro As String = "") As String
        Try
            Dim cParaColocarCertificado As New X509Certificates.X509Store(X509Certificates.StoreName.My, X509Certificates.StoreLocation.CurrentUser)
            Dim cParaColocarCertificado2 As New X509Certificates.X509Store(X509Certificates.StoreName.TrustedPeople, X509Certificates.StoreLocation.CurrentUser)
            Dim cParaColocarCertificado3 As New X509Certificates.X509Store(X509Certificates.StoreName.My, X509Certificates.StoreLocation.LocalMachine)
            Dim cParaColocarCertificado4 As New X509Certificates.X509Store(X509Certificates.StoreName.TrustedPeople, X509Certificates.StoreLocation.LocalMachine)
            cParaColocarCertificado.Open(X509Certificates.OpenFlags.ReadOnly)
            ' This collection comes straight from the store's Certificates property and is
            ' extended in place.
            Dim certCollection As X509Certificate2Collection = cParaColocarCertificado.Certificates
            cParaColocarCertificado2.Open(X509Certificates.OpenFlags.ReadOnly)
            certCollection.AddRange(cParaColocarCertificado2.Certificates)
            cParaColocarCertificado3.Open(X509Certificates.OpenFlags.ReadOnly)
            certCollection.AddRange(cParaColocarCertificado3.Certificates)
            cParaColocarCertificado4.Open(X509Certificates.OpenFlags.ReadOnly)
            certCollection.AddRange(cParaColocarCertificado4.Certificates)
            cParaColocarCertificado.Close()
            cParaColocarCertificado2.Close()
            cParaColocarCertificado3.Close()
            cParaColocarCertificado4.Close()

            Dim cCerts As New X509Certificate2Collection
            Dim nome As String
            Dim w16 As Int16


            'verifica com CPF ou CNPJ - Pode ser filtrado
            If pFiltro.Trim <> "" Then
                For w16 = 0 To certCollection.Count - 1
                    If (certCollection(w16).FriendlyName.ToUpper.IndexOf(pFiltro.ToUpper) > -1) Then
                        cCerts.Add(certCollection(w16))
                    End If
                Next
            Else
                cCerts.AddRange(certCollection)
            End If

            'Ajuste para listar apenas um certificado para assinatura em lotes
            Dim coll As X509Certificate2Collection
            coll = X509Certificate2UI.SelectFromCollection(cCerts, "Certificado(s) Digital(Is) disponível(Is)", "Selecione o certificado digital para uso no Humanus", X509SelectionFlag.SingleSelection)

            If coll.Count < 1 Then
                Return Nothing
            End If

            Dim strNome As String = String.Empty
            Select Case pRet
                Case 0
                    ' The subject is split on ", ", and the last CN part wins. Example:
                    ' "CN=NOME:123" matches "CN=*:*", giving nome "RZ=NOME" and strNome "123", so
                    ' the result is "PJ=123RZ=NOMEDV=<expiry>NS=<serial>" with no separators.
                    Dim arrNomeCert() As String = Split(coll(0).SubjectName.Name(), ", ")
                    For Each parte As String In arrNomeCert
                        If (parte Like "CN=*:*") Then
                            nome = "RZ=" & parte.Substring(3, parte.IndexOf(":") - 3)
                            strNome = parte.Substring(parte.IndexOf(":") + 1, parte.Length - (parte.IndexOf(":") + 1)) & ""
                        ElseIf (parte Like "CN=*") Then
                            strNome = " "
                            If parte.Contains(":") Then
                                strNome = parte.Substring(parte.IndexOf(":") + 1, parte.Length) & ""
                            End If
                            nome = "RZ=" & parte.Substring(3, parte.Length - 3)
                        End If
                    Next

                    Return "PJ=" & strNome & nome & "DV=" & coll(0).GetExpirationDateString & "NS=" & coll(0).SerialNumber
                Case 1
                    Dim arrNomeCert() As String = Split(coll(0).SubjectName.Name(), ", ")
                    For Each parte As String In arrNomeCert
                        If (parte Like "CN=*") Then
                            ' Takes the text after the first colon; with no colon IndexOf is -1,
                            ' so the whole part, including "CN=", is returned. If no CN part
                            ' exists, nome stays Nothing.
                            nome = parte.Substring(parte.IndexOf(":") + 1, parte.Length - (parte.IndexOf(":") + 1))
                        End If
                    Next
                    Return nome
                Case 2
                    Dim arrNomeCert() As String = Split(coll(0).SubjectName.Name(), ", ")
                    For Each parte As String In arrNomeCert
                        If (parte Like "CN=*") Then
                            ' Takes the text between "CN=" and the colon, or to the end:
                            ' "CN=NOME:123" and "CN=NOME" both give "NOME".
                            nome = parte.Substring(3, If(parte.IndexOf(":") > -1, parte.IndexOf(":"), parte.Length) - 3)
                        End If
                    Next
                    Return nome
                Case 3
                    Return coll(0).GetExpirationDateString
                Case 4
                    Return coll(0).Subject
                Case 5
                    Return coll(0).SerialNumber
                Case 6
                    Return coll(0).Subject & " " & coll(0).SerialNumber
            End Select


        Catch excecao As Exception
            Throw excecao
        End Try
    End Function


    ''' <summary>
    ''' Shows a modal frmCerts, first writing the list to frmCerts.strCerts, where GetCertificado
    ''' reads the selection back; the form's DialogResult is returned.
    ''' </summary>
    Public Function showDialog(Optional ByVal pCertsString As String = "") As DialogResult
        Try
            Dim frm As New frmCerts
            frmCerts.strCerts = pCertsString & ""
            Return frm.ShowDialog
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
End Class
End Namespace
