' Integer outcome codes for an XML signing attempt; 0 means signed and each other code names a
' failure.
Namespace NS_Signature
Public Enum ResultadoAssinatura As Integer
    XMLAssinadoSucesso = 0
    CertificadoDigitalInexistente = 1
    TagAssinaturaNaoExiste = 2
    TagAssinaturaNaoUnica = 3
    ErroAssinarDocumento = 4
    XMLMalFormado = 5
    ProblemaAcessoCertificadoDigital = 6
    ChaveInvalidaCertificadoDigital = 7
End Enum

End Namespace
