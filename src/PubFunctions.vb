' A shared helper appends the given text to a fixed file, adding no timestamp or line break.
Imports System
Imports System.IO
Public Class PubFunctions

    Public Shared Sub gravaLog_old(ByVal pS As String)

        Try
            Dim objWsw As New StreamWriter("C:\log.txt", True)
            objWsw.Write(pS)
            objWsw.Close()
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


End Class
