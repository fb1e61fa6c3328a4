' Stand-in for the maker's Galnelia.Comum library, which can't be had: the session that the forms
' hand around (program folder, system name, engine and connection string) and the translation of
' words and screens. The forms' Portuguese is the default language; a language file is read only
' when there is one.
Namespace Galnelia.Comum

    Public Class Sessao
        ' A line a word in the program's folder: the Portuguese word, "=", its translation.
        Public Const ARQUIVO_IDIOMA As String = "idioma.txt"

        Public CaminhoApp As String
        Public NomeSistema As String
        Public TipoBancoDeDados As TiposBancoDeDados
        Public ConexaoBancoDeDados As String

        Private ReadOnly traducoes As New Dictionary(Of String, String)

        Public Sub LerArquivoIdioma()
            traducoes.Clear()
            Dim arquivo As String = CaminhoApp & ARQUIVO_IDIOMA
            If Not IO.File.Exists(arquivo) Then Exit Sub
            For Each linha As String In IO.File.ReadAllLines(arquivo)
                Dim separador As Integer = linha.IndexOf("="c)
                If separador > 0 Then traducoes(linha.Substring(0, separador)) = linha.Substring(separador + 1)
            Next
        End Sub

        ''' <summary>
        ''' The word's translation, or the word itself. Opcao1 and Opcao2 are the maker's flags, which
        ''' some callers turn off; what they switch is not known from the callers, and here they
        ''' change nothing.
        ''' </summary>
        Public Function TraduzPalavra(ByVal Palavra As String, Optional ByVal Opcao1 As Boolean = True, Optional ByVal Opcao2 As Boolean = True) As String
            Dim traducao As String = Nothing
            If Palavra IsNot Nothing AndAlso traducoes.TryGetValue(Palavra, traducao) Then Return traducao
            Return Palavra
        End Function

        ''' <summary>
        ''' Translates the form's caption, its controls' texts and their tool tips. Opcao1 and Opcao2
        ''' as in TraduzPalavra.
        ''' </summary>
        Public Sub TraduzTela(ByVal Tela As Form, Optional ByVal Dicas As ToolTip = Nothing, Optional ByVal Opcao1 As Boolean = True, Optional ByVal Opcao2 As Boolean = True)
            If traducoes.Count = 0 Then Exit Sub
            Tela.Text = TraduzPalavra(Tela.Text)
            TraduzControles(Tela.Controls, Dicas)
        End Sub

        Private Sub TraduzControles(ByVal Controles As Control.ControlCollection, ByVal Dicas As ToolTip)
            For Each controle As Control In Controles
                ' Only texts that have a translation change, so typed values stay as they are.
                If traducoes.ContainsKey(controle.Text) Then controle.Text = traducoes(controle.Text)
                If Dicas IsNot Nothing AndAlso traducoes.ContainsKey(Dicas.GetToolTip(controle)) Then
                    Dicas.SetToolTip(controle, traducoes(Dicas.GetToolTip(controle)))
                End If
                TraduzControles(controle.Controls, Dicas)
            Next
        End Sub
    End Class

End Namespace
