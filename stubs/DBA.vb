' Stand-in for the maker's Galnelia.DBA library, which can't be had: a connection to the session's
' database that runs one command at a time. Firebird goes to the real server through
' FirebirdSql.Data.FirebirdClient; SQL Server, SQL Server CE and Oracle, which can't be had here, go
' to ConexaoSimulada.
Imports System.Data.Common
Imports Galnelia.Comum

Namespace Galnelia.DBA

    Public Interface IDBConnection
        Inherits IDisposable
        ''' <summary>Seconds a command may run.</summary>
        Property TimeOut As Integer
        ''' <summary>
        ''' Runs the command; the table holds its columns and at most Registros rows, and no column
        ''' when the command returns none.
        ''' </summary>
        Function RetornaTabela(ByVal SQL As String, ByVal Registros As Integer) As DataTable
        ''' <summary>Cancels the command that is running.</summary>
        Sub Cancela()
    End Interface

    Public Module modDBA
        ''' <summary>
        ''' Connects to the session's engine with its connection string; a connection that fails
        ''' throws.
        ''' </summary>
        Public Function Cria_Database(ByVal Sessao As Sessao) As IDBConnection
            If Sessao.TipoBancoDeDados = TiposBancoDeDados.Firebird Then
                Return New ConexaoFirebird(Sessao.ConexaoBancoDeDados)
            End If
            Return New ConexaoSimulada(Sessao)
        End Function
    End Module

    Friend MustInherit Class ConexaoBase
        Implements IDBConnection

        ' Nothing while no database is chosen.
        Protected Conexao As DbConnection
        Private comandoAtual As DbCommand

        Public Property TimeOut As Integer Implements IDBConnection.TimeOut

        ''' <summary>
        ''' Carries out the engine's own commands that choose or create a database, and returns True
        ''' when SQL was one of them.
        ''' </summary>
        Protected MustOverride Function ExecutaComandoDeBanco(ByVal SQL As String) As Boolean

        ' The forms join folders and files with a backslash, which the engines take as part of a name.
        Protected Shared Function Caminho(ByVal Arquivo As String) As String
            Return Arquivo.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Protected Sub Abre(ByVal NovaConexao As DbConnection)
            NovaConexao.Open()
            If Conexao IsNot Nothing Then Conexao.Dispose()
            Conexao = NovaConexao
        End Sub

        Public Function RetornaTabela(ByVal SQL As String, ByVal Registros As Integer) As DataTable Implements IDBConnection.RetornaTabela
            Dim tabela As New DataTable
            If ExecutaComandoDeBanco(SQL.Trim) Then Return tabela
            If Conexao Is Nothing Then Throw New InvalidOperationException("Nenhum banco de dados selecionado")

            Using comando As DbCommand = Conexao.CreateCommand()
                comando.CommandText = SQL
                comando.CommandTimeout = TimeOut
                comandoAtual = comando
                Try
                    Using leitor As DbDataReader = comando.ExecuteReader()
                        For i As Integer = 0 To leitor.FieldCount - 1
                            tabela.Columns.Add(leitor.GetName(i), leitor.GetFieldType(i))
                        Next
                        Dim valores(leitor.FieldCount - 1) As Object
                        Do While tabela.Rows.Count < Registros AndAlso leitor.Read()
                            leitor.GetValues(valores)
                            tabela.Rows.Add(valores)
                        Loop
                    End Using
                Finally
                    comandoAtual = Nothing
                End Try
            End Using
            Return tabela
        End Function

        Public Overridable Sub Cancela() Implements IDBConnection.Cancela
            Dim comando As DbCommand = comandoAtual
            If comando IsNot Nothing Then comando.Cancel()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Conexao IsNot Nothing Then Conexao.Dispose()
        End Sub
    End Class

End Namespace
