' Does the COM host's part: calls ClsAssinaXML through IClsAssinaXML and prints what it returns.
'   assinar <arquivo.xml> <serial> [url]
'   assinarstring <arquivo.xml> <serial> [url]
'   certificado <pRetorno> [url [filtro]]
Imports SyveLin

Module Program
    Sub Main(ByVal args() As String)
        Dim obj As IClsAssinaXML = New ClsAssinaXML
        Select Case args(0)
            Case "assinar"
                Console.WriteLine(obj.AssinarArquivo(args(1), args(2), If(args.Length > 3, args(3), "")))
            Case "assinarstring"
                Console.WriteLine(obj.AssinarArquivoString(args(1), args(2), If(args.Length > 3, args(3), "")))
            Case "certificado"
                Console.WriteLine(obj.LeCertificado(CShort(args(1)), If(args.Length > 2, args(2), ""), If(args.Length > 3, args(3), "")))
        End Select
    End Sub
End Module
