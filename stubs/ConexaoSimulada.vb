' Stand-in for the SQL Server, SQL Server CE and Oracle servers, which can't be had here: each of
' their databases is a SQLite file, through Mono.Data.Sqlite. SQL Server keeps a file per database
' in a folder per server\instance under the folder "servidores" beside the program; SQL Server CE
' keeps the .sdf file itself, a bare name taken beside the program; Oracle keeps a file per server
' and user, the user's schema being taken as there. No credentials are checked.
Imports System.Data.Common
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Galnelia.Comum
Imports Mono.Data.Sqlite

Namespace Galnelia.DBA

    Friend Class ConexaoSimulada
        Inherits ConexaoBase

        Public Const PASTA_SERVIDORES As String = "servidores"
        Private Const EXTENSAO As String = ".db"
        Private Shared ReadOnly CRIA_BANCO As New Regex("^CREATE\s+DATABASE\s+\[?([^\]\s;]+)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly USA_BANCO As New Regex("^USE\s+\[?([^\]\s;]+)", RegexOptions.IgnoreCase)

        Private ReadOnly tipo As TiposBancoDeDados
        Private ReadOnly pastaServidor As String
        Private ReadOnly arquivoCE As String

        Public Sub New(ByVal Sessao As Sessao)
            Dim dados As New DbConnectionStringBuilder With {.ConnectionString = Sessao.ConexaoBancoDeDados}
            Dim servidor As String = CStr(dados("Data Source"))
            tipo = Sessao.TipoBancoDeDados

            If tipo = TiposBancoDeDados.SqlServerCE Then
                ' Until CREATE DATABASE makes the file, there is no database to run commands on.
                arquivoCE = Caminho(IO.Path.Combine(Sessao.CaminhoApp, servidor))
                If IO.File.Exists(arquivoCE) Then AbreArquivo(arquivoCE)
            Else
                pastaServidor = Caminho(IO.Path.Combine(Sessao.CaminhoApp & PASTA_SERVIDORES, servidor))
                If tipo <> TiposBancoDeDados.SqlServer Then
                    IO.Directory.CreateDirectory(pastaServidor)
                    AbreArquivo(IO.Path.Combine(pastaServidor, CStr(dados("User Id")) & EXTENSAO))
                ElseIf dados.ContainsKey("Initial Catalog") Then
                    AbreBanco(CStr(dados("Initial Catalog")))
                End If
            End If
        End Sub

        Private Function ArquivoDoBanco(ByVal Nome As String) As String
            Return IO.Path.Combine(pastaServidor, Nome & EXTENSAO)
        End Function

        Private Sub AbreBanco(ByVal Nome As String)
            Dim arquivo As String = ArquivoDoBanco(Nome)
            If Not IO.File.Exists(arquivo) Then
                Throw New InvalidOperationException(String.Format("Não foi possível abrir o banco de dados ""{0}""", Nome))
            End If
            AbreArquivo(arquivo)
        End Sub

        Private Sub AbreArquivo(ByVal Arquivo As String)
            Abre(New SqliteConnection("Data Source=" & Arquivo))
        End Sub

        ''' <summary>
        ''' Mono.Data.Sqlite's command cancels only a reader that it has handed out, and a query runs
        ''' its first step before that; the connection's own interrupt stops it at any point.
        ''' </summary>
        Public Overrides Sub Cancela()
            If Conexao Is Nothing Then Exit Sub
            Dim sqlite As Object = GetType(SqliteConnection).GetField("_sql", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Conexao)
            sqlite.GetType().GetMethod("Cancel", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(sqlite, Nothing)
        End Sub

        ''' <summary>
        ''' CREATE DATABASE makes the database's file, SQL Server CE's being its .sdf; USE switches to
        ''' a database, and SQL Server CE ignores it.
        ''' </summary>
        Protected Overrides Function ExecutaComandoDeBanco(ByVal SQL As String) As Boolean
            Dim comando As Match = CRIA_BANCO.Match(SQL)
            If comando.Success Then
                Dim arquivo As String = If(tipo = TiposBancoDeDados.SqlServerCE, arquivoCE, ArquivoDoBanco(comando.Groups(1).Value))
                If IO.File.Exists(arquivo) Then Throw New InvalidOperationException("Banco de dados já existente")
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(arquivo))
                SqliteConnection.CreateFile(arquivo)
                If tipo = TiposBancoDeDados.SqlServerCE Then AbreArquivo(arquivo)
                Return True
            End If

            comando = USA_BANCO.Match(SQL)
            If comando.Success AndAlso tipo <> TiposBancoDeDados.SqlServerCE Then AbreBanco(comando.Groups(1).Value)
            Return comando.Success
        End Function
    End Class

End Namespace
