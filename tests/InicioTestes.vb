Imports Galnelia.Comum

''' <summary>The start arguments that end with End, run as the built program itself.</summary>
Public Class InicioTestes

    Private Shared Sub Executa(ByVal Argumento As String)
        ' Its standard streams are its own, apart from those the test runner talks through.
        Dim inicio As New ProcessStartInfo("mono", "ConfiguradorBancoDeDados.exe " & Argumento) With {
            .WorkingDirectory = Application.StartupPath, .UseShellExecute = False,
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using programa As Process = Process.Start(inicio)
            Dim erros = programa.StandardError.ReadToEndAsync()
            programa.StandardOutput.ReadToEndAsync()
            If Not programa.WaitForExit(120000) Then programa.Kill()
            Assert.True(programa.HasExited AndAlso programa.ExitCode = 0, erros.Result)
        End Using
    End Sub

    <Fact>
    Public Sub ForcaSqlCe_CriaOBancoEDepoisOAtualiza()
        IO.File.Delete(Janelas.CaminhoApp & "GalneliaAcessoNet.sdf")
        IO.File.Delete(ARQUIVO_INI)

        Executa("-forcasqlce")
        Dim dados = CarregaIni()
        Assert.Equal(TiposBancoDeDados.SqlServerCE, dados.TipoBancoDados)
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))

        Consulta(dados, "UPDATE configs SET valor = '1'")
        Executa("-forcasqlce")
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub S_AtualizaOBancoDoIni()
        Dim dados = CriaBancoSqlServer()
        Consulta(dados, "UPDATE configs SET valor = '1'")

        Executa("-S")
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
    End Sub
End Class
