' Exposes XML signing and certificate listing to COM clients by passing each request to
' NS_Signature.Assinar and turning its result or exception into a return value. The overloads
' without a URL forward to the URL-taking ones with an empty URL. The integer overloads return 0
' when the signer reports an empty or "0" result, 1 on an exception and -1 otherwise. The
' constructor loads mgeraLog and mdiasLog from SyveLin.config. gravaLog then reads those two
' fields when it decides whether to write a log and whether to prune old ones first.
Imports SyveLin.NS_Signature
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' With ClassInterfaceType.None, COM callers reach only the three members implemented from
''' IClsAssinaXML; the shorter overloads and the logging methods are plain .NET members.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
Public Class ClsAssinaXML
    Implements IClsAssinaXML
    ''' <summary>
    ''' Copies the list box's selected value into CertSel whenever the box is clicked.
    ''' </summary>
    Private Sub list_click() Handles listCert.Click
        CertSel = listCert.SelectedValue
    End Sub

    Private WithEvents listCert As ListBox
    Private CertSel As String

    ''' <summary>
    ''' Configuration is read during construction, so a bad diaslog value makes creating the object
    ''' throw.
    ''' </summary>
    Public Sub New()
        leConfig()
    End Sub

    ''' <summary>
    ''' The inner overload catches its own exceptions and returns 1, and anything other than 0
    ''' becomes -1 here. So for this overload a signer failure returns -1, and 1 comes back only if
    ''' logging throws inside the inner catch.
    ''' </summary>
    Public Function AssinarArquivo(ByVal pEvento As String, ByVal pSerialNumber As String) As Integer
        Try
            If (AssinarArquivo(pEvento, pSerialNumber, "") = 0) Then
                Return 0
            End If
        Catch ex As Exception
            grava_evento(ex.Message)
            gravaLog(ex.Message)
            Return 1
        End Try

        Return -1
    End Function
    Public Function AssinarArquivo(ByVal pEvento As String, ByVal pSerialNumber As String, ByVal pUrl As String) As Integer Implements IClsAssinaXML.AssinarArquivo
        Dim retorno_assinatura As String
        retorno_assinatura = "-1"
        Try
            Dim obj As New NS_Signature.Assinar

            ' The signer's result is trimmed first, so a result of " 0 " also counts as success.
            retorno_assinatura = obj.AssinarArquivoXML(pEvento, pSerialNumber, pUrl).Trim

            If retorno_assinatura = "" Or retorno_assinatura = "0" Then
                Return 0
            End If
        Catch ex As Exception
            grava_evento(ex.Message)
            gravaLog(ex.Message)
            Return 1
        End Try

        Return -1
    End Function
    Public Function AssinarArquivoString(ByVal pEvento As String, ByVal pSerialNumber As String) As String
        Dim retorno_assinatura As String
        retorno_assinatura = "vai assinar..."
        Try
            retorno_assinatura = AssinarArquivoString(pEvento, pSerialNumber, "")
        Catch ex As Exception
            grava_evento(ex.Message)
            gravaLog(ex.Message)
            Return ex.Message
        End Try

        Return retorno_assinatura
    End Function
    ''' <summary>
    ''' Unlike the integer version, this returns the signer's text untrimmed, or the exception
    ''' message on failure, and logs only through grava_evento.
    ''' </summary>
    Public Function AssinarArquivoString(ByVal pEvento As String, ByVal pSerialNumber As String, ByVal pUrl As String) As String Implements IClsAssinaXML.AssinarArquivoString
        Dim retorno_assinatura As String
        retorno_assinatura = "vai assinar..."
        Try
            Dim obj As New NS_Signature.Assinar
            retorno_assinatura = obj.AssinarArquivoXML(pEvento, pSerialNumber, pUrl)
        Catch ex As Exception
            grava_evento(ex.Message)

            Return ex.Message
        End Try
        Return retorno_assinatura
    End Function
    ''' <summary>
    ''' Forwards with an empty URL and an empty filter, so the caller gets the list text or an
    ''' exception message.
    ''' </summary>
    Public Function LeCertificado(ByVal pRetorno As Short) As String
        Try
            Return LeCertificado(pRetorno, "", "")
        Catch ex As Exception
            gravaLog(ex.Message)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' pRetorno, pUrl and pFiltro are passed unchanged to GetCertificado; the result is the list
    ''' string or, on failure, the exception message.
    ''' </summary>
    Public Function LeCertificado(ByVal pRetorno As Short, ByVal pUrl As String, Optional ByVal pFiltro As String = "") As String Implements IClsAssinaXML.LeCertificado
        Dim list As String

        Try
            Dim obj As New NS_Signature.Assinar
            list = obj.GetCertificado(pRetorno, pUrl, pFiltro)

        Catch ex As Exception
            gravaLog(ex.Message)
            Return ex.Message
        End Try

        Return list

    End Function

    ''' <summary>
    ''' Does nothing unless geralog/gravalog was true in the config. When mdiasLog is positive, it
    ''' prunes old logs in the working folder before appending.
    ''' </summary>
    Public Sub gravaLog(ByVal pS As String)
        Try
            If Not mgeraLog Then Exit Sub
            If mdiasLog > 0 Then
                RemoveArquivosAntigos("")
            End If

            ' The name changes every second and uses the 12-hour "hh", so entries written at the
            ' same clock time in the morning and the evening append to one file. The name matches
            ' the SyveLin*log*.txt pattern that the cleanup searches for.
            Dim objWsw As New StreamWriter("SyveLinlog" & Now.ToString("yyyyMMddhhmmss") & ".txt", True)

            objWsw.Write("[" & Now.ToString("yyyy/MM/dd hh:mm:ss") & "]: " & pS & vbCrLf)

            objWsw.Close()

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub leConfig()
        Try
            Dim caminho As String
            ' The config sits beside the assembly, while the logs go to the process's working
            ' folder.
            caminho = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\SyveLin.config"

            ' These defaults apply when the file is missing or a key is absent.
            mgeraLog = False
            mdiasLog = 30

            If File.Exists(caminho) Then
                Dim vr As New StreamReader(caminho)
                Dim pR As String
                pR = "null"
                ' A blank line ends reading, so keys after it are ignored.
                Do Until pR = "" Or pR Is Nothing
                    pR = vr.ReadLine
                    If pR Is Nothing Then Exit Do
                    If pR.ToLower.Contains("geralog") Or pR.ToLower.Contains("gravalog") Then
                        ' Matching is case-insensitive but exact, so "GeraLog=True" enables
                        ' logging, while "geralog = true" leaves it False.
                        mgeraLog = (pR.ToLower.Replace("geralog=", "").Replace("gravalog=", "") = "true")
                    ElseIf pR.ToLower.Contains("diaslog") Then
                        ' For example "DiasLog=15" gives 15; a non-numeric value throws
                        ' InvalidCastException.
                        mdiasLog = CType(pR.ToLower.Replace("diaslog=", ""), Integer)
                    End If
                Loop
                vr.Close()
            Else
                ' If the config file is missing, one is created holding the default values.
                Dim vr As New StreamWriter(caminho, True)
                vr.WriteLine("geralog=False")
                vr.WriteLine("diaslog=30")
                vr.Close()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Dim mgeraLog As Boolean
    Dim mdiasLog As Integer

    ''' <summary>
    ''' Runs at most once a day. A SyveLin*.tmp marker written in the last 24 hours stops it;
    ''' otherwise old logs and all markers are deleted and a new marker is written.
    ''' </summary>
    Public Sub RemoveArquivosAntigos(ByVal SPathFile As String)

        Try

            'verifica se tem arquivo
            ' An empty path means the working folder.
            Dim nfo As New DirectoryInfo(If(SPathFile = "", ".", SPathFile))
            ' With no log files, it returns before checking markers, so no marker is written.
            If nfo.GetFiles("SyveLin*log*.txt").Length = 0 Then
                Exit Sub
            End If

            'verifica se o temp de controle foi criado hoje ou antes
            'verifica pela criação do primeiro aquivo de controle (assim evita de apagar o último)

            Dim arr As FileInfo() = nfo.GetFiles("SyveLin*.tmp")
            For i As Integer = 0 To arr.Length - 1
                Dim f As FileInfo = arr(i)

                ' Any single marker written within the last 24 hours is enough to skip cleanup.
                If f.LastWriteTime >= Now.AddDays(-1) Then
                    Exit Sub
                End If

            Next i

            'se passar aqui é porque tem que apagar os log's
            Dim arr1 As FileInfo() = nfo.GetFiles("SyveLin*log*.txt", SearchOption.TopDirectoryOnly)
            For i As Integer = 0 To arr1.Length - 1
                Dim f As FileInfo = arr1(i)
                ' With mdiasLog 30, a log last written 31 days ago is deleted and one written 29
                ' days ago is kept.
                If f.LastWriteTime < Now.AddDays(-1 * mdiasLog) Then
                    File.Delete(f.FullName)
                End If
            Next i

            'remove todos os arquivos temporários..
            Dim arr2 As FileInfo() = nfo.GetFiles("SyveLin*.tmp")

            ' Every marker is removed, so only the one written next remains to block the next 24
            ' hours.
            For i As Integer = 0 To arr2.Length - 1
                File.Delete(arr2(i).FullName)
            Next i

            'registra informando que apagou...
            File.WriteAllText(SPathFile & "SyveLin" _
                              & Now.ToString.Replace("/", "").Replace(":", "") & ".tmp", Now & "")

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The optional entry type is accepted but never used.
    ''' </summary>
    Public Sub grava_evento(ByVal pMessage As String, Optional ByVal icon As _
        System.Diagnostics.EventLogEntryType = EventLogEntryType.Information)

        Dim logName As String

        Try
            logName = "HWebService"
            Dim source As String = "HServices"
            Dim text As String = "WS: " & pMessage

            ' The method returns right after building these values, so the message is not written
            ' anywhere.
            Exit Sub

        Catch ex As Exception

        Finally
            logName = Nothing
        End Try

    End Sub
End Class
