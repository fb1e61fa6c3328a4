Imports Galnelia.Comum
Imports Galnelia.DBA

''' <summary>What the tests do as a person would through the forms, and what they read back.</summary>
Friend Module Apoio
    Public ReadOnly ARQUIVO_INI As String = Janelas.CaminhoApp & "conexao_db.ini"

    Public Function NomeNovo(ByVal Prefixo As String) As String
        Return Prefixo & "_" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    Public Function CarregaIni() As ConexaoBancoDeDados.stuCONFIG_BANCO
        Return New ConexaoBancoDeDados(New Sessao).CarregaArquivo(ARQUIVO_INI)
    End Function

    ''' <summary>Runs a command on the database that the settings name.</summary>
    Public Function Consulta(ByVal Dados As ConexaoBancoDeDados.stuCONFIG_BANCO, ByVal SQL As String) As DataTable
        Dim sessao As New Sessao With {.CaminhoApp = Janelas.CaminhoApp, .TipoBancoDeDados = Dados.TipoBancoDados}
        sessao.ConexaoBancoDeDados = New ConexaoBancoDeDados(sessao).RetornaStringConexao(Dados, False)
        Using conexao As IDBConnection = Cria_Database(sessao)
            Return conexao.RetornaTabela(SQL, 100)
        End Using
    End Function

    ''' <summary>
    ''' Fills the wizard's connection panel and clicks Iniciar; the wizard closes when the database
    ''' was created.
    ''' </summary>
    Public Function CriaPeloAssistente(ByVal Tipo As Integer, ByVal Servidor As String, Optional ByVal Nome As String = Nothing, Optional ByVal Provedor As Integer = 0) As frmASSISTENTE
        IO.File.Delete(ARQUIVO_INI)
        Dim assistente As New frmASSISTENTE
        assistente.Show()
        Janelas.Clica(assistente, "btnINICIAR")
        Janelas.Controle(Of ComboBox)(assistente, "cboTIPO_DB").SelectedIndex = Tipo
        If Tipo = 1 Then
            Janelas.Controle(Of ComboBox)(assistente, "cboAUTENTICACAO").SelectedIndex = Provedor
            Janelas.Controle(Of TextBox)(assistente, "txtUSUARIO").Text = "usuario"
        End If
        Janelas.Controle(Of TextBox)(assistente, "txtSERVIDOR").Text = Servidor
        If Nome IsNot Nothing Then Janelas.Controle(Of TextBox)(assistente, "txtNOME_BANCO").Text = Nome
        Using janelas As New Janelas
            Janelas.Clica(assistente, "btnINICIAR")
        End Using
        Return assistente
    End Function

    ''' <summary>A database on the SQL Server stand-in, made by the wizard, and its settings saved.</summary>
    Public Function CriaBancoSqlServer() As ConexaoBancoDeDados.stuCONFIG_BANCO
        CriaPeloAssistente(0, "localhost\SQLEXPRESS", NomeNovo("banco"))
        Return CarregaIni()
    End Function
End Module
