' Stand-in for the maker's technical password window of Galnelia.Comum, which can't be had. The
' password is the maker's and is known to no one here: this window asks for it and refuses every
' one, so LoginSucceeded is never True.
Namespace Galnelia.Comum

    Public Class frmSENHA_TECNICA
        Inherits Form

        Private ReadOnly txtSENHA As New TextBox With {.UseSystemPasswordChar = True, .Left = 12, .Top = 12, .Width = 200}
        Private WithEvents btnOK As New Button With {.Text = "OK", .Left = 12, .Top = 40}
        Private ReadOnly mSessao As New Sessao

        Public ReadOnly Property LoginSucceeded As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New()
            Text = "Senha técnica"
            ClientSize = New Drawing.Size(224, 72)
            Controls.AddRange({txtSENHA, btnOK})
            AcceptButton = btnOK
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            MsgBox(mSessao.TraduzPalavra("Senha técnica inválida"), MsgBoxStyle.Critical)
            Close()
        End Sub
    End Class

End Namespace
