Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

''' <summary>Starts the WSH stand-in (stubs/WSH) on a free loopback port.</summary>
Public Class ServidorWSH
    Implements IDisposable

    Public ReadOnly Url As String
    Private ReadOnly processo As Process

    Public Sub New()
        ' Port 0 lets the system pick a free port. The port is read and the listener released so
        ' that the server process can bind it.
        Dim livre As New TcpListener(IPAddress.Loopback, 0)
        livre.Start()
        Dim porta As Integer = CType(livre.LocalEndpoint, IPEndPoint).Port
        livre.Stop()
        Url = "http://127.0.0.1:" & porta
        ' Runs WSH.exe from the test output folder under mono, passing the port as its only
        ' argument.
        processo = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WSH.exe") & """ " & porta) With {.UseShellExecute = False})
        ' Polls with up to 100 tries, 100 ms apart (about 10 seconds), until a TCP connect
        ' succeeds. If none succeeds, the constructor still returns and the tests fail on their
        ' calls to Url.
        For tentativa As Integer = 1 To 100
            Try
                Using cliente As New TcpClient("127.0.0.1", porta)
                End Using
                Exit For
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        processo.Kill()
    End Sub
End Class

''' <summary>
''' As a class fixture, one ServidorWSH is created for all tests of this class and disposed after
''' the last one.
''' </summary>
Public Class RemotoTests
    Implements IClassFixture(Of ServidorWSH)

    Private ReadOnly url As String

    Public Sub New(ByVal servidor As ServidorWSH)
        url = servidor.Url
    End Sub

    <Fact>
    Public Sub AssinaPeloServico()
        Dim arquivo As String = EscreveEvento("22222222000122")
        ' Passing url routes signing through the service. Both cases expect the same outcome as
        ' local signing.
        Assert.Equal(0, New ClsAssinaXML().AssinarArquivo(arquivo, "00", url))
        Assert.True(AssinadoPor(arquivo, Certificado("EMPRESA Y")))

        arquivo = EscreveEvento("33333333000133")
        Assert.Equal(-1, New ClsAssinaXML().AssinarArquivo(arquivo, "00", url))
        Assert.False(AssinadoPor(arquivo, Certificado("EMPRESA Y")))
    End Sub

    ''' <summary>Opens LeCertificado's dialog and, once it shows, does acao on it.</summary>
    Private Function LeCertificadoComDialogo(ByVal acao As Action(Of Form)) As String
        ' The test thread stays inside LeCertificado while its form is open. A helper thread
        ' therefore waits for the first open form to become visible, then runs acao on the form's
        ' own thread through Invoke.
        Dim ajudante As New Thread(Sub()
                                       Do While Application.OpenForms.Count = 0 OrElse Not Application.OpenForms(0).Visible
                                           Thread.Sleep(100)
                                       Loop
                                       Dim frm As Form = Application.OpenForms(0)
                                       frm.Invoke(Sub() acao(frm))
                                   End Sub)
        ' Marked as background so the helper cannot keep the process alive if no form ever shows.
        ajudante.IsBackground = True
        ajudante.Start()
        ' Passes pRetorno 0 and the service url, with no filter.
        Return New ClsAssinaXML().LeCertificado(0, url)
    End Function

    <Fact>
    Public Sub EscolheCertificadoDoServico()
        ' The dialog lists the service's entries; its X button closes it and the whole list comes back.
        Dim listados As Integer
        Dim lista As String = LeCertificadoComDialogo(Sub(frm)
                                                          listados = frm.Controls.OfType(Of ListView).First.Items.Count
                                                          frm.Controls.OfType(Of Panel).First.Controls.OfType(Of Button).First(Function(b) b.Text = "X").PerformClick()
                                                      End Sub)
        Assert.Equal(2, listados)
        Dim entradas() As String = lista.Split(Chr(10))
        ' The two entries plus the empty string after the final LF give 3 parts.
        Assert.Equal(3, entradas.Length)
        Assert.Contains(entradas, Function(e) e.StartsWith("PJ=11111111000111RZ=EMPRESA XDV="))
        Assert.Contains(entradas, Function(e) e.StartsWith("PJ=22222222000122RZ=EMPRESA YDV="))

        ' Selecting an entry returns it unchanged.
        Dim escolhido As String = LeCertificadoComDialogo(Sub(frm) frm.Controls.OfType(Of ListView).First.Items(1).Selected = True)
        Assert.Equal(entradas(1), escolhido)
    End Sub

End Class
