' Stand-in for the maker's Galnelia.DBA library, which can't be had: its Firebird connection, on the
' real server through FirebirdSql.Data.FirebirdClient.
Imports System.Text.RegularExpressions
Imports FirebirdSql.Data.FirebirdClient
Imports FirebirdSql.Data.Services

Namespace Galnelia.DBA

    Friend Class ConexaoFirebird
        Inherits ConexaoBase

        ' isql's own commands, which Firebird takes over no connection: CREATE DATABASE 'file' and
        ' CONNECT 'file', each of which leaves the connection on that file.
        Private Shared ReadOnly CRIA_BANCO As New Regex("^CREATE\s+DATABASE\s+'([^']+)'", RegexOptions.IgnoreCase)
        Private Shared ReadOnly CONECTA As New Regex("^CONNECT\s+'([^']+)'", RegexOptions.IgnoreCase)

        Private ReadOnly dados As FbConnectionStringBuilder

        Public Sub New(ByVal StringConexao As String)
            dados = New FbConnectionStringBuilder(StringConexao)
            If dados.Database = "" Then
                ' No database chosen yet: the server and the login are checked through its services.
                Call New FbServerProperties(dados.ConnectionString).GetServerVersion()
            Else
                AbreBanco(dados.Database)
            End If
        End Sub

        Private Function NovaConexao(ByVal Arquivo As String) As FbConnection
            dados.Database = Caminho(Arquivo)
            Return New FbConnection(dados.ConnectionString)
        End Function

        Private Sub AbreBanco(ByVal Arquivo As String)
            Abre(NovaConexao(Arquivo))
        End Sub

        Protected Overrides Function ExecutaComandoDeBanco(ByVal SQL As String) As Boolean
            Dim comando As Match = CRIA_BANCO.Match(SQL)
            If comando.Success Then
                Dim existente As Boolean = False
                Try
                    Using teste As FbConnection = NovaConexao(comando.Groups(1).Value)
                        teste.Open()
                        existente = True
                    End Using
                Catch ex As FbException
                End Try
                If existente Then Throw New InvalidOperationException("Banco de dados já existente")
                FbConnection.CreateDatabase(dados.ConnectionString)
                AbreBanco(comando.Groups(1).Value)
                Return True
            End If

            comando = CONECTA.Match(SQL)
            If comando.Success Then AbreBanco(comando.Groups(1).Value)
            Return comando.Success
        End Function
    End Class

End Namespace
