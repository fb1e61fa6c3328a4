''' <summary>
''' The small window that frmCONFIG shows while -s updates the database. It is painted while
''' frmEXEC_SCRIPT pumps messages during the run.
''' </summary>
Public Class frmAGUARDE
    Private mSessao As New Galnelia.Comum.Sessao

    Private Sub frmAGUARDE_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mSessao.CaminhoApp = My.Application.Info.DirectoryPath & "\"
        mSessao.LerArquivoIdioma()
        mSessao.TraduzTela(Me)
    End Sub
End Class
