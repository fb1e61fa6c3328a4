Imports Galnelia.Comum

Public Class AssistenteTestes

    <Fact>
    Public Sub Configurar_AbreOFrmCONFIGEFechaOAssistente()
        Dim assistente As New frmASSISTENTE
        assistente.Show()
        Janelas.Controle(Of RadioButton)(assistente, "rdbUTILIZAR").Checked = True
        Janelas.Clica(assistente, "btnINICIAR")

        Dim config As frmCONFIG = Application.OpenForms.OfType(Of frmCONFIG)().Single()
        Assert.True(config.Visible)
        Assert.True(assistente.IsDisposed)
        config.Close()
    End Sub

    <Fact>
    Public Sub TrocarOMotor_PreencheOsPadroesDeCada()
        Using assistente As New frmASSISTENTE
            assistente.Show()
            Janelas.Clica(assistente, "btnINICIAR")
            Dim tipo = Janelas.Controle(Of ComboBox)(assistente, "cboTIPO_DB")
            Dim usuario = Janelas.Controle(Of TextBox)(assistente, "txtUSUARIO")
            Dim senha = Janelas.Controle(Of TextBox)(assistente, "txtSENHA")
            Dim nome = Janelas.Controle(Of TextBox)(assistente, "txtNOME_BANCO")

            tipo.SelectedIndex = 2
            Assert.Equal({"sysdba", "masterkey", Janelas.CaminhoApp & "GalneliaAcessoNet.fdb"}, {usuario.Text, senha.Text, nome.Text})

            tipo.SelectedIndex = 3
            Assert.Equal({"", "", "GalneliaAcessoNet.sdf"}, {usuario.Text, senha.Text, nome.Text})
            Assert.False(usuario.Enabled Or senha.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Iniciar_CriaOBancoNoFirebirdESalvaAConexao()
        Dim arquivo As String = Janelas.CaminhoApp & NomeNovo("assistente") & ".fdb"

        Assert.True(CriaPeloAssistente(2, "localhost", arquivo).IsDisposed)

        Dim dados = CarregaIni()
        Assert.Equal(TiposBancoDeDados.Firebird, dados.TipoBancoDados)
        Assert.Equal(arquivo, dados.NomeBanco)
        ' Created, then updated right after.
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
        Assert.Empty(Consulta(dados, "select dados from arquivo_fotos").Rows)
    End Sub

    <Fact>
    Public Sub Iniciar_CriaNoSqlServer_EOMesmoBancoDeNovoFalhaSemSalvar()
        Dim nome As String = NomeNovo("assistente")

        Assert.True(CriaPeloAssistente(0, "localhost\SQLEXPRESS", nome).IsDisposed)
        Assert.Equal("2", Consulta(CarregaIni(), "select valor from configs").Rows(0)(0))

        Dim denovo As frmASSISTENTE = CriaPeloAssistente(0, "localhost\SQLEXPRESS", nome)
        Assert.False(denovo.IsDisposed)
        Assert.False(IO.File.Exists(ARQUIVO_INI))
        denovo.Close()
    End Sub

    <Fact>
    Public Sub Iniciar_SemOScriptDeCriacao_FalhaSemSalvar()
        Dim script As String = Janelas.CaminhoApp & "scripts\SQL Server\1 - criacao SQL SERVER.sql"
        IO.File.Move(script, script & ".bak")
        Try
            Dim assistente As frmASSISTENTE = CriaPeloAssistente(0, "localhost\SQLEXPRESS", NomeNovo("assistente"))
            Assert.False(assistente.IsDisposed)
            Assert.False(IO.File.Exists(ARQUIVO_INI))
            assistente.Close()
        Finally
            IO.File.Move(script & ".bak", script)
        End Try
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub Iniciar_SalvaOProvedorOracleQueOFrmCONFIGMostra(ByVal Provedor As Integer)
        Assert.True(CriaPeloAssistente(1, NomeNovo("oracle"), Provedor:=Provedor).IsDisposed)

        Using config As New frmCONFIG
            config.Show()
            Assert.Equal(1, Janelas.Controle(Of ComboBox)(config, "cboTIPO_DB").SelectedIndex)
            Assert.Equal(Provedor, Janelas.Controle(Of ComboBox)(config, "cboAUTENTICACAO").SelectedIndex)
        End Using
    End Sub
End Class
