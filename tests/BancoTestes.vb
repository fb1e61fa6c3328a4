Imports Galnelia.Comum

Public Class BancoTestes

    ''' <summary>
    ''' Clicks one of frmCONFIG's links that open frmEXEC_SCRIPT there: Iniciar, Ver resultados and
    ''' Fechar, as a person would; checks that the link disposed it, and returns what frmRESULTADOS
    ''' listed, a line a command.
    ''' </summary>
    Private Shared Function ExecutaPeloFrmCONFIG(ByVal Config As frmCONFIG, ByVal Link As String, ByVal janelas As Janelas, Optional ByVal Cancelar As Boolean = False) As List(Of String)
        Dim linhas As New List(Of String)
        Dim janela As Form = Nothing
        janelas.Quando("frmEXEC_SCRIPT", Sub(execucao)
                                             janela = execucao
                                             Janelas.Clica(execucao, "btnINICIAR")
                                             Janelas.Clica(execucao, "btnVER_RESULTADOS")
                                             Janelas.Clica(execucao, "btnFECHAR")
                                         End Sub)
        If Cancelar Then
            janelas.Quando("frmEXEC_SCRIPT", Sub(execucao)
                                                 Janelas.Espera(500)
                                                 Janelas.Clica(execucao, "btnCANCELAR")
                                             End Sub)
        End If
        janelas.Quando("frmRESULTADOS", Sub(resultados)
                                            For Each linha As DataGridViewRow In Janelas.Controle(Of DataGridView)(resultados, "dgvRESULTADO").Rows
                                                linhas.Add(linha.Cells(0).Value & " | " & linha.Cells(1).Value)
                                            Next
                                            resultados.Close()
                                        End Sub)
        Janelas.Clica(Config, Link)
        Assert.True(janela.IsDisposed)
        Return linhas
    End Function

    <Fact>
    Public Sub TestarConexao_ConsegueNoBancoCriado_EFalhaComSenhaErrada()
        CriaPeloAssistente(2, "localhost", Janelas.CaminhoApp & NomeNovo("teste") & ".fdb")

        Using config As New frmCONFIG, janelas As New Janelas
            config.Show()
            Janelas.Clica(config, "lnkTESTAR_CONEXAO")
            Janelas.Controle(Of TextBox)(config, "txtSENHA").Text = "errada"
            Janelas.Clica(config, "lnkTESTAR_CONEXAO")
            Janelas.Espera(300)
            Assert.Equal({"Teste de conexão realizado com êxito", "Falha ao conectar com o banco de dados"}, janelas.Mensagens)
        End Using
    End Sub

    <Fact>
    Public Sub TestarConexao_OracleMicrosoftAvisaQuandoAsFotosNaoSaoBinarias()
        CriaPeloAssistente(1, NomeNovo("oracle"), Provedor:=0)

        Using config As New frmCONFIG, janelas As New Janelas
            config.Show()
            Janelas.Clica(config, "lnkTESTAR_CONEXAO")
            Consulta(CarregaIni(), "DROP TABLE arquivo_fotos")
            Consulta(CarregaIni(), "CREATE TABLE arquivo_fotos (dados VARCHAR2(10))")
            Janelas.Clica(config, "lnkTESTAR_CONEXAO")
            Janelas.Espera(300)
            Assert.Equal(3, janelas.Mensagens.Count)
            Assert.Equal({"Teste de conexão realizado com êxito", "Teste de conexão realizado com êxito"}, janelas.Mensagens.Take(2))
            Assert.StartsWith("O provedor escolhido", janelas.Mensagens(2))
        End Using
    End Sub

    <Fact>
    Public Sub AtualizarBanco_RodaOScript_EVerResultadosListaSeusComandos()
        Dim dados = CriaBancoSqlServer()
        Consulta(dados, "UPDATE configs SET valor = '1'")

        Using config As New frmCONFIG, janelas As New Janelas
            config.Show()
            Dim linhas = ExecutaPeloFrmCONFIG(config, "lnkATUALIZAR_BANCO_DE_DADOS", janelas)
            Assert.Equal({"USE [" & dados.NomeBanco & "] | Comando executado com êxito",
                          "UPDATE configs SET valor = '2' WHERE codigo = 1 | Comando executado com êxito"}, linhas)
            Assert.Equal({"Processo concluído com êxito"}, janelas.Mensagens)
        End Using
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub CriarBanco_QueJaExiste_DizIssoENaoSalva()
        CriaBancoSqlServer()

        Using config As New frmCONFIG, janelas As New Janelas
            config.Show()
            Janelas.Controle(Of ComboBox)(config, "cboAUTENTICACAO").SelectedIndex = 1
            Dim linhas = ExecutaPeloFrmCONFIG(config, "lnkCRIAR_BANCO_DE_DADOS", janelas)
            Assert.Contains("Banco de dados já existente", linhas(0))
        End Using
        Assert.True(CarregaIni().SQLServerAutenticacaoWindows)
    End Sub

    ''' <summary>A query that runs until it is cancelled.</summary>
    Private Const CONSULTA_LONGA As String = "WITH RECURSIVE c(x) AS (SELECT 1 UNION ALL SELECT x + 1 FROM c WHERE x < 2000000000) SELECT count(*) FROM c"

    <Fact>
    Public Sub Cancelar_ParaAExecucao_SemDizerQueConcluiu()
        Dim dados = CriaBancoSqlServer()
        Dim script As String = Janelas.CaminhoApp & "scripts\SQL Server\2 - atualiza SQL SERVER.sql"
        Dim original As String = IO.File.ReadAllText(script)
        Dim linhas As List(Of String)
        Dim mensagens As List(Of String)
        Try
            IO.File.WriteAllText(script, CONSULTA_LONGA & vbCrLf & "GO" & vbCrLf & "UPDATE configs SET valor = '3'")
            Using config As New frmCONFIG, janelas As New Janelas
                config.Show()
                linhas = ExecutaPeloFrmCONFIG(config, "lnkATUALIZAR_BANCO_DE_DADOS", janelas, Cancelar:=True)
                mensagens = janelas.Mensagens
            End Using
        Finally
            IO.File.WriteAllText(script, original)
        End Try
        Assert.Equal(" | Execução cancelada", linhas.Last())
        Assert.Empty(mensagens)
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub CriarBanco_IniciadoDeNovoDepoisDeCancelar_TambemAtualiza()
        Dim script As String = Janelas.CaminhoApp & "scripts\Oracle\1 - criacao ORACLE.sql"
        Dim original As String = IO.File.ReadAllText(script)
        Try
            IO.File.WriteAllText(script, CONSULTA_LONGA)
            Using config As New frmCONFIG, janelas As New Janelas
                config.Show()
                Janelas.Controle(Of ComboBox)(config, "cboTIPO_DB").SelectedIndex = 1
                Janelas.Controle(Of TextBox)(config, "txtSERVIDOR").Text = NomeNovo("oracle")
                Janelas.Controle(Of TextBox)(config, "txtUSUARIO").Text = "usuario"
                ' Cancelled, then started again on the script as it was.
                janelas.Quando("frmEXEC_SCRIPT", Sub(execucao)
                                                     Janelas.Clica(execucao, "btnINICIAR")
                                                     IO.File.WriteAllText(script, original)
                                                     Janelas.Clica(execucao, "btnINICIAR")
                                                     Janelas.Clica(execucao, "btnFECHAR")
                                                 End Sub)
                janelas.Quando("frmEXEC_SCRIPT", Sub(execucao)
                                                     Janelas.Espera(500)
                                                     Janelas.Clica(execucao, "btnCANCELAR")
                                                 End Sub)
                Janelas.Clica(config, "lnkCRIAR_BANCO_DE_DADOS")
            End Using
        Finally
            IO.File.WriteAllText(script, original)
        End Try
        Assert.Equal("2", Consulta(CarregaIni(), "select valor from configs").Rows(0)(0))
    End Sub
End Class
