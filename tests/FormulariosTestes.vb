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
End Class
