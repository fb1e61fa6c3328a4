Imports Galnelia.Comum

Public Class ConfigTestes

    Private Shared Function Campos(ByVal Config As frmCONFIG) As String()
        Return {Janelas.Controle(Of ComboBox)(Config, "cboTIPO_DB").SelectedIndex.ToString(),
                Janelas.Controle(Of ComboBox)(Config, "cboAUTENTICACAO").SelectedIndex.ToString(),
                Janelas.Controle(Of TextBox)(Config, "txtSERVIDOR").Text,
                Janelas.Controle(Of TextBox)(Config, "txtUSUARIO").Text,
                Janelas.Controle(Of TextBox)(Config, "txtSENHA").Text,
                Janelas.Controle(Of TextBox)(Config, "txtNOME_BANCO").Text,
                Janelas.Controle(Of TextBox)(Config, "txtCAMINHO_NBACKUP").Text}
    End Function

    <Theory>
    <InlineData(0, 0)>
    <InlineData(1, 0)>
    <InlineData(1, 1)>
    <InlineData(2, -1)>
    <InlineData(3, -1)>
    Public Sub Salvar_EUmNovoFrmCONFIGCarregaDeVolta(ByVal Tipo As Integer, ByVal Autenticacao As Integer)
        IO.File.Delete(ARQUIVO_INI)
        Dim salvos As String()
        Using config As New frmCONFIG, janelas As New Janelas
            config.Show()
            Janelas.Controle(Of ComboBox)(config, "cboTIPO_DB").SelectedIndex = Tipo
            If Autenticacao >= 0 Then Janelas.Controle(Of ComboBox)(config, "cboAUTENTICACAO").SelectedIndex = Autenticacao
            If Tipo <> 3 Then Janelas.Controle(Of TextBox)(config, "txtSERVIDOR").Text = "servidor"
            For Each campo As String In {"txtUSUARIO", "txtSENHA"}
                Dim texto = Janelas.Controle(Of TextBox)(config, campo)
                If texto.Enabled Then texto.Text = campo
            Next
            If Tipo = 2 Then Janelas.Controle(Of TextBox)(config, "txtCAMINHO_NBACKUP").Text = "/opt/firebird/nbackup"
            If Tipo <> 1 Then Janelas.Controle(Of TextBox)(config, "txtNOME_BANCO").Text = "banco.sdf"
            salvos = Campos(config)

            Janelas.Clica(config, "btnCONCLUIR")
            Janelas.Espera(300)
            Assert.Equal({"Dados foram salvos com êxito"}, janelas.Mensagens)
        End Using

        If Tipo = 3 Then Assert.Equal("banco.sdf", CarregaIni().NomeServidor)
        ' Oracle saves no database name, and an empty name loads as the default one.
        If Tipo = 1 Then salvos(5) = "GalneliaAcessoNet"
        Using config As New frmCONFIG
            config.Show()
            Assert.Equal(salvos, Campos(config))
        End Using
    End Sub
End Class
