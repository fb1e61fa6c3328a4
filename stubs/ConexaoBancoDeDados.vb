' Stand-in for the maker's Galnelia.Comum library, which can't be had: the connection settings,
' kept in a plain INI file, and the connection string that each engine takes.
Namespace Galnelia.Comum

    Public Class ConexaoBancoDeDados
        Private Const SECAO As String = "[Conexao]"

        Public Structure stuCONFIG_BANCO
            Public TipoBancoDados As TiposBancoDeDados
            Public NomeServidor As String
            Public NomeBanco As String
            Public Usuario As String
            Public Senha As String
            Public SQLServerAutenticacaoWindows As Boolean
            Public CaminhoNBackup As String
        End Structure

        ' The maker's class takes the session; nothing here needs it.
        Public Sub New(ByVal Sessao As Sessao)
        End Sub

        Public Sub SalvaArquivo(ByVal Dados As stuCONFIG_BANCO, ByVal Arquivo As String)
            IO.File.WriteAllLines(Arquivo, {SECAO,
                "TipoBancoDados=" & Dados.TipoBancoDados.ToString(),
                "NomeServidor=" & Dados.NomeServidor,
                "NomeBanco=" & Dados.NomeBanco,
                "Usuario=" & Dados.Usuario,
                "Senha=" & Dados.Senha,
                "SQLServerAutenticacaoWindows=" & Dados.SQLServerAutenticacaoWindows.ToString(),
                "CaminhoNBackup=" & Dados.CaminhoNBackup})
        End Sub

        ''' <summary>
        ''' The settings saved by SalvaArquivo; with no file, empty values.
        ''' </summary>
        Public Function CarregaArquivo(ByVal Arquivo As String) As stuCONFIG_BANCO
            Dim valores As New Dictionary(Of String, String)
            If IO.File.Exists(Arquivo) Then
                For Each linha As String In IO.File.ReadAllLines(Arquivo)
                    Dim separador As Integer = linha.IndexOf("="c)
                    If separador > 0 Then valores(linha.Substring(0, separador).Trim) = linha.Substring(separador + 1)
                Next
            End If
            Dim Valor = Function(Chave As String) If(valores.ContainsKey(Chave), valores(Chave), "")

            Dim Dados As New stuCONFIG_BANCO
            If Valor("TipoBancoDados") <> "" Then Dados.TipoBancoDados = CType([Enum].Parse(GetType(TiposBancoDeDados), Valor("TipoBancoDados")), TiposBancoDeDados)
            Dados.NomeServidor = Valor("NomeServidor")
            Dados.NomeBanco = Valor("NomeBanco")
            Dados.Usuario = Valor("Usuario")
            Dados.Senha = Valor("Senha")
            Dados.SQLServerAutenticacaoWindows = (Valor("SQLServerAutenticacaoWindows") = Boolean.TrueString)
            Dados.CaminhoNBackup = Valor("CaminhoNBackup")
            Return Dados
        End Function

        ''' <summary>
        ''' The engine's connection string; without the database when SemBancoDefinido is True. SQL
        ''' Server CE's database is the .sdf file named in NomeServidor, and Oracle's is the user's
        ''' schema, so for them it is always there.
        ''' </summary>
        Public Function RetornaStringConexao(ByVal Dados As stuCONFIG_BANCO, ByVal SemBancoDefinido As Boolean) As String
            Dim texto As New Data.Common.DbConnectionStringBuilder
            Select Case Dados.TipoBancoDados
                Case TiposBancoDeDados.Firebird
                    texto("DataSource") = Dados.NomeServidor
                    If Not SemBancoDefinido Then texto("Database") = Dados.NomeBanco
                    texto("User") = Dados.Usuario
                    texto("Password") = Dados.Senha
                Case TiposBancoDeDados.SqlServerCE
                    texto("Data Source") = Dados.NomeServidor
                Case TiposBancoDeDados.SqlServer
                    texto("Data Source") = Dados.NomeServidor
                    If Not SemBancoDefinido Then texto("Initial Catalog") = Dados.NomeBanco
                    If Dados.SQLServerAutenticacaoWindows Then
                        texto("Integrated Security") = True
                    Else
                        texto("User ID") = Dados.Usuario
                        texto("Password") = Dados.Senha
                    End If
                Case Else
                    texto("Data Source") = Dados.NomeServidor
                    texto("User Id") = Dados.Usuario
                    texto("Password") = Dados.Senha
            End Select
            Return texto.ConnectionString
        End Function
    End Class

End Namespace
