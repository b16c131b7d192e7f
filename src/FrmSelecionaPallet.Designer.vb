<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelecionaPallet
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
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

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSelecionaPallet))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.C1F2 = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.C1F2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(262, 181)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(95, 49)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Concluir"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'C1F2
        '
        Me.C1F2.ColumnInfo = resources.GetString("C1F2.ColumnInfo")
        Me.C1F2.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.C1F2.Location = New System.Drawing.Point(12, 12)
        Me.C1F2.Name = "C1F2"
        Me.C1F2.Rows.DefaultSize = 21
        Me.C1F2.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.C1F2.Size = New System.Drawing.Size(345, 163)
        Me.C1F2.StyleInfo = resources.GetString("C1F2.StyleInfo")
        Me.C1F2.TabIndex = 141
        Me.C1F2.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'FrmSelecionaPallet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.ClientSize = New System.Drawing.Size(369, 236)
        Me.ControlBox = False
        Me.Controls.Add(Me.C1F2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmSelecionaPallet"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Seleciona Pallet"
        CType(Me.C1F2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents C1F2 As C1.Win.C1FlexGrid.C1FlexGrid
End Class
