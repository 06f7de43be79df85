' Declares the members COM clients call on ClsAssinaXML: signing to an integer or to text, plus
' certificate listing, each taking a URL.
Imports System.Runtime.InteropServices
Public Interface IClsAssinaXML
    Function AssinarArquivo(ByVal pEvento As String, ByVal pSerialNumber As String, ByVal pUrl As String) As Integer
    Function AssinarArquivoString(ByVal pEvento As String, ByVal pSerialNumber As String, ByVal pUrl As String) As String
    Function LeCertificado(ByVal pRetorno As Short, ByVal pUrl As String, Optional ByVal pFiltro As String = "") As String
End Interface
