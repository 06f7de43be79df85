Imports System.IO
Imports Xunit

Public Class LogTests

    ''' <summary>
    ''' SyveLin.config sits beside the assembly that holds ClsAssinaXML, not in the working folder.
    ''' Each test that writes it must therefore delete it afterwards.
    ''' </summary>
    Private ReadOnly config As String = Path.Combine(Path.GetDirectoryName(GetType(ClsAssinaXML).Assembly.Location), "SyveLin.config")

    ''' <summary>
    ''' Creates an empty log and sets its last-write time back by dias days, which is the age the
    ''' cleanup is expected to judge by.
    ''' </summary>
    Private Shared Sub LogAntigo(ByVal nome As String, ByVal dias As Integer)
        File.WriteAllText(nome, "")
        File.SetLastWriteTime(nome, Now.AddDays(-dias))
    End Sub

    <Fact>
    Public Sub GravaLogEApagaLogsAntigos()
        File.WriteAllText(config, "geralog=true" & vbCrLf & "diaslog=30" & vbCrLf)
        Try
            NovaPastaDeTrabalho()
            ' With diaslog=30, the 40-day file is past the limit and the 10-day one is not.
            LogAntigo("SyveLinlog_40dias.txt", 40)
            LogAntigo("SyveLinlog_10dias.txt", 10)
            Dim obj As New ClsAssinaXML
            obj.gravaLog("texto")

            Assert.False(File.Exists("SyveLinlog_40dias.txt"))
            Assert.True(File.Exists("SyveLinlog_10dias.txt"))
            Assert.Single(Directory.GetFiles(".", "SyveLin*.tmp"))
            ' The new log is named SyveLinlog2..., a pattern the backdated SyveLinlog_ names never
            ' match. Only logs that gravaLog wrote are searched for the "]: texto" line.
            Assert.Contains(Directory.GetFiles(".", "SyveLinlog2*.txt"), Function(f) File.ReadAllText(f).Contains("]: texto"))

            ' The marker just written stops a second cleanup on the same day.
            LogAntigo("SyveLinlog_41dias.txt", 41)
            obj.gravaLog("outro")
            Assert.True(File.Exists("SyveLinlog_41dias.txt"))
        Finally
            ' Deleting the config in Finally keeps logging off for the tests that follow, even
            ' when an assertion fails.
            File.Delete(config)
        End Try
    End Sub

    <Fact>
    Public Sub SemConfigCriaPadraoENaoGrava()
        File.Delete(config)
        NovaPastaDeTrabalho()
        Dim obj As New ClsAssinaXML
        ' With no config present, constructing ClsAssinaXML is expected to write this two-line
        ' default, which turns logging off.
        Assert.Equal({"geralog=False", "diaslog=30"}, File.ReadAllLines(config))
        obj.gravaLog("texto")
        Assert.Empty(Directory.GetFiles(".", "SyveLinlog*.txt"))
    End Sub

    <Fact>
    Public Sub GravaLogOldAcrescentaOTexto()
        NovaPastaDeTrabalho()
        ' Under MONO_IOMAP=all, "C:\log.txt" lands in a folder named "C:" of the working folder.
        Directory.CreateDirectory("C:")
        ' The two calls append with no separator, so "um " and "dois" give "um dois".
        PubFunctions.gravaLog_old("um ")
        PubFunctions.gravaLog_old("dois")
        Assert.Equal("um dois", File.ReadAllText(Path.Combine("C:", "log.txt")))
    End Sub

End Class
