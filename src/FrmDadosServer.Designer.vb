<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDadosServer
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CbDatabaseTipo = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtIpServidor = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtUserServidor = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtPasswordMySQL = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtBancoDeDados = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtPortaMySQL = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtDriverMySQL = New System.Windows.Forms.TextBox()
        Me.BtSalvar = New System.Windows.Forms.Button()
        Me.BtCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Tipo de banco"
        '
        'CbDatabaseTipo
        '
        Me.CbDatabaseTipo.Items.AddRange(New Object() {"MySQL", "SQLServer"})
        Me.CbDatabaseTipo.Location = New System.Drawing.Point(120, 15)
        Me.CbDatabaseTipo.Name = "CbDatabaseTipo"
        Me.CbDatabaseTipo.Size = New System.Drawing.Size(220, 20)
        Me.CbDatabaseTipo.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Servidor"
        '
        'TxtIpServidor
        '
        Me.TxtIpServidor.Location = New System.Drawing.Point(120, 45)
        Me.TxtIpServidor.Name = "TxtIpServidor"
        Me.TxtIpServidor.Size = New System.Drawing.Size(220, 20)
        Me.TxtIpServidor.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Usuario"
        '
        'TxtUserServidor
        '
        Me.TxtUserServidor.Location = New System.Drawing.Point(120, 75)
        Me.TxtUserServidor.Name = "TxtUserServidor"
        Me.TxtUserServidor.Size = New System.Drawing.Size(220, 20)
        Me.TxtUserServidor.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 108)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Senha"
        '
        'TxtPasswordMySQL
        '
        Me.TxtPasswordMySQL.Location = New System.Drawing.Point(120, 105)
        Me.TxtPasswordMySQL.Name = "TxtPasswordMySQL"
        Me.TxtPasswordMySQL.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPasswordMySQL.Size = New System.Drawing.Size(220, 20)
        Me.TxtPasswordMySQL.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 138)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Banco de dados"
        '
        'TxtBancoDeDados
        '
        Me.TxtBancoDeDados.Location = New System.Drawing.Point(120, 135)
        Me.TxtBancoDeDados.Name = "TxtBancoDeDados"
        Me.TxtBancoDeDados.Size = New System.Drawing.Size(220, 20)
        Me.TxtBancoDeDados.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 168)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Porta"
        '
        'TxtPortaMySQL
        '
        Me.TxtPortaMySQL.Location = New System.Drawing.Point(120, 165)
        Me.TxtPortaMySQL.Name = "TxtPortaMySQL"
        Me.TxtPortaMySQL.Size = New System.Drawing.Size(220, 20)
        Me.TxtPortaMySQL.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 198)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Driver"
        '
        'TxtDriverMySQL
        '
        Me.TxtDriverMySQL.Location = New System.Drawing.Point(120, 195)
        Me.TxtDriverMySQL.Name = "TxtDriverMySQL"
        Me.TxtDriverMySQL.Size = New System.Drawing.Size(220, 20)
        Me.TxtDriverMySQL.TabIndex = 13
        '
        'BtSalvar
        '
        Me.BtSalvar.Location = New System.Drawing.Point(164, 230)
        Me.BtSalvar.Name = "BtSalvar"
        Me.BtSalvar.Size = New System.Drawing.Size(85, 35)
        Me.BtSalvar.TabIndex = 14
        Me.BtSalvar.Text = "Salvar"
        Me.BtSalvar.UseVisualStyleBackColor = True
        '
        'BtCancelar
        '
        Me.BtCancelar.Location = New System.Drawing.Point(255, 230)
        Me.BtCancelar.Name = "BtCancelar"
        Me.BtCancelar.Size = New System.Drawing.Size(85, 35)
        Me.BtCancelar.TabIndex = 15
        Me.BtCancelar.Text = "Cancelar"
        Me.BtCancelar.UseVisualStyleBackColor = True
        '
        'FrmDadosServer
        '
        Me.AcceptButton = Me.BtSalvar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.CancelButton = Me.BtCancelar
        Me.ClientSize = New System.Drawing.Size(352, 277)
        Me.Controls.Add(Me.BtCancelar)
        Me.Controls.Add(Me.BtSalvar)
        Me.Controls.Add(Me.TxtDriverMySQL)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxtPortaMySQL)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtBancoDeDados)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtPasswordMySQL)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtUserServidor)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtIpServidor)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CbDatabaseTipo)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDadosServer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Conexão com o servidor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CbDatabaseTipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtIpServidor As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtUserServidor As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtPasswordMySQL As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtBancoDeDados As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtPortaMySQL As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtDriverMySQL As System.Windows.Forms.TextBox
    Friend WithEvents BtSalvar As System.Windows.Forms.Button
    Friend WithEvents BtCancelar As System.Windows.Forms.Button
End Class
