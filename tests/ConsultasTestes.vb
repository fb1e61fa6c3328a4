Imports System.IO
Imports System.Reflection

Public Class ConsultasTestes

    ''' <summary>
    ''' frmCONFIG on the saved settings, with the query panel shown as btnCONSULTAS_SQL shows it after
    ''' the technical password, which no test can pass.
    ''' </summary>
    Private Shared Function AbrePainel() As frmCONFIG
        Dim config As New frmCONFIG
        config.Show()
        Janelas.Controle(Of Control)(config, "pnlCONFIG").Visible = False
        Janelas.Controle(Of Control)(config, "pnlCONSULTAS").Visible = True
        Return config
    End Function

    Private Shared Sub Executa(ByVal Config As frmCONFIG, ByVal Script As String)
        Janelas.Controle(Of RichTextBox)(Config, "txtSCRIPT").Text = Script
        Janelas.Clica(Config, "btnEXECUTAR")
    End Sub

    Private Shared Sub Tecla(ByVal Alvo As Control, ByVal Teclas As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Alvo, {New KeyEventArgs(Teclas)})
    End Sub

    Private Shared Function Celula(ByVal Config As frmCONFIG, ByVal Coluna As Integer) As Object
        Return Janelas.Controle(Of DataGridView)(Config, "dgvRESULTADO").Rows(0).Cells(Coluna).Value
    End Function

    Private Shared Function Caminho(ByVal Extensao As String) As String
        Return Path.Combine(Application.StartupPath, NomeNovo("arquivo") & Extensao)
    End Function

    <Fact>
    Public Sub ConsultasSql_PedeASenhaTecnicaE_RecusadaNaoAbreOPainel()
        Using config As New frmCONFIG, janelas As New Janelas
            config.Show()
            janelas.Quando("frmSENHA_TECNICA", Sub(senha)
                                                   senha.Controls.OfType(Of TextBox).Single().Text = "masterkey"
                                                   senha.Controls.OfType(Of Button).Single().PerformClick()
                                               End Sub)
            Janelas.Clica(config, "btnCONSULTAS_SQL")
            Assert.Equal({"Senha técnica inválida"}, janelas.Mensagens)
            Assert.False(Janelas.Controle(Of Control)(config, "pnlCONSULTAS").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub F5_RodaAConsultaNoFirebirdEMostraSuasLinhas()
        CriaPeloAssistente(2, "localhost", Janelas.CaminhoApp & NomeNovo("consultas") & ".fdb")

        Using config As frmCONFIG = AbrePainel()
            Dim script = Janelas.Controle(Of RichTextBox)(config, "txtSCRIPT")
            script.Text = "select codigo, valor from configs"
            Tecla(script, Keys.F5)

            Assert.True(Janelas.Controle(Of DataGridView)(config, "dgvRESULTADO").Visible)
            Assert.Equal({1, "2"}, {Celula(config, 0), Celula(config, 1)})
            Assert.Contains("1 registro(s) retornado(s)", Janelas.Controle(Of RichTextBox)(config, "txtRESULTADO").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Executar_EscreveOErroDeUmComandoEmVermelho()
        CriaBancoSqlServer()

        Using config As frmCONFIG = AbrePainel()
            Executa(config, "select * from nao_existe")

            Dim mensagens = Janelas.Controle(Of RichTextBox)(config, "txtRESULTADO")
            Assert.Contains("nao_existe", mensagens.Text)
            Assert.False(Janelas.Controle(Of DataGridView)(config, "dgvRESULTADO").Visible)
            mensagens.Select(mensagens.Text.IndexOf("nao_existe"), 3)
            Assert.Equal(System.Drawing.Color.Red.ToArgb(), mensagens.SelectionColor.ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub Executar_MostraUmValorBinarioComoHexDeSeusBytes()
        Consulta(CriaBancoSqlServer(), "INSERT INTO arquivo_fotos (codigo, dados) VALUES (1, X'FF0AD8')")

        Using config As frmCONFIG = AbrePainel()
            Executa(config, "select dados from arquivo_fotos")
            Assert.Equal("0xFF0AD8", Celula(config, 0))
        End Using
    End Sub

    <Fact>
    Public Sub Executar_RodaSoOTrechoSelecionado()
        CriaBancoSqlServer()

        Using config As frmCONFIG = AbrePainel()
            Dim script = Janelas.Controle(Of RichTextBox)(config, "txtSCRIPT")
            script.Text = "UPDATE configs SET valor = '9'" & vbLf & "select valor from configs"
            script.Select(script.Text.IndexOf("select"), "select valor from configs".Length)
            Janelas.Clica(config, "btnEXECUTAR")
            Assert.Equal("2", Celula(config, 0))
        End Using
    End Sub

    <Fact>
    Public Sub Cancelar_ParaUmScriptLongo()
        Dim dados = CriaBancoSqlServer()

        Using config As frmCONFIG = AbrePainel(), janelas As New Janelas
            janelas.Quando("frmCONFIG", Sub(janela)
                                            Janelas.Espera(500)
                                            Janelas.Clica(janela, "btnCANCELAR")
                                        End Sub)
            Executa(config, "WITH RECURSIVE c(x) AS (SELECT 1 UNION ALL SELECT x + 1 FROM c WHERE x < 2000000000) SELECT count(*) FROM c" &
                            vbLf & "GO" & vbLf & "UPDATE configs SET valor = '3'")
            Assert.Contains("Execução cancelada", Janelas.Controle(Of RichTextBox)(config, "txtRESULTADO").Text)
        End Using
        Assert.Equal("2", Consulta(dados, "select valor from configs").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub AbrirESalvar_GravamUmCRLFPorLinha()
        Dim aberto As String = Caminho(".sql"), salvo As String = Caminho(".sql")
        IO.File.WriteAllText(aberto, "select 1" & vbCrLf & "GO" & vbCrLf & "select 'configuração'" & vbCrLf, System.Text.Encoding.Default)

        Using config As frmCONFIG = AbrePainel(), janelas As New Janelas
            janelas.Quando("DialogForm", Sub(dialogo) Janelas.EscolheArquivo(dialogo, aberto))
            Janelas.Clica(config, "btnABRIR_SCRIPT")
            janelas.Quando("DialogForm", Sub(dialogo) Janelas.EscolheArquivo(dialogo, salvo))
            Janelas.Clica(config, "btnSALVAR_SCRIPT")
        End Using
        Assert.Equal(IO.File.ReadAllBytes(aberto), IO.File.ReadAllBytes(salvo))
    End Sub

    <Fact>
    Public Sub SalvarResultados_GradeComoXmlEMensagensComoRtf()
        CriaBancoSqlServer()
        Dim xml As String = Caminho(".xml"), rtf As String = Caminho(".rtf")

        Using config As frmCONFIG = AbrePainel(), janelas As New Janelas
            Executa(config, "select valor from configs")
            janelas.Quando("DialogForm", Sub(dialogo) Janelas.EscolheArquivo(dialogo, xml))
            Janelas.Clica(config, "btnSALVAR_RESULTADO")
            Executa(config, "UPDATE configs SET valor = '3'")
            janelas.Quando("DialogForm", Sub(dialogo) Janelas.EscolheArquivo(dialogo, rtf))
            Janelas.Clica(config, "btnSALVAR_RESULTADO")
        End Using
        Assert.Contains("<valor>2</valor>", File.ReadAllText(xml))
        Assert.StartsWith("{\rtf", File.ReadAllText(rtf))
        Assert.Contains("Comando executado com", File.ReadAllText(rtf))
    End Sub

    <Fact>
    Public Sub CtrlF_AchaUmaCelulaDaGrade()
        CriaBancoSqlServer()

        Using config As frmCONFIG = AbrePainel(), janelas As New Janelas
            Executa(config, "select codigo, valor from configs")
            janelas.Quando("frmPROCURA", Sub(procura)
                                             Janelas.Controle(Of TextBox)(procura, "txtPROCURA").Text = "2"
                                             Janelas.Clica(procura, "btnPROCURAR")
                                             procura.Close()
                                         End Sub)
            Tecla(config, Keys.Control Or Keys.F)
            Assert.Equal(1, Janelas.Controle(Of DataGridView)(config, "dgvRESULTADO").CurrentCell.ColumnIndex)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurarConexao_VoltaAoPainelDeConfiguracao()
        Using config As frmCONFIG = AbrePainel()
            Janelas.Clica(config, "btnCONFIGURAR_CONEXAO")
            Assert.True(Janelas.Controle(Of Control)(config, "pnlCONFIG").Visible)
            Assert.False(Janelas.Controle(Of Control)(config, "pnlCONSULTAS").Visible)
        End Using
    End Sub
End Class
