' Edits, tests and applies the database connection settings kept in conexao_db.ini in the program
' folder, and offers a password-gated panel for running SQL scripts. On load, CarregarArquivo
' copies the file into the controls and CarregaVariavelConexao rebuilds dadosArquivo and mSessao
' from those controls. SalvaDados maps the controls back into dadosArquivo and writes the file.
' Any action that touches the database (test, create, update, query) must call
' CarregaVariavelConexao first, because it builds mSessao's connection string. Scripts run on a
' worker thread while the UI thread pumps DoEvents, and results come back through objConsulta
' events that are marshalled to the form with Invoke.
Imports Galnelia.Comum
Imports Galnelia.DBA
Public Class frmCONFIG
    ''' <summary>
    ''' Startup folder with a trailing backslash, set in Load. It is used to build the ini path, to
    ''' look for sibling executables and to build default Firebird file paths.
    ''' </summary>
    Public CaminhoApp As String
    Private Const ARQUIVO_CONFIG As String = "conexao_db.ini"
    Private Const USUARIO_FIREBIRD As String = "sysdba"
    ''' <summary>
    ''' A new instance is created on the worker thread for each script run. Assigning it here hooks
    ''' the Mensagem and RecebeTabela handlers below.
    ''' </summary>
    Private WithEvents objConsulta As Galnelia.Comum.Consultas
    ''' <summary>
    ''' The settings last taken from the controls. Both SalvaDados and CarregaVariavelConexao
    ''' overwrite its fields, and it is passed to frmEXEC_SCRIPT for create and update.
    ''' </summary>
    Private dadosArquivo As ConexaoBancoDeDados.stuCONFIG_BANCO
    ''' <summary>
    ''' Replaced by a new Sessao every time CarregaVariavelConexao runs. Code that reads it
    ''' afterwards gets that call's database type and connection string.
    ''' </summary>
    Private mSessao As New Galnelia.Comum.Sessao

    ''' <summary>
    ''' Returns True when Person.exe or Persona.exe sits beside the program. This switches default
    ''' names from the Galnelia-prefixed form to the SistemaDe form.
    ''' </summary>
    Public Function EhSistemaPersonalizado() As Boolean
        If System.IO.File.Exists(CaminhoApp & "Person.exe") Then Return True
        If System.IO.File.Exists(CaminhoApp & "Persona.exe") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Picks the first product executable found, checking MiniFolhaNet, EstacionamentoNet,
    ''' ClubeNet, then AcademiaNet, and falls back to the access product. For example, a folder with
    ''' ClubeNet.exe and Persona.exe gives "SistemaDeClube". If MiniFolhaNet.exe is also present,
    ''' MiniFolha wins. The file-based defaults in cboTIPO_DB_SelectedIndexChanged use a different
    ''' order and have no MiniFolhaNet case.
    ''' </summary>
    Public Function NomeBancoPadrao() As String
        If System.IO.File.Exists(CaminhoApp & "MiniFolhaNet.exe") Then
            If EhSistemaPersonalizado() Then
                Return ("SistemaDeFolha")
            Else
                Return ("GalneliaMiniFolhaNet")
            End If
        ElseIf System.IO.File.Exists(CaminhoApp & "EstacionamentoNet.exe") Then
            If EhSistemaPersonalizado() Then
                Return ("SistemaDeEstacionamento")
            Else
                Return ("GalneliaEstacionamentoNet")
            End If
        ElseIf System.IO.File.Exists(CaminhoApp & "ClubeNet.exe") Then
            If EhSistemaPersonalizado() Then
                Return ("SistemaDeClube")
            Else
                Return ("GalneliaClubeNet")
            End If
        ElseIf System.IO.File.Exists(CaminhoApp & "AcademiaNet.exe") Then
            If EhSistemaPersonalizado() Then
                Return ("SistemaDeAcademia")
            Else
                Return ("GalneliaAcademiaNet")
            End If
        Else
            If EhSistemaPersonalizado() Then
                Return ("SistemaDeAcesso")
            Else
                Return ("GalneliaAcessoNet")
            End If
        End If
    End Function

    Private Sub frmCONFIG_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+F opens the grid search only while the SQL query panel is showing.
        If e.Control And e.KeyCode = Keys.F And pnlCONSULTAS.Visible Then
            btnPESQUISAR_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub frmCONFIG_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Both panels share the same position and overlay each other. Only their Visible flags
        ' decide which one is shown.
        pnlCONFIG.Location = New System.Drawing.Point(195, 12)
        pnlCONSULTAS.Location = New System.Drawing.Point(195, 12)
        pnlCONFIG.Visible = True
        CaminhoApp = Application.StartupPath & "\"

        mSessao.CaminhoApp = CaminhoApp
        ' The language file is read before TraduzTela, so the controls are translated before the
        ' combos below are filled.
        mSessao.LerArquivoIdioma()
        mSessao.TraduzTela(Me, ToolTip1, False, False)

        ' Every SelectedIndex test in this form assumes this order: 0 SQL Server, 1 Oracle, 2
        ' Firebird, 3 SQL Server CE. Setting the list and index raises
        ' cboTIPO_DB_SelectedIndexChanged, which fills cboAUTENTICACAO before CarregarArquivo sets
        ' its index.
        cboTIPO_DB.DataSource = {"SQL Server", "Oracle", "Firebird", "SQL Server CE"}
        cboTIPO_DB.SelectedIndex = 0
        CarregarArquivo()

        ' With "-s" as the first argument (any case), the database update runs unattended behind a
        ' wait form. The program then exits before the form is ever shown.
        If My.Application.CommandLineArgs.Count > 0 Then
            If My.Application.CommandLineArgs.Item(0).ToLower = "-s" Then
                ' False makes the connection string name the configured database, which an update
                ' needs.
                CarregaVariavelConexao(False)
                Using frm As New frmAGUARDE
                    frm.Show()
                    Using obj As New frmEXEC_SCRIPT
                        obj.InformaAcao(mSessao, frmEXEC_SCRIPT.TAcao.AtualizarBanco, dadosArquivo)
                        obj.cmdEXECUTA(Nothing, Nothing, True)
                    End Using
                    frm.Close()
                End Using
                ' End stops the process at once, so nothing after Load runs.
                Application.Exit()
                End
            End If
        End If

    End Sub

    Private Sub btnCONCLUIR_Click(sender As Object, e As EventArgs) Handles btnCONCLUIR.Click
        ' The success message appears whenever SalvaDados returns without throwing, because
        ' SalvaDados(False) performs no connection check.
        SalvaDados()
        MsgBox(mSessao.TraduzPalavra("Dados foram salvos com êxito"), MsgBoxStyle.Information)
    End Sub

    Private Sub SalvaDados()
        SalvaDados(False)
    End Sub
    ''' <summary>
    ''' The form shows SQL Server with index 0 "Modo Windows" mapped to Windows authentication. For
    ''' Oracle, provider index 0 ("Microsoft") maps to OracleNuget and index 1 ("Oracle XE Client")
    ''' maps to Oracle. For Firebird and SQL Server CE, the Windows-authentication flag keeps
    ''' whatever dadosArquivo already held.
    ''' </summary>
    Private Sub SalvaDados(ByVal TestarConexao As Boolean)
        Dim conectou As Boolean

        Dim objCfg As New ConexaoBancoDeDados(mSessao)

        dadosArquivo.NomeBanco = txtNOME_BANCO.Text
        dadosArquivo.NomeServidor = txtSERVIDOR.Text
        dadosArquivo.Senha = txtSENHA.Text
        dadosArquivo.Usuario = txtUSUARIO.Text

        If cboTIPO_DB.SelectedIndex = 0 Then 'SQL Server
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.SqlServer
            dadosArquivo.SQLServerAutenticacaoWindows = (cboAUTENTICACAO.SelectedIndex = 0)
        Else
            If cboTIPO_DB.SelectedIndex = 1 Then 'Oracle
                dadosArquivo.SQLServerAutenticacaoWindows = False
                If cboAUTENTICACAO.SelectedIndex = 0 Then
                    dadosArquivo.TipoBancoDados = TiposBancoDeDados.OracleNuget
                Else
                    dadosArquivo.TipoBancoDados = TiposBancoDeDados.Oracle
                End If
            Else
                If cboTIPO_DB.SelectedIndex = 2 Then 'Firebird
                    dadosArquivo.TipoBancoDados = TiposBancoDeDados.Firebird
                    ' Only Firebird updates the NBackup path. Other types write out the value
                    ' dadosArquivo already held.
                    dadosArquivo.CaminhoNBackup = txtCAMINHO_NBACKUP.Text
                Else
                    If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                        ' SQL Server CE keeps its file name in NomeServidor as well.
                        ' CarregarArquivo reads NomeServidor back into txtNOME_BANCO for this
                        ' type.
                        dadosArquivo.NomeServidor = dadosArquivo.NomeBanco
                        dadosArquivo.TipoBancoDados = TiposBancoDeDados.SqlServerCE
                    End If
                End If
            End If
        End If

        ' The file is written before any test, so the new settings stay saved even when the test
        ' fails.
        objCfg.SalvaArquivo(dadosArquivo, CaminhoApp & ARQUIVO_CONFIG)
        Dim dbCheck As IDBConnection = Nothing
        If TestarConexao Then
            ' False makes the connection string name the database, so the query on configs can
            ' reach it.
            Call CarregaVariavelConexao(False)
            Try
                dbCheck = Cria_Database(mSessao)
                ' Any exception from connecting or querying counts as a failure and leaves
                ' conectou False.
                dbCheck.RetornaTabela("select valor from configs", 1)
                MsgBox(mSessao.TraduzPalavra("Teste de conexão realizado com êxito"), MsgBoxStyle.Information)
                conectou = True
            Catch ex As Exception
                MsgBox(mSessao.TraduzPalavra("Falha ao conectar com o banco de dados"), MsgBoxStyle.Critical)
            End Try
        End If

        ' dbCheck is only set when conectou is True. The photo check therefore runs only after a
        ' successful test with the OracleNuget provider.
        If conectou And dadosArquivo.TipoBancoDados = TiposBancoDeDados.OracleNuget Then
            Dim suportaFoto As Boolean = False
            Try
                Dim dtFoto As DataTable = dbCheck.RetornaTabela("select dados from arquivo_fotos", 0)
                ' The warning is shown unless the photo column comes back as Byte(). A failing
                ' query also leaves suportaFoto False, which triggers the warning too.
                If dtFoto.Columns(0).DataType Is GetType(Byte()) Then
                    suportaFoto = True
                End If
            Catch ex As Exception

            End Try
            If Not suportaFoto Then
                MsgBox(mSessao.TraduzPalavra("O provedor escolhido para o banco de dados pode não funcionar corretamente para armazenamento de fotos no sistema. Crie o banco de dados com os scripts atualizados"), MsgBoxStyle.Exclamation)
            End If
        End If

    End Sub

    ''' <summary>
    ''' This is the inverse of SalvaDados's mapping. Setting cboTIPO_DB.SelectedIndex fires its
    ''' handler, which may write default names into txtNOME_BANCO. The text boxes are filled
    ''' afterwards, so the values from the file win.
    ''' </summary>
    Private Sub CarregarArquivo()

        ' If the stored type matches none of these cases, the combos keep their current
        ' selections.
        mSessao.CaminhoApp = Application.StartupPath & "\"
        Dim dados As ConexaoBancoDeDados.stuCONFIG_BANCO
        dados = New ConexaoBancoDeDados(mSessao).CarregaArquivo(CaminhoApp & ARQUIVO_CONFIG)

        If dados.TipoBancoDados = TiposBancoDeDados.SqlServer Then
            cboTIPO_DB.SelectedIndex = 0
            ' This is set after cboTIPO_DB so that cboAUTENTICACAO already holds the SQL Server
            ' list. Its handler may clear the user and password boxes, but those are refilled from
            ' the file below.
            If dados.SQLServerAutenticacaoWindows Then
                cboAUTENTICACAO.SelectedIndex = 0
            Else
                cboAUTENTICACAO.SelectedIndex = 1
            End If
        Else
            If dados.TipoBancoDados = TiposBancoDeDados.Oracle Then
                cboTIPO_DB.SelectedIndex = 1
                cboAUTENTICACAO.SelectedIndex = 1
            Else
                If dados.TipoBancoDados = TiposBancoDeDados.OracleNuget Then
                    cboTIPO_DB.SelectedIndex = 1
                    cboAUTENTICACAO.SelectedIndex = 0
                Else
                    If dados.TipoBancoDados = TiposBancoDeDados.Firebird Then
                        cboTIPO_DB.SelectedIndex = 2
                    Else
                        If dados.TipoBancoDados = TiposBancoDeDados.SqlServerCE Then
                            cboTIPO_DB.SelectedIndex = 3
                        End If
                    End If
                End If
            End If
        End If

        ' SQL Server CE stores the file name in NomeServidor, so it goes into the name box and the
        ' server box is left blank.
        If dados.TipoBancoDados = TiposBancoDeDados.SqlServerCE Then
            txtSERVIDOR.Text = ""
            txtNOME_BANCO.Text = dados.NomeServidor
        Else
            txtSERVIDOR.Text = dados.NomeServidor
            txtNOME_BANCO.Text = dados.NomeBanco
        End If
        txtUSUARIO.Text = dados.Usuario
        txtSENHA.Text = dados.Senha
        txtCAMINHO_NBACKUP.Text = dados.CaminhoNBackup

        ' A blank name is replaced by the product default. For Firebird this gives a bare name
        ' with no path or .fdb.
        If txtNOME_BANCO.Text = "" Then
            txtNOME_BANCO.Text = NomeBancoPadrao()
        End If

        ' The default argument True builds a connection string that names no database.
        CarregaVariavelConexao()
    End Sub

    ''' <summary>
    ''' Rebuilds dadosArquivo and mSessao from the controls. SemBancoDefinido goes to
    ''' RetornaStringConexao: create passes True because the database does not exist yet, while
    ''' test, update and queries pass False. Unlike SalvaDados, this resets the Windows-auth flag to
    ''' False first and leaves the NBackup path alone.
    ''' </summary>
    Private Sub CarregaVariavelConexao(Optional SemBancoDefinido As Boolean = True)
        dadosArquivo.SQLServerAutenticacaoWindows = False
        dadosArquivo.NomeServidor = txtSERVIDOR.Text
        dadosArquivo.NomeBanco = txtNOME_BANCO.Text
        dadosArquivo.Usuario = txtUSUARIO.Text
        dadosArquivo.Senha = txtSENHA.Text

        If cboTIPO_DB.SelectedIndex = 0 Then 'SQL Server
            dadosArquivo.TipoBancoDados = TiposBancoDeDados.SqlServer
            If cboAUTENTICACAO.SelectedIndex = 0 Then
                dadosArquivo.SQLServerAutenticacaoWindows = True
            End If
        Else
            If cboTIPO_DB.SelectedIndex = 1 Then 'Oracle
                If cboAUTENTICACAO.SelectedIndex = 0 Then
                    dadosArquivo.TipoBancoDados = TiposBancoDeDados.OracleNuget
                Else
                    dadosArquivo.TipoBancoDados = TiposBancoDeDados.Oracle
                End If
            Else
                If cboTIPO_DB.SelectedIndex = 2 Then 'Firebird
                    dadosArquivo.TipoBancoDados = TiposBancoDeDados.Firebird
                Else
                    If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                        dadosArquivo.NomeServidor = txtNOME_BANCO.Text
                        dadosArquivo.TipoBancoDados = TiposBancoDeDados.SqlServerCE
                    End If
                End If
            End If
        End If

        ' A fresh session is created on every call. Objects handed the previous mSessao keep that
        ' older instance.
        mSessao = New Galnelia.Comum.Sessao
        mSessao.CaminhoApp = CaminhoApp
        mSessao.NomeSistema = mSessao.TraduzPalavra("Configurador do Banco de Dados")
        mSessao.TipoBancoDeDados = dadosArquivo.TipoBancoDados
        mSessao.ConexaoBancoDeDados = New ConexaoBancoDeDados(mSessao).RetornaStringConexao(dadosArquivo, SemBancoDefinido)

    End Sub

    ''' <summary>
    ''' Windows authentication applies to SQL Server with index 0, and always to SQL Server CE (type
    ''' index 3). In those cases the user and password boxes are cleared and disabled. Otherwise
    ''' they are re-enabled but keep their text.
    ''' </summary>
    Private Sub cboAUTENTICACAO_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAUTENTICACAO.SelectedIndexChanged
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
    ''' The result is written as "server\instance", or just the server name when the instance is
    ''' blank.
    ''' </summary>
    Private Sub btnLISTA_DB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLISTA_DB.Click
        Dim obj As New frmLISTA_DB
        If obj.ShowDialog = Windows.Forms.DialogResult.OK Then
            If obj.NomeInstancia.Length <> 0 Then
                txtSERVIDOR.Text = obj.NomeServidor & "\" & obj.NomeInstancia
            Else
                txtSERVIDOR.Text = obj.NomeServidor
            End If
        End If
        obj.Dispose()

    End Sub

    ''' <summary>
    ''' First resets the settings shared by all types, then applies type-specific labels, the
    ''' authentication or provider list, and a default name. Assigning cboAUTENTICACAO.DataSource
    ''' raises that combo's own handler, which re-decides whether the user and password boxes are
    ''' enabled.
    ''' </summary>
    Private Sub cboTIPO_DB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTIPO_DB.SelectedIndexChanged

        lblNOME_BANCO.Text = mSessao.TraduzPalavra("Nome do banco")
        txtNOME_BANCO.Width = txtUSUARIO.Width
        btnPROCURAR_BANCO.Visible = False
        cboAUTENTICACAO.Enabled = True

        ' SQL Server CE has no server. The authentication handler is called directly so the
        ' credential boxes are cleared even if cboAUTENTICACAO's index does not change.
        If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
            pnlSQLCE.Visible = True
            txtSERVIDOR.Text = ""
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

        If cboTIPO_DB.SelectedIndex = 0 Then 'SQL Server
            lblSERVIDOR.Text = mSessao.TraduzPalavra("Servidor") & "\" & mSessao.TraduzPalavra("Instância")
            lblAUTENTICACAO.Text = mSessao.TraduzPalavra("Autenticação")
            cboAUTENTICACAO.DataSource = {mSessao.TraduzPalavra("Modo Windows"), mSessao.TraduzPalavra("Modo SQL Server")}

            ' A name left over from a file-based type, or a blank name, becomes the product
            ' default. For example, "C:\app\GalneliaAcessoNet.sdf" becomes "GalneliaAcessoNet".
            If txtNOME_BANCO.Text.EndsWith(".fdb", StringComparison.CurrentCultureIgnoreCase) Or _
                txtNOME_BANCO.Text.EndsWith(".sdf", StringComparison.CurrentCultureIgnoreCase) Or _
                txtNOME_BANCO.Text.Trim = "" Then
                txtNOME_BANCO.Text = NomeBancoPadrao()
            End If
            txtNOME_BANCO.Enabled = True
            btnLISTA_DB.Enabled = True

            pnlAUTENTICACAO.Visible = True
            txtCAMINHO_NBACKUP.Visible = False
        Else
            If cboTIPO_DB.SelectedIndex = 1 Then 'Oracle
                lblSERVIDOR.Text = mSessao.TraduzPalavra("Servidor") & "\" & mSessao.TraduzPalavra("Nome")
                lblAUTENTICACAO.Text = mSessao.TraduzPalavra("Provedor")
                cboAUTENTICACAO.DataSource = {"Microsoft", "Oracle XE Client"}

                If txtNOME_BANCO.Text.EndsWith(".fdb", StringComparison.CurrentCultureIgnoreCase) Or _
                    txtNOME_BANCO.Text.EndsWith(".sdf", StringComparison.CurrentCultureIgnoreCase) Or _
                    txtNOME_BANCO.Text.Trim = "" Then
                    txtNOME_BANCO.Text = NomeBancoPadrao()
                End If
                ' For Oracle the name box ends up empty and disabled; the clear overwrites the
                ' default assigned just above. That leaves txtSERVIDOR, labelled Servidor\Nome, as
                ' the only location field.
                txtNOME_BANCO.Enabled = False
                txtNOME_BANCO.Text = ""
                pnlAUTENTICACAO.Visible = True
                btnLISTA_DB.Enabled = False
                pnlAUTENTICACAO.Visible = True
                txtCAMINHO_NBACKUP.Visible = False
            Else
                ' For the file-based types, the name box holds a path and the authentication combo
                ' is emptied and disabled.
                If cboTIPO_DB.SelectedIndex = 2 Or cboTIPO_DB.SelectedIndex = 3 Then 'Banco de Dados Firebird ou SqlServerCE

                    lblNOME_BANCO.Text = mSessao.TraduzPalavra("Caminho do banco")
                    lblSERVIDOR.Text = mSessao.TraduzPalavra("Servidor") & "\" & mSessao.TraduzPalavra("Nome")
                    cboAUTENTICACAO.DataSource = Nothing
                    cboAUTENTICACAO.Enabled = False

                    ' For Firebird, the browse button and NBackup field are shown and the
                    ' authentication panel is hidden. SQL Server CE keeps the panel visible.
                    If cboTIPO_DB.SelectedIndex = 2 Then
                        txtNOME_BANCO.Enabled = True
                        btnPROCURAR_BANCO.Visible = True
                        txtNOME_BANCO.Width = txtSERVIDOR.Width

                        pnlAUTENTICACAO.Visible = False
                        txtCAMINHO_NBACKUP.Visible = True
                    End If
                    If cboTIPO_DB.SelectedIndex = 3 Then
                        pnlAUTENTICACAO.Visible = True
                        txtCAMINHO_NBACKUP.Visible = False
                    End If

                    ' Every selection of Firebird or SQL Server CE overwrites the name with a
                    ' default file, including during CarregarArquivo before the file's values are
                    ' restored. Firebird gets a full path in the program folder; CE gets a bare
                    ' file name. For example, AcademiaNet.exe with no Person(a).exe and Firebird
                    ' selected gives CaminhoApp & "GalneliaAcademiaNet.fdb".
                    If System.IO.File.Exists(Application.StartupPath & "\ClubeNet.exe") Then
                        If EhSistemaPersonalizado() Then
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "SistemaDeClube.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "SistemaDeClube.fdb"
                            End If
                        Else
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "GalneliaClubeNet.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "GalneliaClubeNet.fdb"
                            End If
                        End If
                    ElseIf System.IO.File.Exists(Application.StartupPath & "\AcademiaNet.exe") Then
                        If EhSistemaPersonalizado() Then
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "SistemaDeAcademia.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "SistemaDeAcademia.fdb"
                            End If
                        Else
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "GalneliaAcademiaNet.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "GalneliaAcademiaNet.fdb"
                            End If
                        End If
                    ElseIf System.IO.File.Exists(Application.StartupPath & "\EstacionamentoNet.exe") Then
                        If EhSistemaPersonalizado() Then
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "SistemaDeEstacionamento.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "SistemaDeEstacionamento.fdb"
                            End If
                        Else
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "GalneliaEstacionamentoNet.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "GalneliaEstacionamentoNet.fdb"
                            End If
                        End If
                    Else
                        If EhSistemaPersonalizado() Then
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "SistemaDeAcesso.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "SistemaDeAcesso.fdb"
                            End If
                        Else
                            If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
                                txtNOME_BANCO.Text = "GalneliaAcessoNet.sdf"
                            Else
                                txtNOME_BANCO.Text = CaminhoApp & "GalneliaAcessoNet.fdb"
                            End If
                        End If
                    End If
                    btnLISTA_DB.Enabled = False
                End If
            End If
        End If

    End Sub

    Private Sub btnPROCURAR_BANCO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPROCURAR_BANCO.Click
        Dim obj As New OpenFileDialog
        If cboTIPO_DB.SelectedIndex = 3 Then 'SQL Server CE
            obj.Filter = mSessao.TraduzPalavra("Banco de dados SQL Server CE") & "|*.sdf|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"
        Else
            obj.Filter = mSessao.TraduzPalavra("Banco de dados Firebird") & "|*.fdb|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"
        End If
        ' Turning off the existence check allows typing a path for a database file that does not
        ' exist yet.
        obj.CheckFileExists = False

        If obj.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtNOME_BANCO.Text = obj.FileName
        End If
    End Sub

    Private Sub lnkTESTAR_CONEXAO_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkTESTAR_CONEXAO.LinkClicked
        ' The link is disabled so it cannot be clicked again while the test runs. DoEvents
        ' repaints it as disabled before the blocking test starts.
        lnkTESTAR_CONEXAO.Enabled = False
        Application.DoEvents()
        SalvaDados(True)
        lnkTESTAR_CONEXAO.Enabled = True
    End Sub

    Private Sub btnABRIR_SCRIPT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnABRIR_SCRIPT.Click
        Using obj As New OpenFileDialog
            obj.Filter = "Scripts SQL|*.sql|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"
            If obj.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    ' The file is read with the system ANSI code page, matching the encoding used
                    ' when saving.
                    Using objArquivo As New System.IO.StreamReader(obj.FileName, System.Text.Encoding.Default)
                        txtSCRIPT.Text = objArquivo.ReadToEnd
                        objArquivo.Close()
                    End Using
                Catch ex As Exception
                    MsgBox(mSessao.TraduzPalavra("Falha ao carregar arquivo"), MsgBoxStyle.Critical)
                End Try
            End If
        End Using
    End Sub

    Private Sub btnSALVAR_SCRIPT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSALVAR_SCRIPT.Click
        Using obj As New SaveFileDialog
            obj.Filter = "Scripts SQL|*.sql|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"
            If obj.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    Using objArquivo As New System.IO.StreamWriter(obj.FileName, False, System.Text.Encoding.Default)
                        ' RichTextBox text uses LF line breaks (Mono's keeps the CRLF of an opened
                        ' file); each line break is written out as one CRLF.
                        ' Both opening and saving use Encoding.Default, the system ANSI code page.
                        objArquivo.Write(txtSCRIPT.Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
                        objArquivo.Close()
                    End Using
                Catch ex As Exception
                    MsgBox(mSessao.TraduzPalavra("Falha ao salvar arquivo"), MsgBoxStyle.Critical)
                End Try
            End If
        End Using
    End Sub

    Private Sub lnkCRIAR_BANCO_DE_DADOS_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCRIAR_BANCO_DE_DADOS.LinkClicked
        ' True builds a connection string without a database, because the database does not exist
        ' yet. The settings are saved only when frmEXEC_SCRIPT reports success.
        CarregaVariavelConexao(True)
        Dim obj As New frmEXEC_SCRIPT
        obj.InformaAcao(mSessao, frmEXEC_SCRIPT.TAcao.CriarBanco, dadosArquivo)
        obj.ShowDialog()
        If obj.CriouBancoComSucesso Then
            SalvaDados()
        End If
        obj.Dispose()
    End Sub

    Private Sub lnkATUALIZAR_BANCO_DE_DADOS_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkATUALIZAR_BANCO_DE_DADOS.LinkClicked
        Dim obj As New frmEXEC_SCRIPT
        ' False makes the connection string name the existing database that is to be updated.
        CarregaVariavelConexao(False)

        obj.InformaAcao(mSessao, frmEXEC_SCRIPT.TAcao.AtualizarBanco, dadosArquivo)
        obj.ShowDialog()
        obj.Dispose()
    End Sub

    Private Sub btnSALVAR_RESULTADO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSALVAR_RESULTADO.Click
        Dim ObjSaveFileDialog As New SaveFileDialog

        ' When the grid is showing, its DataTable is saved as XML without a schema. The table name
        ' is set here because it becomes the element name of each row. Otherwise the message log
        ' is saved as RTF.
        If dgvRESULTADO.Visible Then
            ObjSaveFileDialog.Filter = mSessao.TraduzPalavra("Arquivo XML") & "|*.xml|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"
            ' DataSource is the DataTable bound by MostraTabela; the grid is only visible after
            ' that binding.
            Dim dt As DataTable = DirectCast(dgvRESULTADO.DataSource, DataTable)

            If ObjSaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    dt.TableName = "ConfiguradorBancoDeDados"
                    dt.WriteXml(ObjSaveFileDialog.FileName, System.Data.XmlWriteMode.IgnoreSchema)
                Catch ex As Exception
                    MsgBox(mSessao.TraduzPalavra("Erro ao salvar arquivo") & " XML", MsgBoxStyle.Critical)
                End Try
            End If
        Else
            ObjSaveFileDialog.Filter = mSessao.TraduzPalavra("Arquivo RTF") & "|*.rtf|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"

            If ObjSaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    txtRESULTADO.SaveFile(ObjSaveFileDialog.FileName, RichTextBoxStreamType.RichText)
                Catch ex As Exception
                    MsgBox(mSessao.TraduzPalavra("Erro ao salvar arquivo") & " RTF", MsgBoxStyle.Critical)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disables the controls, then runs the script on a worker thread. The UI thread pumps messages
    ''' every 50 ms until the worker finishes, which keeps the form responsive, lets Cancel work and
    ''' lets the handlers' Invoke calls get through. The search and save buttons are re-enabled
    ''' later by MostraTabela or EscreveMensagem, not here.
    ''' </summary>
    Private Sub btnEXECUTAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEXECUTAR.Click
        btnPESQUISAR.Enabled = False
        btnSALVAR_RESULTADO.Enabled = False
        lblPROC.Visible = True
        imgPROC.Visible = True
        btnCANCELAR.Enabled = True
        dgvRESULTADO.Visible = False
        btnEXECUTAR.Enabled = False

        CarregaVariavelConexao(False)
        txtRESULTADO.Text = ""

        ' Thread.Start accepts one Object, so the script (the selection if any, otherwise all the
        ' text) and the database name travel together in this array.
        Dim dados(1) As String
        If txtSCRIPT.SelectedText <> "" Then
            dados(0) = txtSCRIPT.SelectedText
        Else
            dados(0) = txtSCRIPT.Text
        End If
        dados(1) = txtNOME_BANCO.Text
        Dim t As New System.Threading.Thread(AddressOf ExecutaScriptPersonalizado)
        t.Start(dados)

        Do While t.IsAlive
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop

        btnEXECUTAR.Enabled = True
        lblPROC.Visible = False
        imgPROC.Visible = False
        btnCANCELAR.Enabled = False

    End Sub

    Private Sub ExecutaScriptPersonalizado(ByVal objeto As Object)

        ' Built with the mSessao that CarregaVariavelConexao has just rebuilt in
        ' btnEXECUTAR_Click.
        objConsulta = New Galnelia.Comum.Consultas(mSessao)
        objConsulta.TimeOutResposta = 300
        objConsulta.ExecutaScripts(CType(objeto, String())(0), CType(objeto, String())(1))

    End Sub

    ''' <summary>
    ''' Raised on the worker thread. The arguments are packed in the delegate's parameter order.
    ''' Invoke blocks the worker until EscreveMensagem has run on the UI thread, which services it
    ''' from the DoEvents loop.
    ''' </summary>
    Private Sub objConsulta_Mensagem(ByVal Comando As String, ByVal Descricao As String, ByVal Erro As Boolean) Handles objConsulta.Mensagem
        Dim obj(2) As Object

        obj(0) = Comando
        obj(1) = Descricao
        obj(2) = Erro

        Me.Invoke(New dlgEscreveMensagem(AddressOf EscreveMensagem), obj)
    End Sub

    Private Sub objConsulta_RecebeTabela(ByVal xDT As System.Data.DataTable) Handles objConsulta.RecebeTabela
        Me.Invoke(New dlgMostraTabela(AddressOf MostraTabela), xDT)
    End Sub

    ''' <summary>
    ''' These signatures must match MostraTabela and EscreveMensagem for Invoke to call them.
    ''' </summary>
    Private Delegate Sub dlgMostraTabela(ByVal xDT As DataTable)

    Private Delegate Sub dlgEscreveMensagem(ByVal comando As String, ByVal descricao As String, ByVal erro As Boolean)

    ''' <summary>
    ''' Binary columns cannot be shown as text in the grid, so each one is replaced by a String
    ''' column holding a hex preview. The original is renamed with a "_" suffix, and a new column
    ''' with the original name is appended at the end. It is filled, and then the originals are
    ''' removed. Null values stay DBNull.
    ''' </summary>
    Private Sub MostraTabela(ByVal xDT As DataTable)
        dgvRESULTADO.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Dim ArrayColunas As List(Of String) = New List(Of String)
        Dim TempString As String
        TempString = ""
        Dim I, J As Integer

        Dim ByteValue As Byte()
        Dim L As Integer

        'Colocando byte[] ao final
        For Each dtColuna As DataColumn In xDT.Columns
            ' Binary columns are recognised by their type name, Byte[].
            If dtColuna.DataType.Name = "Byte[]" Then ArrayColunas.Add(dtColuna.ColumnName)
        Next
        If ArrayColunas.Count > 0 Then
            For I = 0 To ArrayColunas.Count - 1
                xDT.Columns(ArrayColunas(I)).ColumnName = ArrayColunas(I) & "_"
                xDT.Columns.Add(ArrayColunas(I), GetType(String))
            Next

            For Each dr As DataRow In xDT.Rows
                For I = 0 To ArrayColunas.Count - 1
                    If Not IsDBNull(dr.Item(ArrayColunas(I) & "_")) Then
                        ByteValue = CType(dr.Item(ArrayColunas(I) & "_"), Byte())
                        TempString = "0x"
                        For J = 0 To ByteValue.Length - 1
                            ' Only the first 100 bytes are shown. For example, a 250-byte value
                            ' shows "0x" followed by 200 hex digits.
                            If J < 100 Then
                                ' Hex drops leading zeros, so the padding keeps two digits per
                                ' byte. For example, the bytes 10 and 255 give "0x0AFF".
                                TempString &= Hex(ByteValue(J)).PadLeft(2, "0"c)
                            Else
                                Exit For
                            End If
                        Next
                        dr.Item(ArrayColunas(I)) = TempString
                    End If
                Next
            Next
            For L = 0 To ArrayColunas.Count - 1
                xDT.Columns.Remove(ArrayColunas(L) & "_")
            Next

        End If


        dgvRESULTADO.DataSource = xDT
        dgvRESULTADO.Visible = True
        btnPESQUISAR.Enabled = True
        btnSALVAR_RESULTADO.Enabled = True
        ' AllCells sizes the columns once, during binding. Switching back to None stops the grid
        ' from recomputing widths afterwards.
        dgvRESULTADO.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

    End Sub

    ''' <summary>
    ''' Appends each message as a new line. For an error, it searches backwards for the trimmed
    ''' text, which finds the line just added, and colours that span red. If the text is not found,
    ''' the colour applies to whatever is currently selected.
    ''' </summary>
    Private Sub EscreveMensagem(ByVal comando As String, ByVal descricao As String, ByVal erro As Boolean)
        txtRESULTADO.Text &= descricao & vbNewLine
        btnPESQUISAR.Enabled = False
        btnSALVAR_RESULTADO.Enabled = True
        If erro Then
            If txtRESULTADO.Find(descricao.Trim, RichTextBoxFinds.Reverse) > -1 Then
                txtRESULTADO.SelectionStart = txtRESULTADO.Find(descricao.Trim, RichTextBoxFinds.Reverse)
                txtRESULTADO.SelectionLength = descricao.Length
            End If

            txtRESULTADO.SelectionColor = System.Drawing.Color.Red
        End If
    End Sub

    Private Sub btnCANCELAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCANCELAR.Click
        btnCANCELAR.Enabled = True
        ' Cancellation is passed to the Consultas instance created for the current run.
        objConsulta.CancelaExecucaoScript()
    End Sub

    Private Sub txtSCRIPT_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSCRIPT.KeyDown
        ' Enabled is False while a script runs, so F5 cannot start a second run.
        If e.KeyCode = Keys.F5 And btnEXECUTAR.Enabled Then
            btnEXECUTAR_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnPESQUISAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPESQUISAR.Click
        ' Search is offered only when a result table is bound and showing.
        If dgvRESULTADO.DataSource IsNot Nothing AndAlso dgvRESULTADO.Visible Then
            Using obj As New frmPROCURA(dgvRESULTADO)
                obj.ShowDialog()
            End Using
        End If
    End Sub

    Private Sub btnCONFIGURAR_CONEXAO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCONFIGURAR_CONEXAO.Click
        pnlCONSULTAS.Visible = False
        pnlCONFIG.Visible = True
    End Sub

    ''' <summary>
    ''' Remembers a correct technical password for the life of the form, so the prompt appears only
    ''' once.
    ''' </summary>
    Private acertou_senha_tecnica As Boolean = False
    Private Sub btnCONSULTAS_SQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCONSULTAS_SQL.Click
        If Not acertou_senha_tecnica Then
            Using obj As New frmSENHA_TECNICA
                obj.ShowDialog()
                If (obj.LoginSucceeded) Then
                    acertou_senha_tecnica = True
                End If
            End Using
        End If
        If acertou_senha_tecnica Then
            pnlCONFIG.Visible = False
            pnlCONSULTAS.Visible = True
            txtSCRIPT.Focus()
        End If
    End Sub

    Private Sub btnSAIR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSAIR.Click
        Me.Close()
    End Sub

    Private Sub btnPROCURAR_NBACKUP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPROCURAR_NBACKUP.Click
        Dim obj As New OpenFileDialog
        If cboTIPO_DB.SelectedIndex = 2 Then 'Banco de Dados Firebird
            obj.Filter = mSessao.TraduzPalavra("Arquivo de backup NBackup.exe") & "|*.exe|" & mSessao.TraduzPalavra("Todos os arquivos") & "|*.*"
        End If
        ' Turning off the existence check allows typing a path that the dialog cannot confirm.
        obj.CheckFileExists = False

        If obj.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtCAMINHO_NBACKUP.Text = obj.FileName
        End If
    End Sub
End Class
