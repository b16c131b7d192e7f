<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProducaoManual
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
        Me.C1Peso = New C1.Win.C1Input.C1NumericEdit()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtProducaoManual = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NumQt = New System.Windows.Forms.NumericUpDown()
        Me.CbPrinter1 = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CkPPAllet = New System.Windows.Forms.CheckBox()
        Me.RbPrinterOFF = New System.Windows.Forms.RadioButton()
        Me.NumPorta = New System.Windows.Forms.NumericUpDown()
        Me.TxtIPImpressora = New System.Windows.Forms.TextBox()
        Me.RbPrinterET = New System.Windows.Forms.RadioButton()
        Me.RbPrinterW = New System.Windows.Forms.RadioButton()
        CType(Me.C1Peso, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumQt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumPorta, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1Peso
        '
        Me.C1Peso.BackColor = System.Drawing.Color.White
        Me.C1Peso.BorderColor = System.Drawing.SystemColors.WindowFrame
        Me.C1Peso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1Peso.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.C1Peso.Calculator.VisualStyle = CType(1, C1.Win.C1Input.VisualStyle)
        Me.C1Peso.Calculator.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        Me.C1Peso.CustomFormat = "00,000"
        Me.C1Peso.DataType = GetType(Double)
        Me.C1Peso.DisplayFormat.FormatType = CType(2, C1.Win.C1Input.FormatTypeEnum)
        Me.C1Peso.DisplayFormat.Inherit = CType(220, C1.Win.C1Input.FormatInfoInheritFlags)
        Me.C1Peso.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Peso.FormatType = CType(2, C1.Win.C1Input.FormatTypeEnum)
        Me.C1Peso.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.C1Peso.Location = New System.Drawing.Point(213, 37)
        Me.C1Peso.Name = "C1Peso"
        Me.C1Peso.Size = New System.Drawing.Size(280, 42)
        Me.C1Peso.TabIndex = 1
        Me.C1Peso.Tag = Nothing
        Me.C1Peso.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.C1Peso.Value = 0R
        Me.C1Peso.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(252, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 24)
        Me.Label1.TabIndex = 157
        Me.Label1.Text = "Digitar Peso"
        '
        'BtProducaoManual
        '
        Me.BtProducaoManual.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.BtProducaoManual.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtProducaoManual.Location = New System.Drawing.Point(481, 164)
        Me.BtProducaoManual.Name = "BtProducaoManual"
        Me.BtProducaoManual.Size = New System.Drawing.Size(119, 49)
        Me.BtProducaoManual.TabIndex = 2
        Me.BtProducaoManual.Text = "Produção" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Manual"
        Me.BtProducaoManual.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(356, 164)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(119, 49)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Cancelar"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(89, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 24)
        Me.Label2.TabIndex = 158
        Me.Label2.Text = "Quantidade"
        '
        'NumQt
        '
        Me.NumQt.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumQt.Location = New System.Drawing.Point(87, 37)
        Me.NumQt.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumQt.Name = "NumQt"
        Me.NumQt.Size = New System.Drawing.Size(120, 44)
        Me.NumQt.TabIndex = 0
        Me.NumQt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumQt.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CbPrinter1
        '
        Me.CbPrinter1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbPrinter1.FormattingEnabled = True
        Me.CbPrinter1.Location = New System.Drawing.Point(11, 24)
        Me.CbPrinter1.Name = "CbPrinter1"
        Me.CbPrinter1.Size = New System.Drawing.Size(577, 21)
        Me.CbPrinter1.TabIndex = 159
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(11, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 24)
        Me.Label3.TabIndex = 160
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CkPPAllet)
        Me.GroupBox1.Controls.Add(Me.RbPrinterOFF)
        Me.GroupBox1.Controls.Add(Me.NumPorta)
        Me.GroupBox1.Controls.Add(Me.TxtIPImpressora)
        Me.GroupBox1.Controls.Add(Me.RbPrinterET)
        Me.GroupBox1.Controls.Add(Me.RbPrinterW)
        Me.GroupBox1.Controls.Add(Me.CbPrinter1)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 95)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(597, 63)
        Me.GroupBox1.TabIndex = 161
        Me.GroupBox1.TabStop = False
        '
        'CkPPAllet
        '
        Me.CkPPAllet.AutoSize = True
        Me.CkPPAllet.Location = New System.Drawing.Point(434, 0)
        Me.CkPPAllet.Name = "CkPPAllet"
        Me.CkPPAllet.Size = New System.Drawing.Size(118, 17)
        Me.CkPPAllet.TabIndex = 166
        Me.CkPPAllet.Text = "Somente Etiq Pallet"
        Me.CkPPAllet.UseVisualStyleBackColor = True
        '
        'RbPrinterOFF
        '
        Me.RbPrinterOFF.AutoSize = True
        Me.RbPrinterOFF.Location = New System.Drawing.Point(328, 0)
        Me.RbPrinterOFF.Name = "RbPrinterOFF"
        Me.RbPrinterOFF.Size = New System.Drawing.Size(82, 17)
        Me.RbPrinterOFF.TabIndex = 165
        Me.RbPrinterOFF.Text = "Nao imprimir"
        Me.RbPrinterOFF.UseVisualStyleBackColor = True
        '
        'NumPorta
        '
        Me.NumPorta.Location = New System.Drawing.Point(201, 25)
        Me.NumPorta.Maximum = New Decimal(New Integer() {65000, 0, 0, 0})
        Me.NumPorta.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumPorta.Name = "NumPorta"
        Me.NumPorta.Size = New System.Drawing.Size(66, 20)
        Me.NumPorta.TabIndex = 164
        Me.NumPorta.Value = New Decimal(New Integer() {9100, 0, 0, 0})
        Me.NumPorta.Visible = False
        '
        'TxtIPImpressora
        '
        Me.TxtIPImpressora.Location = New System.Drawing.Point(11, 25)
        Me.TxtIPImpressora.Name = "TxtIPImpressora"
        Me.TxtIPImpressora.Size = New System.Drawing.Size(184, 20)
        Me.TxtIPImpressora.TabIndex = 163
        Me.TxtIPImpressora.Visible = False
        '
        'RbPrinterET
        '
        Me.RbPrinterET.AutoSize = True
        Me.RbPrinterET.Location = New System.Drawing.Point(153, 0)
        Me.RbPrinterET.Name = "RbPrinterET"
        Me.RbPrinterET.Size = New System.Drawing.Size(157, 17)
        Me.RbPrinterET.TabIndex = 162
        Me.RbPrinterET.Text = "Impressora de rede ethernet"
        Me.RbPrinterET.UseVisualStyleBackColor = True
        '
        'RbPrinterW
        '
        Me.RbPrinterW.AutoSize = True
        Me.RbPrinterW.Checked = True
        Me.RbPrinterW.Location = New System.Drawing.Point(15, 0)
        Me.RbPrinterW.Name = "RbPrinterW"
        Me.RbPrinterW.Size = New System.Drawing.Size(123, 17)
        Me.RbPrinterW.TabIndex = 161
        Me.RbPrinterW.TabStop = True
        Me.RbPrinterW.Text = "Impressora Windows"
        Me.RbPrinterW.UseVisualStyleBackColor = True
        '
        'FrmProducaoManual
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.ClientSize = New System.Drawing.Size(608, 223)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.NumQt)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.BtProducaoManual)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.C1Peso)
        Me.Name = "FrmProducaoManual"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Produção Manual"
        CType(Me.C1Peso, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumQt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NumPorta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents C1Peso As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtProducaoManual As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumQt As System.Windows.Forms.NumericUpDown
    Friend WithEvents CbPrinter1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RbPrinterET As System.Windows.Forms.RadioButton
    Friend WithEvents RbPrinterW As System.Windows.Forms.RadioButton
    Friend WithEvents NumPorta As System.Windows.Forms.NumericUpDown
    Friend WithEvents TxtIPImpressora As System.Windows.Forms.TextBox
    Friend WithEvents RbPrinterOFF As System.Windows.Forms.RadioButton
    Friend WithEvents CkPPAllet As System.Windows.Forms.CheckBox
End Class
