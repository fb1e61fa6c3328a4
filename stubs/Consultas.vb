' Stand-in for the maker's Galnelia.Comum library, which can't be had: runs a script's commands in
' order on the session's database, through Galnelia.DBA, and reports each one.
Imports System.Text.RegularExpressions
Imports Galnelia.DBA

Namespace Galnelia.Comum

    Public Class Consultas
        ''' <summary>Stands in a script for the name that ExecutaScripts is given.</summary>
        Public Const NOME_BANCO As String = "{NOME_BANCO}"
        ' Commands are separated by lines that hold only GO.
        Private Shared ReadOnly SEPARADOR As New Regex("^\s*GO\s*$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

        ''' <summary>Raised after each command; Erro is True when it failed.</summary>
        Public Event Mensagem(ByVal Comando As String, ByVal Descricao As String, ByVal Erro As Boolean)
        ''' <summary>Raised after the Mensagem of a command that returns columns.</summary>
        Public Event RecebeTabela(ByVal Tabela As DataTable)

        ''' <summary>Seconds a command may run.</summary>
        Public TimeOutResposta As Integer

        Private ReadOnly mSessao As Sessao
        Private ReadOnly enviaTabelas As Boolean
        Private conexao As IDBConnection
        Private cancelado As Boolean

        Public Sub New(ByVal Sessao As Sessao, Optional ByVal RetornaTabelas As Boolean = True)
            mSessao = Sessao
            enviaTabelas = RetornaTabelas
        End Sub

        ''' <summary>
        ''' A Consultas runs one script: a cancel that comes before the run starts stops it too.
        ''' </summary>
        Public Sub ExecutaScripts(ByVal Script As String, ByVal NomeBanco As String)
            Try
                conexao = Cria_Database(mSessao)
            Catch ex As Exception
                RaiseEvent Mensagem("", "Falha ao conectar com banco de dados: " & ex.Message, True)
                Exit Sub
            End Try

            Using conexao
                conexao.TimeOut = TimeOutResposta
                For Each comando As String In SEPARADOR.Split(Script.Replace(NOME_BANCO, NomeBanco))
                    If cancelado Then Exit For
                    If comando.Trim = "" Then Continue For
                    Try
                        Dim tabela As DataTable = conexao.RetornaTabela(comando, Integer.MaxValue)
                        If tabela.Columns.Count = 0 Then
                            RaiseEvent Mensagem(comando, "Comando executado com êxito", False)
                        Else
                            RaiseEvent Mensagem(comando, tabela.Rows.Count & " registro(s) retornado(s)", False)
                            If enviaTabelas Then RaiseEvent RecebeTabela(tabela)
                        End If
                    Catch ex As Exception
                        If Not cancelado Then RaiseEvent Mensagem(comando, ex.Message, True)
                    End Try
                Next
            End Using
            If cancelado Then RaiseEvent Mensagem("", "Execução cancelada", True)
        End Sub

        ''' <summary>Cancels the running command and runs no more.</summary>
        Public Sub CancelaExecucaoScript()
            cancelado = True
            If conexao IsNot Nothing Then conexao.Cancela()
        End Sub
    End Class

End Namespace
