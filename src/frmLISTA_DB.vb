''' <summary>
''' Lists the SQL Server instances on the network. OK hands the chosen row on as NomeServidor and
''' NomeInstancia, which is empty for a default instance.
''' </summary>
Public Class frmLISTA_DB
    Private mSessao As New Galnelia.Comum.Sessao

    Public NomeServidor As String = ""
    Public NomeInstancia As String = ""

    Private Sub frmLISTA_DB_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mSessao.CaminhoApp = My.Application.Info.DirectoryPath & "\"
        mSessao.LerArquivoIdioma()
        mSessao.TraduzTela(Me)

        Try
            dgvSERVIDORES.DataSource = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources()
        Catch ex As Exception
            ' Not every platform can enumerate the servers; Cancelar still closes the window.
            lblMENSAGEM.Text = mSessao.TraduzPalavra("Não foi possível ler a lista de servidores")
            lblMENSAGEM.Visible = True
            dgvSERVIDORES.Visible = False
            btnOK.Enabled = False
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If dgvSERVIDORES.CurrentRow Is Nothing Then Exit Sub
        Dim linha As DataRowView = CType(dgvSERVIDORES.CurrentRow.DataBoundItem, DataRowView)
        NomeServidor = linha("ServerName").ToString()
        NomeInstancia = linha("InstanceName").ToString()
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCANCELAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCANCELAR.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
