Imports Galnelia.Comum

''' <summary>
''' Database setup wizard. It has two panels: a choice between creating a new database or
''' configuring an existing one, and a connection form. Only one panel is shown at a time.
''' </summary>
Public Class frmASSISTENTE
    Private dadosArquivo As ConexaoBancoDeDados.stuCONFIG_BANCO = Nothing
    Private mSessao As New Sessao
    Private caminhoApp As String = Application.StartupPath & "\"

    Private Sub frmASSISTENTE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The designer lays both panels side by side on a 1162-wide form. This size crops the form
        ' to the left slot, and each panel is moved to 12,12 when it becomes the visible one.
        Me.Size = New Size(587, 318)
        Me.CenterToScreen()
        pnlESCOLHA.Location = New Point(12, 12)
        pnlESCOLHA.Visible = True
        pnlCONFIG.Visible = False
        frmCONFIG.CaminhoApp = caminhoApp
        mSessao.CaminhoApp = caminhoApp
        mSessao.LerArquivoIdioma()
        mSessao.TraduzTela(Me, ToolTip1)


        ' The position of each entry is the engine code used everywhere: 0 SQL Server, 1 Oracle, 2
        ' Firebird, 3 SQL Server CE. SalvaDados, CarregaVariavelConexao and both selection
        ' handlers compare these indexes, so reordering the list changes which engine gets saved.
        cboTIPO_DB.DataSource = New String() {"SQL Server", "Oracle", "Firebird", "SQL Server CE"}

        cboTIPO_DB.SelectedIndex = 0
        ' This runs after the selection handler has filled the fields, so the default name
        ' overwrites whatever the handler put there.
        txtNOME_BANCO.Text = frmCONFIG.NomeBancoPadrao

        If My.Application.CommandLineArgs.Count > 0 Then

            ' Unattended SQL Server CE mode: the form stays hidden and the user enters nothing.
            ' The database is updated if the default .sdf already exists in the application folder
            ' and created otherwise. The connection file is written only when the script form
            ' reports success.
            If My.Application.CommandLineArgs(0).ToLower.Trim = "-forcasqlce" Then
                Me.Visible = False
                ' This must come before CarregaVariavelConexao: the selection handler fills the CE
                ' file name and clears the user and password that the connection values are read
                ' from.
                cboTIPO_DB.SelectedIndex = 3
                CarregaVariavelConexao(True)

                Dim FORM As New frmEXEC_SCRIPT
                If IO.File.Exists(caminhoApp & frmCONFIG.NomeBancoPadrao & ".sdf") Then
                    FORM.InformaAcao(mSessao, frmEXEC_SCRIPT.TAcao.AtualizarBanco, dadosArquivo)
                Else
                    FORM.InformaAcao(mSessao, frmEXEC_SCRIPT.TAcao.CriarBanco, dadosArquivo)
                End If
                FORM.IniciarExecucaoAutomatica = True
                FORM.ShowDialog()
                If FORM.CriouBancoComSucesso Then
                    SalvaDados()
                End If
                FORM = Nothing
                Me.Close()

            ElseIf My.Application.CommandLineArgs(0).ToLower.Trim = "-criacao" Then
                ' The designer has rdbCRIAR checked, so this click goes straight to the connection
                ' panel. It also makes Voltar visible, so hiding it has to come afterwards.
                btnINICIAR.PerformClick()
                btnANTERIOR.Visible = False

            End If

        End If


    End Sub

    Private Sub btnFECHAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFECHAR.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Shared state is reset first, then each engine changes only what differs. An engine switch
    ''' therefore never inherits the disabled fields or wider name box of the previous one.
    ''' </summary>
    Private Sub cboTIPO_DB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTIPO_DB.SelectedIndexChanged

        lblNOME_BANCO.Text = mSessao.TraduzPalavra("Nome do banco")
        txtNOME_BANCO.Width = txtUSUARIO.Width

        btnPROCURAR_BANCO.Visible = False

        cboAUTENTICACAO.Enabled = True

        If cboTIPO_DB.SelectedIndex = 3 Then
            pnlSQLCE.Visible = True
            txtSERVIDOR.Text = ""
            ' Called directly so that CE always clears and disables user and password, whatever
            ' authentication item was selected before.
            cboAUTENTICACAO_SelectedIndexChanged(Nothing, Nothing)


            txtSERVIDOR.Enabled = False
            txtNOME_BANCO.ReadOnly = True
        Else
            pnlSQLCE.Visible = False
            txtSERVIDOR.Enabled = True
            txtUSUARIO.Enabled = True
            txtNOME_BANCO.ReadOnly = False
            txtSENHA.Enabled = True
        End If

        If cboTIPO_DB.SelectedIndex = 0 Then
            lblSERVIDOR.Text = String.Format("{0}\{1}", mSessao.TraduzPalavra("Servidor"), mSessao.TraduzPalavra("Instância"))
            lblAUTENTICACAO.Text = mSessao.TraduzPalavra("Autenticação")
            cboAUTENTICACAO.DataSource = New String() {mSessao.TraduzPalavra("Modo Windows"),
                                                       mSessao.TraduzPalavra("Modo SQL Server")}

            ' A file-based name left over from Firebird or CE (.fdb/.sdf), or an empty name, is
            ' replaced by the default server-side database name.
            If txtNOME_BANCO.Text.EndsWith(".fdb", StringComparison.CurrentCultureIgnoreCase) Or
                txtNOME_BANCO.Text.EndsWith(".sdf", StringComparison.CurrentCultureIgnoreCase) Or txtNOME_BANCO.Text.Trim = "" Then
                txtNOME_BANCO.Text = frmCONFIG.NomeBancoPadrao
            End If

            txtNOME_BANCO.Enabled = True
            btnLISTA_DB.Enabled = True


        ElseIf cboTIPO_DB.SelectedIndex = 1 Then
            lblSERVIDOR.Text = String.Format("{0}\{1}", mSessao.TraduzPalavra("Servidor"), mSessao.TraduzPalavra("Nome"))
            lblAUTENTICACAO.Text = mSessao.TraduzPalavra("Provedor")
            cboAUTENTICACAO.DataSource = New String() {"Microsoft",
                                                       "Oracle XE Client"}

            If txtNOME_BANCO.Text.EndsWith(".fdb", StringComparison.CurrentCultureIgnoreCase) Or
                txtNOME_BANCO.Text.EndsWith(".sdf", StringComparison.CurrentCultureIgnoreCase) Or txtNOME_BANCO.Text.Trim = "" Then
                txtNOME_BANCO.Text = frmCONFIG.NomeBancoPadrao
            End If

            ' For Oracle the name field is emptied and locked after the reset above, and the
            ' server label asks for server\name instead.
            txtNOME_BANCO.Enabled = False
            txtNOME_BANCO.Text = ""
            btnLISTA_DB.Enabled = False


        ElseIf cboTIPO_DB.SelectedIndex = 2 Or cboTIPO_DB.SelectedIndex = 3 Then
            ' For Firebird and CE the name field holds a database file. CE gets a bare .sdf file
            ' name, while Firebird gets a full .fdb path in the application folder.
            lblNOME_BANCO.Text = mSessao.TraduzPalavra("Caminho do banco")
            lblSERVIDOR.Text = String.Format("{0}\{1}", mSessao.TraduzPalavra("Servidor"), mSessao.TraduzPalavra("Nome"))
            cboAUTENTICACAO.DataSource = Nothing
            cboAUTENTICACAO.Enabled = False

            If cboTIPO_DB.SelectedIndex = 2 Then
                txtNOME_BANCO.Enabled = True
                btnPROCURAR_BANCO.Visible = True
                txtNOME_BANCO.Width = txtSERVIDOR.Width
            End If


            ' The file name depends on which executable sits next to this one. The checks run in
            ' this order and the first match wins; when none is found the Acesso names are used.
            ' EhSistemaPersonalizado selects the generic names.
            If IO.File.Exists(Application.StartupPath & "\ClubeNet.exe") Then
                If frmCONFIG.EhSistemaPersonalizado Then
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "SistemaDeClube.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "SistemaDeClube.fdb"
                    End If
                Else
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "GalneliaClubeNet.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "GalneliaClubeNet.fdb"
                    End If
                End If
            ElseIf IO.File.Exists(caminhoApp & "\AcademiaNet.exe") Then
                If frmCONFIG.EhSistemaPersonalizado Then
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "SistemaDeAcademia.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "SistemaDeAcademia.fdb"
                    End If
                Else
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "GalneliaAcademiaNet.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "GalneliaAcademiaNet.fdb"
                    End If
                End If
            ElseIf IO.File.Exists(caminhoApp & "MiniFolhaNet.exe") Then
                If frmCONFIG.EhSistemaPersonalizado Then
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "SistemaDeFolha.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "SistemaDeFolha.fdb"
                    End If
                Else
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "GalneliaMiniFolhaNet.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "GalneliaMiniFolhaNet.fdb"
                    End If
                End If
            ElseIf IO.File.Exists(caminhoApp & "EstacionamentoNet.exe") Then
                If frmCONFIG.EhSistemaPersonalizado Then
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "SistemaDeEstacionamento.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "SistemaDeEstacionamento.fdb"
                    End If
                Else
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "GalneliaEstacionamentoNet.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "GalneliaEstacionamentoNet.fdb"
                    End If
                End If
            Else
                If frmCONFIG.EhSistemaPersonalizado Then
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "SistemaDeAcesso.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "SistemaDeAcesso.fdb"
                    End If
                Else
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        txtNOME_BANCO.Text = "GalneliaAcessoNet.sdf"
                    Else
                        txtNOME_BANCO.Text = caminhoApp & "GalneliaAcessoNet.fdb"
                    End If
                End If
            End If
            btnLISTA_DB.Enabled = False
        End If

        ' Credentials are filled only when empty, so values the user typed survive switching
        ' engines.
        If cboTIPO_DB.SelectedIndex = 2 Then

            If txtUSUARIO.Text = "" Then
                txtUSUARIO.Text = "sysdba"
            End If

            If txtSENHA.Text = "" Then
                txtSENHA.Text = "masterkey"
            End If
        ElseIf cboTIPO_DB.SelectedIndex = 0 Then
            ' SQL Server defaults to Windows authentication. Setting the index fires the
            ' authentication handler, which clears and disables user and password.
            cboAUTENTICACAO.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' User and password are locked and cleared only for SQL Server with Windows mode, or for CE.
    ''' Oracle's first provider entry does not count as Windows mode. Switching back to a login mode
    ''' re-enables the fields but does not restore their old text.
    ''' </summary>
    Private Sub cboAUTENTICACAO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAUTENTICACAO.SelectedIndexChanged
        Dim SQL_AUTENTICACAO_WINDOWS As Boolean = False

        If (cboAUTENTICACAO.SelectedIndex = 0 And cboTIPO_DB.SelectedIndex = 0) Or cboTIPO_DB.SelectedIndex = 3 Then
            SQL_AUTENTICACAO_WINDOWS = True
        End If

        If SQL_AUTENTICACAO_WINDOWS Then

            txtSENHA.Enabled = False
            txtSENHA.Text = ""
            txtUSUARIO.Enabled = False
            txtUSUARIO.Text = ""
        Else
            txtSENHA.Enabled = True
            txtUSUARIO.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Reads the controls again rather than reusing the values from CarregaVariavelConexao, so the
    ''' file matches what is on screen. For CE the file name is stored as the server name as well.
    ''' </summary>
    Private Sub SalvaDados()

        Dim ConexaoBD As New ConexaoBancoDeDados(mSessao)

        dadosArquivo.NomeBanco = txtNOME_BANCO.Text
        dadosArquivo.NomeServidor = txtSERVIDOR.Text
        dadosArquivo.Senha = txtSENHA.Text
        dadosArquivo.Usuario = txtUSUARIO.Text

        If cboTIPO_DB.SelectedIndex = 0 Then
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.SQLServer
            dadosArquivo.SQLServerAutenticacaoWindows = (cboAUTENTICACAO.SelectedIndex = 0)
        ElseIf cboTIPO_DB.SelectedIndex = 1 Then
            dadosArquivo.SQLServerAutenticacaoWindows = False
            If cboAUTENTICACAO.SelectedIndex = 0 Then
                dadosArquivo.TipoBancoDados = TiposBancoDeDados.OracleNuget
            Else
                dadosArquivo.TipoBancoDados = TiposBancoDeDados.Oracle
            End If
        ElseIf cboTIPO_DB.SelectedIndex = 2 Then
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.Firebird
        ElseIf cboTIPO_DB.SelectedIndex = 3 Then
            dadosArquivo.NomeServidor = dadosArquivo.NomeBanco
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.SQLServerCE
        End If

        ConexaoBD.SalvaArquivo(dadosArquivo, caminhoApp & "conexao_db.ini")

    End Sub

    ''' <summary>
    ''' Every caller in this form passes True. The flag is handed to RetornaStringConexao unchanged.
    ''' </summary>
    Private Sub CarregaVariavelConexao(Optional ByVal SemBancoDefinido As Boolean = True)

        ' Reset first so that Windows authentication from an earlier call does not carry over to
        ' Oracle, Firebird or CE.
        dadosArquivo.SQLServerAutenticacaoWindows = False
        dadosArquivo.NomeServidor = txtSERVIDOR.Text
        dadosArquivo.NomeBanco = txtNOME_BANCO.Text
        dadosArquivo.Usuario = txtUSUARIO.Text
        dadosArquivo.Senha = txtSENHA.Text

        If cboTIPO_DB.SelectedIndex = 0 Then
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.SQLServer

            If cboAUTENTICACAO.SelectedIndex = 0 Then
                dadosArquivo.SQLServerAutenticacaoWindows = True
            End If

        ElseIf cboTIPO_DB.SelectedIndex = 1 Then

            If cboAUTENTICACAO.SelectedIndex = 0 Then
                dadosArquivo.TipoBancoDados = TiposBancoDeDados.OracleNuget
            Else
                dadosArquivo.TipoBancoDados = TiposBancoDeDados.Oracle
            End If

        ElseIf cboTIPO_DB.SelectedIndex = 2 Then
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.Firebird
        ElseIf cboTIPO_DB.SelectedIndex = 3 Then
            dadosArquivo.NomeServidor = txtNOME_BANCO.Text
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.SQLServerCE
        End If

        ' Each call replaces mSessao. The instance built here is the one handed to frmEXEC_SCRIPT.
        mSessao = New Sessao
        mSessao.CaminhoApp = caminhoApp
        mSessao.NomeSistema = mSessao.TraduzPalavra("Configurador do Banco de Dados")
        mSessao.TipoBancoDeDados = dadosArquivo.TipoBancoDados
        mSessao.ConexaoBancoDeDados = New ConexaoBancoDeDados(mSessao).RetornaStringConexao(dadosArquivo, SemBancoDefinido)
    End Sub

    ''' <summary>
    ''' What this button does depends on the visible panel. On the connection panel it runs
    ''' creation; on success it saves the connection file and closes, and on failure the wizard
    ''' stays open for another try. On the choice panel it moves to the connection panel or hands
    ''' over to frmCONFIG.
    ''' </summary>
    Private Sub btnINICIAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnINICIAR.Click

        If pnlCONFIG.Visible Then

            CarregaVariavelConexao()

            Dim FORM As New frmEXEC_SCRIPT
            FORM.InformaAcao(mSessao, frmEXEC_SCRIPT.TAcao.CriarBanco, dadosArquivo)
            FORM.IniciarExecucaoAutomatica = True
            FORM.ShowDialog()
            If FORM.CriouBancoComSucesso Then
                FORM.Close()
                SalvaDados()
                Me.Close()
            Else
                FORM.Close()
            End If
            FORM = Nothing

        Else
            If rdbCRIAR.Checked Then
                pnlESCOLHA.Visible = False
                pnlCONFIG.Visible = True
                pnlCONFIG.Location = New Point(12, 12)
                btnANTERIOR.Visible = True
                btnINICIAR.Visible = True
                btnINICIAR.Text = mSessao.TraduzPalavra("Iniciar")
            Else
                frmCONFIG.Show()
                Me.Close()
            End If
        End If

    End Sub

    Private Sub btnANTERIOR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnANTERIOR.Click
        pnlESCOLHA.Location = New Point(12, 12)
        pnlESCOLHA.Visible = True
        pnlCONFIG.Visible = False
        btnANTERIOR.Visible = False
        btnINICIAR.Text = mSessao.TraduzPalavra("Próximo")
    End Sub

    Private Sub rdbCRIAR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbCRIAR.CheckedChanged
        If rdbCRIAR.Checked Then
            btnINICIAR.Text = mSessao.TraduzPalavra("Próximo")
        Else
            btnINICIAR.Text = mSessao.TraduzPalavra("Configurar")
        End If
    End Sub

    Private Sub frmASSISTENTE_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Under Mono, Shown still comes after Load closed the form (-forcasqlce).
        If Me.IsDisposed Then Exit Sub
        Me.Size = New Size(585, 318)
        Me.CenterToScreen()
    End Sub

    ''' <summary>
    ''' The button shows for Firebird only. As in frmCONFIG, the file need not exist yet.
    ''' </summary>
    Private Sub btnPROCURAR_BANCO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPROCURAR_BANCO.Click
        Using obj As New OpenFileDialog
            obj.Filter = mSessao.TraduzPalavra("Banco de dados Firebird") & "|*.fdb|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"
            obj.CheckFileExists = False
            If obj.ShowDialog = Windows.Forms.DialogResult.OK Then
                txtNOME_BANCO.Text = obj.FileName
            End If
        End Using
    End Sub

    Private Sub btnLISTA_DB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLISTA_DB.Click
        Dim FORM As New frmLISTA_DB
        ' An empty instance name yields just the server, otherwise server\instance.
        If FORM.ShowDialog = Windows.Forms.DialogResult.OK Then
            If FORM.NomeInstancia.Length = 0 Then
                txtSERVIDOR.Text = FORM.NomeServidor
            Else
                txtSERVIDOR.Text = String.Format("{0}\{1}", FORM.NomeServidor, FORM.NomeInstancia)
            End If

        End If

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        FORM.Dispose()
    End Sub
End Class
