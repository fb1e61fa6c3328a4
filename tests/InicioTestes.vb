Imports Galnelia.Comum

''' <summary>The start arguments that end with End, run as the built program itself.</summary>
Public Class InicioTestes

    Private Shared Function Executa(ByVal Argumento As String) As Integer
        Dim inicio As New ProcessStartInfo("mono", "ConfiguradorBancoDeDados.exe " & Argumento) With {.WorkingDirectory = Application.StartupPath, .UseShellExecute = False}
        Using programa As Process = Process.Start(inicio)
            Assert.True(programa.WaitForExit(120000))
            Return programa.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub ForcaSqlCe_CriaOBancoEDepoisOAtualiza()
        IO.File.Delete(Janelas.CaminhoApp & "GalneliaAcessoNet.sdf")
        IO.File.Delete(ARQUIVO_INI)

        Assert.Equal(0, Executa("-forcasqlce"))
        Dim dados = CarregaIni()
        Assert.Equal(TiposBancoDeDados.SqlServerCE, dados.TipoBancoDados)
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))

        Consulta(dados, "UPDATE configs SET valor = '1'")
        Assert.Equal(0, Executa("-forcasqlce"))
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub S_AtualizaOBancoDoIni()
        Dim dados = CriaBancoSqlServer()
        Consulta(dados, "UPDATE configs SET valor = '1'")

        Assert.Equal(0, Executa("-S"))
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
    End Sub
End Class
