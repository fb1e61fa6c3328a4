''' <summary>
''' Collects command/result text pairs in a DataTable and shows them in a grid. Callers add rows
''' with AdicionaLinha before the form loads. The table is created on the first row with translated
''' column headers, and LimpaDT empties rows but keeps the columns.
''' </summary>
Public Class frmRESULTADOS
    Private xDT As DataTable
    Private mSessao As New Galnelia.Comum.Sessao

    Public Sub AdicionaLinha(ByVal Comando As String, ByVal Resultado As String)
        ' The command is flattened to one line, with tabs becoming spaces.
        Comando = Comando.Replace(vbLf, "").Replace(vbCr, "").Replace(vbTab, " ")

        ' A result containing one of these phrases is replaced entirely by its translated text.
        If Resultado.Contains("Falha ao conectar com banco de dados") Then
            Resultado = mSessao.TraduzPalavra("Falha ao conectar com o banco de dados")

        ElseIf Resultado.Contains("Banco de dados já existente") Then
            Resultado = mSessao.TraduzPalavra("Banco de dados já existente")
        End If

        If xDT Is Nothing Then
            xDT = New DataTable
            xDT.Columns.Add(mSessao.TraduzPalavra("Comando"), GetType(String))
            xDT.Columns.Add(mSessao.TraduzPalavra("Resultado"), GetType(String))
        End If

        xDT.Rows.Add(Comando, Resultado.Replace(vbLf, "").Replace(vbCr, ""))
    End Sub

    Public Sub LimpaDT()
        If xDT IsNot Nothing Then
            xDT.Rows.Clear()
        End If
    End Sub

    Private Sub frmRESULTADOS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' xDT is Nothing if no row was ever added, which leaves the grid without columns; the
        ' count check guards the width code.
        dgvRESULTADO.DataSource = xDT
        If dgvRESULTADO.Columns.Count > 0 Then
            ' Each column gets half the working-area width minus 30, e.g. 1920 gives 930.
            dgvRESULTADO.Columns(0).Width = CInt(Screen.GetWorkingArea(New Point).Width() / 2) - 30
            dgvRESULTADO.Columns(1).Width = dgvRESULTADO.Columns(0).Width
        End If
        mSessao.CaminhoApp = My.Application.Info.DirectoryPath & "\"
        mSessao.LerArquivoIdioma()
        mSessao.TraduzTela(Me)
    End Sub

    Private Sub btnFECHAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFECHAR.Click
        Close()
    End Sub
End Class
