<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Ck16 = New System.Windows.Forms.CheckBox()
        Me.Ck14 = New System.Windows.Forms.CheckBox()
        Me.Ck13 = New System.Windows.Forms.CheckBox()
        Me.Ck15 = New System.Windows.Forms.CheckBox()
        Me.Ck12 = New System.Windows.Forms.CheckBox()
        Me.Ck10 = New System.Windows.Forms.CheckBox()
        Me.Ck09 = New System.Windows.Forms.CheckBox()
        Me.Ck11 = New System.Windows.Forms.CheckBox()
        Me.Ck08 = New System.Windows.Forms.CheckBox()
        Me.Ck06 = New System.Windows.Forms.CheckBox()
        Me.Ck05 = New System.Windows.Forms.CheckBox()
        Me.Ck07 = New System.Windows.Forms.CheckBox()
        Me.Ck04 = New System.Windows.Forms.CheckBox()
        Me.Ck02 = New System.Windows.Forms.CheckBox()
        Me.Ck01 = New System.Windows.Forms.CheckBox()
        Me.Ck03 = New System.Windows.Forms.CheckBox()
        Me.Back1 = New System.ComponentModel.BackgroundWorker()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Ck16)
        Me.GroupBox1.Controls.Add(Me.Ck14)
        Me.GroupBox1.Controls.Add(Me.Ck13)
        Me.GroupBox1.Controls.Add(Me.Ck15)
        Me.GroupBox1.Controls.Add(Me.Ck12)
        Me.GroupBox1.Controls.Add(Me.Ck10)
        Me.GroupBox1.Controls.Add(Me.Ck09)
        Me.GroupBox1.Controls.Add(Me.Ck11)
        Me.GroupBox1.Controls.Add(Me.Ck08)
        Me.GroupBox1.Controls.Add(Me.Ck06)
        Me.GroupBox1.Controls.Add(Me.Ck05)
        Me.GroupBox1.Controls.Add(Me.Ck07)
        Me.GroupBox1.Controls.Add(Me.Ck04)
        Me.GroupBox1.Controls.Add(Me.Ck02)
        Me.GroupBox1.Controls.Add(Me.Ck01)
        Me.GroupBox1.Controls.Add(Me.Ck03)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(57, 34)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(146, 159)
        Me.GroupBox1.TabIndex = 155
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sinais Entrada"
        '
        'Ck16
        '
        Me.Ck16.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck16.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck16.AutoSize = True
        Me.Ck16.BackColor = System.Drawing.Color.White
        Me.Ck16.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck16.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck16.Location = New System.Drawing.Point(111, 111)
        Me.Ck16.Name = "Ck16"
        Me.Ck16.Size = New System.Drawing.Size(29, 24)
        Me.Ck16.TabIndex = 161
        Me.Ck16.Text = "16"
        Me.Ck16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck16.UseVisualStyleBackColor = False
        '
        'Ck14
        '
        Me.Ck14.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck14.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck14.AutoSize = True
        Me.Ck14.BackColor = System.Drawing.Color.White
        Me.Ck14.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck14.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck14.Location = New System.Drawing.Point(41, 111)
        Me.Ck14.Name = "Ck14"
        Me.Ck14.Size = New System.Drawing.Size(29, 24)
        Me.Ck14.TabIndex = 164
        Me.Ck14.Text = "14"
        Me.Ck14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck14.UseVisualStyleBackColor = False
        '
        'Ck13
        '
        Me.Ck13.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck13.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck13.AutoSize = True
        Me.Ck13.BackColor = System.Drawing.Color.White
        Me.Ck13.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck13.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck13.Location = New System.Drawing.Point(6, 111)
        Me.Ck13.Name = "Ck13"
        Me.Ck13.Size = New System.Drawing.Size(29, 24)
        Me.Ck13.TabIndex = 162
        Me.Ck13.Text = "13"
        Me.Ck13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck13.UseVisualStyleBackColor = False
        '
        'Ck15
        '
        Me.Ck15.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck15.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck15.AutoSize = True
        Me.Ck15.BackColor = System.Drawing.Color.White
        Me.Ck15.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck15.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck15.Location = New System.Drawing.Point(76, 111)
        Me.Ck15.Name = "Ck15"
        Me.Ck15.Size = New System.Drawing.Size(29, 24)
        Me.Ck15.TabIndex = 163
        Me.Ck15.Text = "15"
        Me.Ck15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck15.UseVisualStyleBackColor = False
        '
        'Ck12
        '
        Me.Ck12.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck12.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck12.AutoSize = True
        Me.Ck12.BackColor = System.Drawing.Color.White
        Me.Ck12.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck12.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck12.Location = New System.Drawing.Point(111, 81)
        Me.Ck12.Name = "Ck12"
        Me.Ck12.Size = New System.Drawing.Size(29, 24)
        Me.Ck12.TabIndex = 157
        Me.Ck12.Text = "12"
        Me.Ck12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck12.UseVisualStyleBackColor = False
        '
        'Ck10
        '
        Me.Ck10.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck10.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck10.AutoSize = True
        Me.Ck10.BackColor = System.Drawing.Color.White
        Me.Ck10.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck10.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck10.Location = New System.Drawing.Point(41, 81)
        Me.Ck10.Name = "Ck10"
        Me.Ck10.Size = New System.Drawing.Size(29, 24)
        Me.Ck10.TabIndex = 160
        Me.Ck10.Text = "10"
        Me.Ck10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck10.UseVisualStyleBackColor = False
        '
        'Ck09
        '
        Me.Ck09.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck09.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck09.AutoSize = True
        Me.Ck09.BackColor = System.Drawing.Color.White
        Me.Ck09.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck09.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck09.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck09.Location = New System.Drawing.Point(6, 81)
        Me.Ck09.Name = "Ck09"
        Me.Ck09.Size = New System.Drawing.Size(29, 24)
        Me.Ck09.TabIndex = 158
        Me.Ck09.Text = "09"
        Me.Ck09.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck09.UseVisualStyleBackColor = False
        '
        'Ck11
        '
        Me.Ck11.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck11.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck11.AutoSize = True
        Me.Ck11.BackColor = System.Drawing.Color.White
        Me.Ck11.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck11.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck11.Location = New System.Drawing.Point(76, 81)
        Me.Ck11.Name = "Ck11"
        Me.Ck11.Size = New System.Drawing.Size(28, 24)
        Me.Ck11.TabIndex = 159
        Me.Ck11.Text = "11"
        Me.Ck11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck11.UseVisualStyleBackColor = False
        '
        'Ck08
        '
        Me.Ck08.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck08.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck08.AutoSize = True
        Me.Ck08.BackColor = System.Drawing.Color.White
        Me.Ck08.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck08.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck08.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck08.Location = New System.Drawing.Point(111, 51)
        Me.Ck08.Name = "Ck08"
        Me.Ck08.Size = New System.Drawing.Size(29, 24)
        Me.Ck08.TabIndex = 153
        Me.Ck08.Text = "08"
        Me.Ck08.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck08.UseVisualStyleBackColor = False
        '
        'Ck06
        '
        Me.Ck06.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck06.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck06.AutoSize = True
        Me.Ck06.BackColor = System.Drawing.Color.White
        Me.Ck06.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck06.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck06.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck06.Location = New System.Drawing.Point(41, 51)
        Me.Ck06.Name = "Ck06"
        Me.Ck06.Size = New System.Drawing.Size(29, 24)
        Me.Ck06.TabIndex = 156
        Me.Ck06.Text = "06"
        Me.Ck06.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck06.UseVisualStyleBackColor = False
        '
        'Ck05
        '
        Me.Ck05.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck05.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck05.AutoSize = True
        Me.Ck05.BackColor = System.Drawing.Color.White
        Me.Ck05.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck05.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck05.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck05.Location = New System.Drawing.Point(6, 51)
        Me.Ck05.Name = "Ck05"
        Me.Ck05.Size = New System.Drawing.Size(29, 24)
        Me.Ck05.TabIndex = 154
        Me.Ck05.Text = "05"
        Me.Ck05.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck05.UseVisualStyleBackColor = False
        '
        'Ck07
        '
        Me.Ck07.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck07.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck07.AutoSize = True
        Me.Ck07.BackColor = System.Drawing.Color.White
        Me.Ck07.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck07.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck07.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck07.Location = New System.Drawing.Point(76, 51)
        Me.Ck07.Name = "Ck07"
        Me.Ck07.Size = New System.Drawing.Size(29, 24)
        Me.Ck07.TabIndex = 155
        Me.Ck07.Text = "07"
        Me.Ck07.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck07.UseVisualStyleBackColor = False
        '
        'Ck04
        '
        Me.Ck04.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck04.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck04.AutoSize = True
        Me.Ck04.BackColor = System.Drawing.Color.White
        Me.Ck04.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck04.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck04.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck04.Location = New System.Drawing.Point(111, 21)
        Me.Ck04.Name = "Ck04"
        Me.Ck04.Size = New System.Drawing.Size(29, 24)
        Me.Ck04.TabIndex = 150
        Me.Ck04.Text = "04"
        Me.Ck04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck04.UseVisualStyleBackColor = False
        '
        'Ck02
        '
        Me.Ck02.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck02.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck02.AutoSize = True
        Me.Ck02.BackColor = System.Drawing.Color.White
        Me.Ck02.Checked = True
        Me.Ck02.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Ck02.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck02.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck02.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck02.Location = New System.Drawing.Point(41, 21)
        Me.Ck02.Name = "Ck02"
        Me.Ck02.Size = New System.Drawing.Size(29, 24)
        Me.Ck02.TabIndex = 152
        Me.Ck02.Text = "02"
        Me.Ck02.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck02.UseVisualStyleBackColor = False
        '
        'Ck01
        '
        Me.Ck01.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck01.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck01.AutoSize = True
        Me.Ck01.BackColor = System.Drawing.Color.White
        Me.Ck01.Checked = True
        Me.Ck01.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Ck01.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck01.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck01.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck01.Location = New System.Drawing.Point(6, 21)
        Me.Ck01.Name = "Ck01"
        Me.Ck01.Size = New System.Drawing.Size(29, 24)
        Me.Ck01.TabIndex = 150
        Me.Ck01.Text = "01"
        Me.Ck01.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck01.UseVisualStyleBackColor = False
        '
        'Ck03
        '
        Me.Ck03.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ck03.Appearance = System.Windows.Forms.Appearance.Button
        Me.Ck03.AutoSize = True
        Me.Ck03.BackColor = System.Drawing.Color.White
        Me.Ck03.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gold
        Me.Ck03.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ck03.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ck03.Location = New System.Drawing.Point(76, 21)
        Me.Ck03.Name = "Ck03"
        Me.Ck03.Size = New System.Drawing.Size(29, 24)
        Me.Ck03.TabIndex = 151
        Me.Ck03.Text = "03"
        Me.Ck03.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Ck03.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(921, 533)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Ck12 As CheckBox
    Friend WithEvents Ck10 As CheckBox
    Friend WithEvents Ck09 As CheckBox
    Friend WithEvents Ck11 As CheckBox
    Friend WithEvents Ck08 As CheckBox
    Friend WithEvents Ck06 As CheckBox
    Friend WithEvents Ck05 As CheckBox
    Friend WithEvents Ck07 As CheckBox
    Friend WithEvents Ck04 As CheckBox
    Friend WithEvents Ck02 As CheckBox
    Friend WithEvents Ck01 As CheckBox
    Friend WithEvents Ck03 As CheckBox
    Friend WithEvents Back1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Ck16 As CheckBox
    Friend WithEvents Ck14 As CheckBox
    Friend WithEvents Ck13 As CheckBox
    Friend WithEvents Ck15 As CheckBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents SerialPort1 As IO.Ports.SerialPort
End Class
