' Does the COM host's part: calls ClsAssinaXML and prints what it returns.
'   assinar <arquivo.xml> <serial> [url]
'   assinarstring <arquivo.xml> <serial> [url]
'   certificado <pRetorno> [url [filtro]]
Imports SyveLin

Module Program
    Sub Main(ByVal args() As String)
        Dim obj As New ClsAssinaXML
        Select Case args(0)
            Case "assinar"
                If args.Length > 3 Then
                    Console.WriteLine(obj.AssinarArquivo(args(1), args(2), args(3)))
                Else
                    Console.WriteLine(obj.AssinarArquivo(args(1), args(2)))
                End If
            Case "assinarstring"
                If args.Length > 3 Then
                    Console.WriteLine(obj.AssinarArquivoString(args(1), args(2), args(3)))
                Else
                    Console.WriteLine(obj.AssinarArquivoString(args(1), args(2)))
                End If
            Case "certificado"
                If args.Length > 2 Then
                    Console.WriteLine(obj.LeCertificado(CShort(args(1)), args(2), If(args.Length > 3, args(3), "")))
                Else
                    Console.WriteLine(obj.LeCertificado(CShort(args(1))))
                End If
        End Select
    End Sub
End Module
