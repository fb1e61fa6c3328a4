''' <summary>
''' Searches the cells of a DataGridView handed in by the caller for the typed text, ignoring case,
''' and makes the first matching cell the grid's current cell. The scan runs row by row, left to
''' right. It starts at the top-left cell, or just after the current cell when optPROXIMO is
''' checked. Enter runs the search and Escape closes the form. The form's text and the not-found
''' message go through mSessao after Load reads the language file.
''' </summary>
Public Class frmPROCURA
	Private grid As DataGridView
    Private mSessao As New Galnelia.Comum.Sessao()

	Public Sub New(ByVal DataGrid As DataGridView)
		
		' This call is required by the designer.
		InitializeComponent()
		
		' Add any initialization after the InitializeComponent() call.
		grid = DataGrid
	End Sub
	
	Private Sub btnFECHAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFECHAR.Click
		Me.Close()
	End Sub

	Private Sub btnPROCURAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPROCURAR.Click
		If String.IsNullOrEmpty(txtPROCURA.Text) Then Exit Sub

		Dim linha As Integer = 0
		Dim coluna As Integer = 0
		
		If Me.optPROXIMO.Checked = True Then
			If Not grid.CurrentCell Is Nothing Then
				linha = grid.CurrentCell.RowIndex
				' Starting one column past the current cell skips the match already selected. Past
				' the last column it wraps to column 0 of the next row: with 5 columns, row 2 col
				' 4 becomes row 3 col 0. Past the last row the loop never runs and the not-found
				' message appears, with no wrap to the top.
				coluna = grid.CurrentCell.ColumnIndex + 1
				If coluna >= grid.Columns.Count Then
					coluna = 0
					linha = linha + 1
				End If
			End If
		End If
			
		For lin As Integer = linha To grid.Rows.Count - 1
			For col As Integer = coluna To grid.Columns.Count - 1
				Dim conteudo As Object = grid.Rows(lin).Cells(col).Value
				If conteudo Is Nothing Then
					' Empty cells compare as an empty string so ToString can be called.
					conteudo = ""
				End If
				
				If conteudo.ToString().ToUpper().Contains(txtPROCURA.Text.ToUpper()) Then
					grid.CurrentCell = grid.Rows(lin).Cells(col)
					grid.FirstDisplayedScrollingColumnIndex = col
					Exit Sub
				End If
			Next
			' Only the first scanned row begins at the offset column.
			coluna = 0
		Next
		
		MsgBox(mSessao.TraduzPalavra("Não encontrado"), MsgBoxStyle.Information)
	End Sub
	
	Private Sub frmPROCURA_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If e.KeyCode = Keys.Escape Then
			Me.Close()
		ElseIf e.KeyCode = Keys.Enter Then
			btnPROCURAR_Click(sender, e)
		End If
	End Sub

    Private Sub frmPROCURA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mSessao.CaminhoApp = My.Application.Info.DirectoryPath & "\"
        mSessao.LerArquivoIdioma()
        mSessao.TraduzTela(Me)
    End Sub
End Class
