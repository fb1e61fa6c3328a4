' Runs a database creation or update SQL script against a given connection and shows the
' connection details while it runs. InformaAcao must be called first: it stores the session, the
' operation and the connection data that FazExecucao later reads. cmdEXECUTA, reached by the start
' button or a direct call, calls FazExecucao. That method picks a script file by operation and
' database type, runs it on a worker thread, and keeps the UI pumping until the thread ends.
' Mensagem events from Consultas append rows to the results form and set error flags. A clean
' creation run chains straight into the update script.
Imports Galnelia.Comum
Imports System.IO
Imports System.Text

Public Class frmEXEC_SCRIPT

    Public Enum TAcao
        CriarBanco = 0
        AtualizarBanco = 1
    End Enum

    ''' <summary>
    ''' Set by cmdEXECUTA; when True, the missing-script and success message boxes are not shown.
    ''' </summary>
    Dim silencioso As Boolean = False
    Private WithEvents objConsultas As Consultas

    Dim resultados As New frmRESULTADOS
    Dim oper As TAcao

    Private conexao As ConexaoBancoDeDados.stuCONFIG_BANCO

    Private CaminhoAPP As String
    Private mSessao As Sessao

    ''' <summary>
    ''' Set after the creation script is chosen. The chained update run then keeps the creation
    ''' results instead of clearing them, and skips its own success message, so only the outer call
    ''' can show one.
    ''' </summary>
    Private primeira_acao_silenciosa As Boolean = False
    Private ocorreu_erro As Boolean = False

    ''' <summary>
    ''' Starts True, so CriouBancoComSucesso reports failure until FazExecucao has actually run and
    ''' reset it.
    ''' </summary>
    Private ocorreu_erro_criacao As Boolean = True
    Public ReadOnly Property CriouBancoComSucesso() As Boolean
        Get
            Return Not ocorreu_erro_criacao
        End Get
    End Property

    Public Sub InformaAcao(ByVal DLLSessao As Sessao, ByVal TipoOperacao As TAcao, ByVal DadosConexao As ConexaoBancoDeDados.stuCONFIG_BANCO)

        mSessao = DLLSessao
        ' Both app-path values end with a backslash because script paths are appended directly to
        ' them.
        mSessao.CaminhoApp = My.Application.Info.DirectoryPath & "\"
        mSessao.LerArquivoIdioma()
        mSessao.TraduzTela(Me, Nothing, False, False)

        CaminhoAPP = Application.StartupPath & "\"

        oper = TipoOperacao
        conexao = DadosConexao

        lblTIPO_BANCO.Text = mSessao.TraduzPalavra("Tipo de Banco", False, False) & ":"
        lblSERVIDOR1.Text = mSessao.TraduzPalavra("Servidor", False, False) & ":"
        lblUSUARIO1.Text = mSessao.TraduzPalavra("Usuário", False, False) & ":"
        lblNOME_BANCO1.Text = mSessao.TraduzPalavra("Nome do banco", False, False) & ":"

        Select Case conexao.TipoBancoDados

            Case TiposBancoDeDados.SQLServer
                lblTipo.Text = "SQL Server"

            Case TiposBancoDeDados.ADO_Net
                lblTipo.Text = "ADO.Net"

            Case TiposBancoDeDados.FireBird
                lblTipo.Text = "Firebird"

            Case TiposBancoDeDados.SqlServerCE
                lblTipo.Text = "SQL Server CE"

            Case Else
                lblTipo.Text = "Oracle"

        End Select

        ' SQL Server CE has no server to display.
        If conexao.TipoBancoDados = TiposBancoDeDados.SqlServerCE Then
            lblServidor.Visible = False
        End If
        lblServidor.Text = conexao.NomeServidor
        lblUsuario.Text = conexao.Usuario
        lblNomeBanco.Text = conexao.NomeBanco

        ' Breaks long database names into rows every 34 characters. The For bound comes from the
        ' original length, and each inserted vbNewLine shifts later text by two characters.
        ' FazExecucao strips these breaks again before using the name.
        If lblNomeBanco.Text.Length > 34 Then
            For i As Integer = 34 To lblNomeBanco.Text.Length - 1 Step 34
                lblNomeBanco.Text = lblNomeBanco.Text.Insert(i, vbNewLine)
            Next
        End If

        If TipoOperacao = TAcao.AtualizarBanco Then
            Me.Text = mSessao.TraduzPalavra("Atualização de Banco de Dados", False, False)
            lblTITULO.Text = mSessao.TraduzPalavra("Atualizar Banco de Dados", False, False)

        Else
            Me.Text = mSessao.TraduzPalavra("Criação de Banco de Dados", False, False)
            lblTITULO.Text = mSessao.TraduzPalavra("Criar Banco de Dados", False, False)

        End If

    End Sub

    ''' <summary>
    ''' Every message goes to the results grid, not only errors.
    ''' </summary>
    Private Sub objConsultas_Mensagem(ByVal Comando As String, ByVal Descricao As String, ByVal Erro As Boolean) Handles objConsultas.Mensagem

        resultados.AdicionaLinha(Comando, Descricao)
        If Erro Then
            ocorreu_erro = True
            'verifica se apresentou erro na conexão, tanto se estiver atualizado o banco quanto se estiver criando o mesmo
            If (oper = TAcao.AtualizarBanco And Descricao.ToLower.Contains(mSessao.TraduzPalavra("falha ao conectar", False, False))) Or oper = TAcao.CriarBanco Or btnCANCELAR.Enabled = False Then

                ocorreu_erro_criacao = True
                btnVER_RESULTADOS.Image = My.Resources.erro

            End If
        End If

    End Sub

    Public Sub FazExecucao()

        ' Both flags are reset here, so after a chained run they reflect only the last script
        ' executed.
        ocorreu_erro_criacao = False
        ocorreu_erro = False

        Dim params(1) As String
        Dim script As StreamReader
        Dim arquivo As String = ""
        btnVER_RESULTADOS.Image = My.Resources.iJUST

        ' Each run gets a new Consultas; assigning the WithEvents field attaches the Mensagem
        ' handler to it.
        objConsultas = New Consultas(mSessao, False)
        objConsultas.TimeOutResposta = 300

        If Not primeira_acao_silenciosa Then resultados.LimpaDT()

        If oper = TAcao.CriarBanco Then

            Select Case conexao.TipoBancoDados

                Case TiposBancoDeDados.SQLServer
                    arquivo = CaminhoAPP & "scripts\SQL Server\1 - criacao SQL SERVER.sql"

                Case TiposBancoDeDados.SqlServerCE
                    arquivo = CaminhoAPP & "scripts\SQL Server\1 - criacao SQL SERVER.sql"

                Case TiposBancoDeDados.FireBird
                    arquivo = CaminhoAPP & "scripts\Firebird\1 - criacao FIREBIRD.sql"

                Case Else
                    arquivo = CaminhoAPP & "scripts\Oracle\1 - criacao ORACLE.sql"

            End Select

            primeira_acao_silenciosa = True

        Else

            Select Case conexao.TipoBancoDados

                Case TiposBancoDeDados.SQLServer
                    arquivo = CaminhoAPP & "scripts\SQL Server\2 - atualiza SQL SERVER.sql"

                Case TiposBancoDeDados.SqlServerCE
                    arquivo = CaminhoAPP & "scripts\SQL Server\2 - atualiza SQL SERVER.sql"

                Case TiposBancoDeDados.FireBird
                    arquivo = CaminhoAPP & "scripts\Firebird\2 - atualiza FIREBIRD.sql"

                Case Else
                    arquivo = CaminhoAPP & "scripts\Oracle\2 - atualiza ORACLE.sql"

            End Select

        End If

        If Not File.Exists(arquivo) Then

            If Not silencioso Then
                MsgBox(mSessao.TraduzPalavra("Arquivo de script não encontrado", False, False), MsgBoxStyle.Critical)
            End If
            ' A missing update script does not mark creation as failed.
            If oper = TAcao.CriarBanco Then ocorreu_erro_criacao = True
            Me.Close()

        Else

            script = New StreamReader(arquivo, Encoding.Default)
            params(0) = script.ReadToEnd

            ' For Oracle the user name is passed as the second parameter; for other types it is
            ' the database name.
            If conexao.TipoBancoDados = TiposBancoDeDados.OracleODP Or conexao.TipoBancoDados = TiposBancoDeDados.Oracle Then

                params(1) = lblUsuario.Text

            Else

                params(1) = lblNomeBanco.Text.Replace(vbLf, "").Replace(vbCr, "")

            End If

            script.Close()

            Dim Thread1 As Threading.Thread
            ' params(0) holds the whole script text and params(1) the target name, matching how
            ' executar_script unpacks them.
            Thread1 = New Threading.Thread(AddressOf executar_script)
            Thread1.Start(params)

            ' Polls every 50 ms with DoEvents, so the form stays responsive and Cancel can be
            ' clicked while the script runs.
            While Thread1.IsAlive

                Application.DoEvents()
                Threading.Thread.Sleep(50)

            End While

            ' Example: creation with no errors switches oper to update and recurses. The inner
            ' call keeps the results, skips the message and clears primeira_acao_silenciosa. The
            ' outer call then shows success only if the update also had no error.
            If oper = TAcao.CriarBanco And Not ocorreu_erro Then
                oper = TAcao.AtualizarBanco
                FazExecucao()
            End If

            ' Automatic and silent runs, and runs that reported an error, never show the success
            ' message.
            If Not primeira_acao_silenciosa And Not silencioso And Not IniciarExecucaoAutomatica And Not ocorreu_erro Then

                MsgBox(mSessao.TraduzPalavra("Processo concluído com êxito", False, False), MsgBoxStyle.Information)

            Else

                primeira_acao_silenciosa = False

            End If

        End If

    End Sub

    Private Sub executar_script(ByVal objeto As Object)

        ' Runs on the worker thread started by FazExecucao.
        objConsultas.ExecutaScripts(CType(objeto, String())(0), CType(objeto, String())(1))

    End Sub

    Private Sub btnCANCELAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCANCELAR.Click

        ' Disabling Cancel first matters, because the Mensagem handler treats any later error as a
        ' creation failure when this button is disabled.
        btnCANCELAR.Enabled = False
        btnINICIAR.Enabled = True
        objConsultas.CancelaExecucaoScript()
        btnVER_RESULTADOS.Image = My.Resources.erro
        Application.DoEvents()

    End Sub

    Private Sub btnFECHAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFECHAR.Click

        Me.Close()

    End Sub

    Private Sub btnVER_RESULTADOS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVER_RESULTADOS.Click

        resultados.ShowDialog()

    End Sub

    ''' <summary>
    ''' The optional silent argument lets code call this directly without message boxes. The button
    ''' click always passes the default False.
    ''' </summary>
    Public Sub cmdEXECUTA(ByVal sender As System.Object, ByVal e As System.EventArgs, Optional ByVal silent As Boolean = False) Handles btnINICIAR.Click

        silencioso = silent
        btnVER_RESULTADOS.Enabled = False
        btnCANCELAR.Enabled = True
        btnINICIAR.Enabled = False

        ' The marquee only animates because FazExecucao pumps messages while the worker runs.
        prbPROGRESSO.Style = ProgressBarStyle.Marquee
        prbPROGRESSO.MarqueeAnimationSpeed = 50
        FazExecucao()

        prbPROGRESSO.Style = ProgressBarStyle.Blocks
        prbPROGRESSO.MarqueeAnimationSpeed = 0
        btnCANCELAR.Enabled = False
        btnVER_RESULTADOS.Enabled = True

    End Sub

    Public IniciarExecucaoAutomatica As Boolean = False

    Private Sub frmEXEC_SCRIPT_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Me.Refresh()
        Application.DoEvents()

        ' PerformClick runs the whole execution synchronously, including any chained update. The
        ' form then waits one second and closes itself.
        If IniciarExecucaoAutomatica Then
            btnINICIAR.PerformClick()
            Threading.Thread.Sleep(1000)
            Me.Close()
        End If

    End Sub
End Class
