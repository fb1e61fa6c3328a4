<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAGUARDE
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAGUARDE))
        Me.imgPROC = New System.Windows.Forms.PictureBox
        Me.lblAGUARDE = New System.Windows.Forms.Label
        CType(Me.imgPROC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imgPROC
        '
        Me.imgPROC.Image = My.Resources.Resources.carregando
        Me.imgPROC.Location = New System.Drawing.Point(12, 14)
        Me.imgPROC.Name = "imgPROC"
        Me.imgPROC.Size = New System.Drawing.Size(22, 22)
        Me.imgPROC.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgPROC.TabIndex = 0
        Me.imgPROC.TabStop = False
        '
        'lblAGUARDE
        '
        Me.lblAGUARDE.AutoSize = True
        Me.lblAGUARDE.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAGUARDE.Location = New System.Drawing.Point(44, 17)
        Me.lblAGUARDE.Name = "lblAGUARDE"
        Me.lblAGUARDE.Size = New System.Drawing.Size(78, 16)
        Me.lblAGUARDE.TabIndex = 1
        Me.lblAGUARDE.Text = "Aguarde..."
        '
        'frmAGUARDE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(220, 50)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblAGUARDE)
        Me.Controls.Add(Me.imgPROC)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAGUARDE"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuração do banco de dados"
        CType(Me.imgPROC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents imgPROC As System.Windows.Forms.PictureBox
    Friend WithEvents lblAGUARDE As System.Windows.Forms.Label
End Class
