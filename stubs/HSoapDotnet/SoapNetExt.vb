' Stand-in for the HSoapDotnet library, which cannot be had here: a small SOAP 1.1 client with
' the one member that SyveLin calls.
Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Xml

Public Class SoapNetExt

    Private Const NamespaceServico As String = "http://tempuri.org/"

    ''' <summary>
    ''' Posts methodName with args as its child elements (arg0, arg1, ... in order) to url and
    ''' returns the text of the reply's methodName &amp; "Result" element. serviceName names the
    ''' service behind url. An HTTP error or a SOAP fault throws.
    ''' </summary>
    Public Function CallWebService(ByVal url As String, ByVal serviceName As String, ByVal methodName As String, ByVal args() As Object) As String
        Dim corpo As New StringBuilder
        For i As Integer = 0 To args.Length - 1
            corpo.Append("<arg" & i & ">" & SecurityElement.Escape(args(i) & "") & "</arg" & i & ">")
        Next

        Dim envelope As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
            "<" & methodName & " xmlns=""" & NamespaceServico & """>" & corpo.ToString & "</" & methodName & ">" &
            "</soap:Body></soap:Envelope>"

        Dim cliente As New WebClient
        cliente.Encoding = Encoding.UTF8
        cliente.Headers.Add(HttpRequestHeader.ContentType, "text/xml; charset=utf-8")
        cliente.Headers.Add("SOAPAction", """" & NamespaceServico & methodName & """")

        ' A SOAP fault comes back with HTTP 500, so WebClient throws for it as for any HTTP error.
        Dim xDoc As New XmlDocument
        xDoc.LoadXml(cliente.UploadString(url, envelope))
        Dim resultado As XmlNodeList = xDoc.GetElementsByTagName(methodName & "Result", NamespaceServico)
        If resultado.Count = 0 Then
            Throw New Exception("Resposta sem " & methodName & "Result: " & xDoc.OuterXml)
        End If
        Return resultado(0).InnerText
    End Function

End Class
