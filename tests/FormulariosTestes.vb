Public Class FormulariosTestes

    <Fact>
    Public Sub Procurar_AchaOProximoEOPrimeiro_OuDizNaoEncontrado()
        Using janela As New Form, janelas As New Janelas
            Dim grade As New DataGridView With {.Dock = DockStyle.Fill}
            janela.Controls.Add(grade)
            janela.Show()
            grade.Columns.Add("a", "a")
            grade.Columns.Add("b", "b")
            grade.Rows.Add("alfa", "beta")
            grade.Rows.Add("gama", "Alfa")
            grade.CurrentCell = grade.Rows(0).Cells(0)

            Using procura As New frmPROCURA(grade)
                procura.Show()
                Janelas.Controle(Of TextBox)(procura, "txtPROCURA").Text = "ALFA"
                Janelas.Clica(procura, "btnPROCURAR")
                Assert.Equal({1, 1}, {grade.CurrentCell.RowIndex, grade.CurrentCell.ColumnIndex})

                Janelas.Controle(Of RadioButton)(procura, "optPRIMEIRA").Checked = True
                Janelas.Clica(procura, "btnPROCURAR")
                Assert.Equal({0, 0}, {grade.CurrentCell.RowIndex, grade.CurrentCell.ColumnIndex})

                Janelas.Controle(Of TextBox)(procura, "txtPROCURA").Text = "zeta"
                Janelas.Clica(procura, "btnPROCURAR")
                Janelas.Espera(300)
                Assert.Equal({"Não encontrado"}, janelas.Mensagens)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AdicionaLinha_TrocaOsDoisTextosDeFalhaConhecidos()
        Using resultados As New frmRESULTADOS
            resultados.AdicionaLinha("USE banco", "Falha ao conectar com banco de dados: recusada")
            resultados.AdicionaLinha("CREATE DATABASE banco", "Erro: Banco de dados já existente (banco)")
            resultados.AdicionaLinha("SELECT" & vbCrLf & "1", "1 registro(s)" & vbLf)
            resultados.Show()

            Dim grade = Janelas.Controle(Of DataGridView)(resultados, "dgvRESULTADO")
            Assert.Equal({"Falha ao conectar com o banco de dados", "Banco de dados já existente", "1 registro(s)"},
                         grade.Rows.Cast(Of DataGridViewRow).Select(Function(l) CStr(l.Cells(1).Value)))
        End Using
    End Sub

    <Fact>
    Public Sub ProcurarArquivos_PreenchemOCampoDeCadaUm()
        Dim arquivo As String = IO.Path.Combine(Application.StartupPath, NomeNovo("escolhido") & ".fdb")
        Using assistente As New frmASSISTENTE, config As New frmCONFIG, janelas As New Janelas
            assistente.Show()
            Janelas.Clica(assistente, "btnINICIAR")
            Janelas.Controle(Of ComboBox)(assistente, "cboTIPO_DB").SelectedIndex = 2
            config.Show()
            Janelas.Controle(Of ComboBox)(config, "cboTIPO_DB").SelectedIndex = 2

            For Each campo In {New With {.Janela = CType(assistente, Form), .Botao = "btnPROCURAR_BANCO", .Texto = "txtNOME_BANCO"},
                               New With {.Janela = CType(config, Form), .Botao = "btnPROCURAR_BANCO", .Texto = "txtNOME_BANCO"},
                               New With {.Janela = CType(config, Form), .Botao = "btnPROCURAR_NBACKUP", .Texto = "txtCAMINHO_NBACKUP"}}
                janelas.Quando("DialogForm", Sub(dialogo) Janelas.EscolheArquivo(dialogo, arquivo))
                Janelas.Clica(campo.Janela, campo.Botao)
                Assert.Equal(arquivo, Janelas.Controle(Of TextBox)(campo.Janela, campo.Texto).Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ListaDeServidores_SemEnumeradorDizQueNaoLeuECancelarFecha()
        Using config As New frmCONFIG, janelas As New Janelas
            config.Show()
            Dim servidor = Janelas.Controle(Of TextBox)(config, "txtSERVIDOR")
            servidor.Text = "anterior"
            Dim aviso As String = Nothing
            janelas.Quando("frmLISTA_DB", Sub(lista)
                                              aviso = Janelas.Controle(Of Label)(lista, "lblMENSAGEM").Text
                                              Janelas.Clica(lista, "btnCANCELAR")
                                          End Sub)
            Janelas.Clica(config, "btnLISTA_DB")
            ' Mono has no SqlDataSourceEnumerator.
            Assert.Equal("Não foi possível ler a lista de servidores", aviso)
            Assert.Equal("anterior", servidor.Text)
        End Using
    End Sub
End Class
