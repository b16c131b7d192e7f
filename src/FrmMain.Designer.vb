Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents CbOrdemProd As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents CbProduto As System.Windows.Forms.ComboBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents CbEtiqueta As System.Windows.Forms.ComboBox
    Friend WithEvents C1F2 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents BtFinOP As System.Windows.Forms.Button
    Friend WithEvents BtStart As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents LblJBS As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LblError As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LblUser As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents BtReset As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents TxtSerialProd As System.Windows.Forms.TextBox
    Friend WithEvents TxtCodigoProd As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LblStart As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents TxtClock As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents TxtDisplay3 As RichTextBox
    Friend WithEvents Label28 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents TxtInput3 As TextBox
    Friend WithEvents LblPalletRG As Label
    Friend WithEvents Label53 As Label
    Friend WithEvents LblProdPallet As Label
    Friend WithEvents Label52 As Label
    Friend WithEvents LblProdOP As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents LblProd As Label
    Friend WithEvents TimerClock As Timer
    Friend WithEvents TxtDisplay As TextBox
    Friend WithEvents LblBalanca As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents C1Peso As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents TxtSerialBalanca As TextBox
    Friend WithEvents Bt1 As Button
    Friend WithEvents Bt8 As Button
    Friend WithEvents Bt7 As Button
    Friend WithEvents Bt6 As Button
    Friend WithEvents Bt5 As Button
    Friend WithEvents Bt4 As Button
    Friend WithEvents Bt3 As Button
    Friend WithEvents Bt2 As Button
    Friend WithEvents TxtSerial As TextBox
    Friend WithEvents StatusStrip2 As StatusStrip
    Friend WithEvents LblStatusSerialPlaca As ToolStripStatusLabel
    Friend WithEvents TxtSerialBarcode As TextBox
    Friend WithEvents LblStatusSerialBalanca As ToolStripStatusLabel
    Friend WithEvents LblStatusSerialBarcode As ToolStripStatusLabel
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents NumericUpDown1 As NumericUpDown
    Friend WithEvents TxtDisplay2 As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents BtPrinter As Button
    Friend WithEvents BtLogin As Button
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents C1F3 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents C1F4 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LblErrorBalanca As Label
    Friend WithEvents LblUltimoPeso As Label
    Friend WithEvents C1F8 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents TxtSerialBag As TextBox
    Friend WithEvents LblStatusSerialBag As ToolStripStatusLabel
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents Num1 As NumericUpDown
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents BtProduzir As Button
    Friend WithEvents BackProducao As System.ComponentModel.BackgroundWorker
    Friend WithEvents TimerBalanca50KG As Timer
    Friend WithEvents TxtSerialBalanca50KG As TextBox
    Friend WithEvents Num2 As NumericUpDown
    Friend WithEvents C1Peso2 As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents BackBalanca50KG As System.ComponentModel.BackgroundWorker
    Friend WithEvents BtOpenPort As Button
    Friend WithEvents TimerBalancaBag As Timer
    Friend WithEvents BtProducaoManual As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents ServiceController1 As ServiceProcess.ServiceController
    Friend WithEvents TimerAtualizaTela As Timer
    Friend WithEvents BotaoProducao As Button
    Friend WithEvents TimerBigBag As Timer
    Friend WithEvents TimerPlaca As Timer
    Friend WithEvents BackPlaca As System.ComponentModel.BackgroundWorker
    Friend WithEvents BtProduzirBigBag As Button
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents F7ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents F8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P1 As System.Windows.Forms.ProgressBar
    Friend WithEvents BackRejeito As System.ComponentModel.BackgroundWorker
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents C1F5 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents BackSinalizador As System.ComponentModel.BackgroundWorker
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents C1F6 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents BtDelImage As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents BackSaida04 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackResetNew As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackPrinter As System.ComponentModel.BackgroundWorker
    Friend WithEvents BtCarregaMov As System.Windows.Forms.Button
    Friend WithEvents NumTempoS4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumAtrasoS4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtRejeito As System.Windows.Forms.CheckBox
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents BackEnviaBalanca As System.ComponentModel.BackgroundWorker
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents BackSaida03 As System.ComponentModel.BackgroundWorker
    Friend WithEvents LblVersao As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimerVerOP As System.Windows.Forms.Timer
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents TimerStartProd As System.Windows.Forms.Timer
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxBalanca02 As LeituraBalanca.TextBoxLeitor
    Friend WithEvents TextBoxBalanca01 As LeituraBalanca.TextBoxLeitor
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LabelLinha As System.Windows.Forms.Label
    Friend WithEvents ComboBoxLinha As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkResetLinha2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSensorLinha2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSensorLinha1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCLPConectado As System.Windows.Forms.CheckBox
    Friend WithEvents chkResetLinha1 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck16 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck14 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck13 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck15 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck12 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck10 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck09 As System.Windows.Forms.CheckBox
    Friend WithEvents Ck11 As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.F7ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.F8ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblUser = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblError = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblALLARIA = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblJBS = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblVersao = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip2 = New System.Windows.Forms.StatusStrip()
        Me.LblStatusSerialPlaca = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblStatusSerialBalanca = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblStatusSerialBarcode = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblStatusSerialBag = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.CbOrdemProd = New System.Windows.Forms.ComboBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.CbEtiqueta = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.CbProduto = New System.Windows.Forms.ComboBox()
        Me.BtStart = New System.Windows.Forms.Button()
        Me.BtFinOP = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.BtLogin = New System.Windows.Forms.Button()
        Me.BtProducaoManual = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.BtCarregaMov = New System.Windows.Forms.Button()
        Me.BtProduzir = New System.Windows.Forms.Button()
        Me.BotaoProducao = New System.Windows.Forms.Button()
        Me.BtProduzirBigBag = New System.Windows.Forms.Button()
        Me.LblStart = New System.Windows.Forms.Label()
        Me.P1 = New System.Windows.Forms.ProgressBar()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LblProd = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.LblProdOP = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.LblProdPallet = New System.Windows.Forms.Label()
        Me.LblPalletRG = New System.Windows.Forms.Label()
        Me.LblBalanca = New System.Windows.Forms.GroupBox()
        Me.C1Peso = New C1.Win.C1Input.C1NumericEdit()
        Me.LblUltimoPeso = New System.Windows.Forms.Label()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.TxtSerialBalanca = New System.Windows.Forms.TextBox()
        Me.LblErrorBalanca = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.TxtSerialProd = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.TxtCodigoProd = New System.Windows.Forms.TextBox()
        Me.LabelLinha = New System.Windows.Forms.Label()
        Me.ComboBoxLinha = New System.Windows.Forms.ComboBox()
        Me.TxtClock = New System.Windows.Forms.TextBox()
        Me.C1F2 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.C1F3 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.gbC1F8 = New System.Windows.Forms.GroupBox()
        Me.C1F8 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.gbFIFOPeso = New System.Windows.Forms.GroupBox()
        Me.dgFIFOPeso = New System.Windows.Forms.DataGridView()
        Me.pesoformatado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.peso = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnLimparFila = New System.Windows.Forms.Button()
        Me.lblLeituras = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.C1F4 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1F6 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1F5 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Ck01 = New System.Windows.Forms.CheckBox()
        Me.Ck02 = New System.Windows.Forms.CheckBox()
        Me.Ck03 = New System.Windows.Forms.CheckBox()
        Me.Ck04 = New System.Windows.Forms.CheckBox()
        Me.Ck05 = New System.Windows.Forms.CheckBox()
        Me.Ck06 = New System.Windows.Forms.CheckBox()
        Me.Ck07 = New System.Windows.Forms.CheckBox()
        Me.Ck08 = New System.Windows.Forms.CheckBox()
        Me.Ck09 = New System.Windows.Forms.CheckBox()
        Me.Ck10 = New System.Windows.Forms.CheckBox()
        Me.Ck11 = New System.Windows.Forms.CheckBox()
        Me.Ck12 = New System.Windows.Forms.CheckBox()
        Me.Ck13 = New System.Windows.Forms.CheckBox()
        Me.Ck14 = New System.Windows.Forms.CheckBox()
        Me.Ck15 = New System.Windows.Forms.CheckBox()
        Me.Ck16 = New System.Windows.Forms.CheckBox()
        Me.chkCLPConectado = New System.Windows.Forms.CheckBox()
        Me.chkSensorLinha1 = New System.Windows.Forms.CheckBox()
        Me.chkSensorLinha2 = New System.Windows.Forms.CheckBox()
        Me.chkResetLinha1 = New System.Windows.Forms.CheckBox()
        Me.chkResetLinha2 = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Bt1 = New System.Windows.Forms.Button()
        Me.Bt2 = New System.Windows.Forms.Button()
        Me.Bt3 = New System.Windows.Forms.Button()
        Me.Bt4 = New System.Windows.Forms.Button()
        Me.Bt5 = New System.Windows.Forms.Button()
        Me.Bt6 = New System.Windows.Forms.Button()
        Me.Bt7 = New System.Windows.Forms.Button()
        Me.Bt8 = New System.Windows.Forms.Button()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TxtSerial = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.BtRejeito = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NumAtrasoS4 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NumTempoS4 = New System.Windows.Forms.NumericUpDown()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.dgDataBlockS7 = New System.Windows.Forms.DataGridView()
        Me.entrada = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.funcao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.valor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TxtDisplay3 = New System.Windows.Forms.RichTextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxtInput3 = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.TxtDisplay = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TxtDisplay2 = New System.Windows.Forms.TextBox()
        Me.TxtSerialBarcode = New System.Windows.Forms.TextBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.BtOpenPort = New System.Windows.Forms.Button()
        Me.TxtSerialBalanca50KG = New System.Windows.Forms.TextBox()
        Me.Num2 = New System.Windows.Forms.NumericUpDown()
        Me.C1Peso2 = New C1.Win.C1Input.C1NumericEdit()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.TxtSerialBag = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Num1 = New System.Windows.Forms.NumericUpDown()
        Me.BtReset = New System.Windows.Forms.Button()
        Me.BtPrinter = New System.Windows.Forms.Button()
        Me.BtDelImage = New System.Windows.Forms.Button()
        Me.TextBoxBalanca01 = New LeituraBalanca.TextBoxLeitor()
        Me.TextBoxBalanca02 = New LeituraBalanca.TextBoxLeitor()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.TimerClock = New System.Windows.Forms.Timer(Me.components)
        Me.TimerStartProd = New System.Windows.Forms.Timer(Me.components)
        Me.TimerAtualizaTela = New System.Windows.Forms.Timer(Me.components)
        Me.TimerPlaca = New System.Windows.Forms.Timer(Me.components)
        Me.TimerBigBag = New System.Windows.Forms.Timer(Me.components)
        Me.TimerBalanca50KG = New System.Windows.Forms.Timer(Me.components)
        Me.TimerBalancaBag = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerVerOP = New System.Windows.Forms.Timer(Me.components)
        Me.timerS71200 = New System.Windows.Forms.Timer(Me.components)
        Me.timerDgS7 = New System.Windows.Forms.Timer(Me.components)
        Me.BackProducao = New System.ComponentModel.BackgroundWorker()
        Me.BackBalanca50KG = New System.ComponentModel.BackgroundWorker()
        Me.BackPlaca = New System.ComponentModel.BackgroundWorker()
        Me.BackRejeito = New System.ComponentModel.BackgroundWorker()
        Me.BackSinalizador = New System.ComponentModel.BackgroundWorker()
        Me.BackSaida03 = New System.ComponentModel.BackgroundWorker()
        Me.BackSaida04 = New System.ComponentModel.BackgroundWorker()
        Me.BackResetNew = New System.ComponentModel.BackgroundWorker()
        Me.BackPrinter = New System.ComponentModel.BackgroundWorker()
        Me.BackEnviaBalanca = New System.ComponentModel.BackgroundWorker()
        Me.ServiceController1 = New System.ServiceProcess.ServiceController()
        Me.DataSetLic = New ZenveVan.DataSetLic()
        CType(Me.C1Peso, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1Peso2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1F2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1F3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1F4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1F5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1F6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1F8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgFIFOPeso, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgDataBlockS7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumAtrasoS4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumTempoS4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Num1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Num2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.F7ToolStripMenuItem, Me.F8ToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "Produção"
        Me.F7ToolStripMenuItem.Name = "F7ToolStripMenuItem"
        Me.F7ToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.F7ToolStripMenuItem.Text = "Produzir"
        Me.F8ToolStripMenuItem.Name = "F8ToolStripMenuItem"
        Me.F8ToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.F8ToolStripMenuItem.Text = "Produzir Big Bag"
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.LblUser, Me.LblError, Me.LblALLARIA, Me.LblJBS, Me.LblVersao})
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Text = "Usuário:"
        Me.LblUser.Name = "LblUser"
        Me.LblError.Name = "LblError"
        Me.LblError.Spring = True
        Me.LblALLARIA.Name = "LblALLARIA"
        Me.LblJBS.Name = "LblJBS"
        Me.LblVersao.Name = "LblVersao"
        Me.StatusStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LblStatusSerialPlaca, Me.LblStatusSerialBalanca, Me.LblStatusSerialBarcode, Me.LblStatusSerialBag})
        Me.StatusStrip2.Name = "StatusStrip2"
        Me.LblStatusSerialPlaca.Name = "LblStatusSerialPlaca"
        Me.LblStatusSerialBalanca.Name = "LblStatusSerialBalanca"
        Me.LblStatusSerialBarcode.Name = "LblStatusSerialBarcode"
        Me.LblStatusSerialBag.Name = "LblStatusSerialBag"
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPage1, Me.TabPage4, Me.TabPage5, Me.TabPage3, Me.TabPage2, Me.TabPage6})
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Font = New Font("Arial", 9.75!)
        Me.TabControl1.Name = "TabControl1"
        Me.TabPage1.Controls.Add(Me.Panel11)
        Me.TabPage1.Controls.Add(Me.Panel7)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Produção"
        Me.Panel7.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label36, Me.CbOrdemProd, Me.Label47, Me.CbEtiqueta, Me.Label16, Me.CbProduto, Me.BtStart, Me.BtFinOP, Me.Button5, Me.BtLogin, Me.BtPrinter, Me.BtProducaoManual, Me.Button3, Me.Button6, Me.BtCarregaMov, Me.BtProduzir, Me.BotaoProducao, Me.BtProduzirBigBag, Me.LblStart, Me.P1, Me.Label5, Me.LblProd, Me.Label52, Me.LblProdOP, Me.Label53, Me.LblProdPallet, Me.LblPalletRG, Me.LblBalanca, Me.Panel10, Me.LabelLinha, Me.ComboBoxLinha, Me.TxtDisplay, Me.Panel9})
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New Size(556, 640)
        Me.Label36.AutoSize = True
        Me.Label36.Location = New Point(8, 4)
        Me.Label36.Name = "Label36"
        Me.Label36.Text = "Ordem de Produção"
        Me.CbOrdemProd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbOrdemProd.Font = New Font("Arial", 12.0!)
        Me.CbOrdemProd.Location = New Point(8, 22)
        Me.CbOrdemProd.Name = "CbOrdemProd"
        Me.CbOrdemProd.Size = New Size(540, 26)
        Me.Label47.AutoSize = True
        Me.Label47.Location = New Point(8, 58)
        Me.Label47.Name = "Label47"
        Me.Label47.Text = "Etiqueta"
        Me.CbEtiqueta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbEtiqueta.Font = New Font("Arial", 12.0!)
        Me.CbEtiqueta.Location = New Point(8, 76)
        Me.CbEtiqueta.Name = "CbEtiqueta"
        Me.CbEtiqueta.Size = New Size(540, 26)
        Me.Label16.AutoSize = True
        Me.Label16.Location = New Point(8, 112)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Produto"
        Me.CbProduto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProduto.Font = New Font("Arial", 12.0!)
        Me.CbProduto.Location = New Point(8, 130)
        Me.CbProduto.Name = "CbProduto"
        Me.CbProduto.Size = New Size(540, 26)
        Me.BtStart.BackColor = Color.Red
        Me.BtStart.Enabled = False
        Me.BtStart.Font = New Font("Arial", 14.25!, FontStyle.Bold)
        Me.BtStart.Location = New Point(8, 166)
        Me.BtStart.Name = "BtStart"
        Me.BtStart.Size = New Size(130, 46)
        Me.BtStart.Text = "Start"
        Me.BtStart.UseVisualStyleBackColor = False
        Me.BtFinOP.Location = New Point(144, 166)
        Me.BtFinOP.Name = "BtFinOP"
        Me.BtFinOP.Size = New Size(130, 46)
        Me.BtFinOP.Text = "Finalizar OP"
        Me.BtFinOP.Visible = False
        Me.Button5.Location = New Point(280, 166)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New Size(130, 46)
        Me.Button5.Text = "Atualizar OPs"
        Me.BtLogin.Image = My.Resources.lock
        Me.BtLogin.ImageAlign = ContentAlignment.MiddleLeft
        Me.BtLogin.Location = New Point(416, 166)
        Me.BtLogin.Name = "BtLogin"
        Me.BtLogin.Size = New Size(84, 46)
        Me.BtLogin.Text = "Login"
        Me.BtProducaoManual.Location = New Point(8, 218)
        Me.BtProducaoManual.Name = "BtProducaoManual"
        Me.BtProducaoManual.Size = New Size(130, 46)
        Me.BtProducaoManual.Text = "Produção Manual"
        Me.Button3.Location = New Point(144, 218)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New Size(130, 46)
        Me.Button3.Text = "Finalizar Pallet"
        Me.Button6.Location = New Point(280, 218)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New Size(130, 46)
        Me.Button6.Text = "Estornar RG"
        Me.BtCarregaMov.Location = New Point(416, 218)
        Me.BtCarregaMov.Name = "BtCarregaMov"
        Me.BtCarregaMov.Size = New Size(130, 46)
        Me.BtCarregaMov.Text = "Carregar Movimentos"
        Me.BtProduzir.Location = New Point(8, 270)
        Me.BtProduzir.Name = "BtProduzir"
        Me.BtProduzir.Size = New Size(130, 46)
        Me.BtProduzir.Text = "Produzir Bag"
        Me.BotaoProducao.Location = New Point(144, 270)
        Me.BotaoProducao.Name = "BotaoProducao"
        Me.BotaoProducao.Size = New Size(130, 46)
        Me.BotaoProducao.Text = "Produzir"
        Me.BtProduzirBigBag.Location = New Point(280, 270)
        Me.BtProduzirBigBag.Name = "BtProduzirBigBag"
        Me.BtProduzirBigBag.Size = New Size(130, 46)
        Me.BtProduzirBigBag.Text = "Produzir Big Bag"
        Me.LblStart.Location = New Point(416, 270)
        Me.LblStart.Name = "LblStart"
        Me.LblStart.Size = New Size(130, 46)
        Me.LblStart.Text = "Serviço parado"
        Me.LblStart.TextAlign = ContentAlignment.MiddleCenter
        Me.P1.Location = New Point(8, 322)
        Me.P1.Name = "P1"
        Me.P1.Size = New Size(540, 20)
        Me.P1.Visible = False
        Me.Label5.AutoSize = True
        Me.Label5.Location = New Point(8, 346)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Produzidos"
        Me.LblProd.Font = New Font("Arial", 18.0!, FontStyle.Bold)
        Me.LblProd.Location = New Point(8, 364)
        Me.LblProd.Name = "LblProd"
        Me.LblProd.Size = New Size(170, 34)
        Me.Label52.AutoSize = True
        Me.Label52.Location = New Point(186, 346)
        Me.Label52.Name = "Label52"
        Me.Label52.Text = "Produção OP"
        Me.LblProdOP.Font = New Font("Arial", 18.0!, FontStyle.Bold)
        Me.LblProdOP.Location = New Point(186, 364)
        Me.LblProdOP.Name = "LblProdOP"
        Me.LblProdOP.Size = New Size(170, 34)
        Me.Label53.AutoSize = True
        Me.Label53.Location = New Point(364, 346)
        Me.Label53.Name = "Label53"
        Me.Label53.Text = "Pallet"
        Me.LblProdPallet.Font = New Font("Arial", 18.0!, FontStyle.Bold)
        Me.LblProdPallet.Location = New Point(364, 364)
        Me.LblProdPallet.Name = "LblProdPallet"
        Me.LblProdPallet.Size = New Size(184, 34)
        Me.LblPalletRG.Location = New Point(364, 400)
        Me.LblPalletRG.Name = "LblPalletRG"
        Me.LblPalletRG.Size = New Size(184, 18)
        Me.LblBalanca.Controls.AddRange(New System.Windows.Forms.Control() {Me.C1Peso, Me.LblUltimoPeso, Me.Button7, Me.TxtSerialBalanca, Me.LblErrorBalanca})
        Me.LblBalanca.Location = New Point(8, 422)
        Me.LblBalanca.Name = "LblBalanca"
        Me.LblBalanca.Size = New Size(540, 140)
        Me.LblBalanca.Text = "Balança"
        Me.C1Peso.Font = New Font("Arial", 20.25!, FontStyle.Bold)
        Me.C1Peso.Location = New Point(10, 20)
        Me.C1Peso.Name = "C1Peso"
        Me.C1Peso.Size = New Size(220, 40)
        Me.LblUltimoPeso.Font = New Font("Arial", 18.0!)
        Me.LblUltimoPeso.Location = New Point(240, 20)
        Me.LblUltimoPeso.Name = "LblUltimoPeso"
        Me.LblUltimoPeso.Size = New Size(170, 40)
        Me.Button7.Location = New Point(420, 20)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New Size(110, 40)
        Me.Button7.Text = "START"
        Me.TxtSerialBalanca.Location = New Point(10, 66)
        Me.TxtSerialBalanca.Name = "TxtSerialBalanca"
        Me.TxtSerialBalanca.Size = New Size(520, 22)
        Me.LblErrorBalanca.ForeColor = Color.Red
        Me.LblErrorBalanca.Location = New Point(10, 92)
        Me.LblErrorBalanca.Name = "LblErrorBalanca"
        Me.LblErrorBalanca.Size = New Size(520, 40)
        Me.Panel10.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label49, Me.TxtSerialProd, Me.Label48, Me.TxtCodigoProd})
        Me.Panel10.Location = New Point(8, 566)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New Size(540, 28)
        Me.Label49.AutoSize = True
        Me.Label49.Location = New Point(0, 6)
        Me.Label49.Name = "Label49"
        Me.Label49.Text = "Serial"
        Me.TxtSerialProd.Location = New Point(56, 3)
        Me.TxtSerialProd.Name = "TxtSerialProd"
        Me.TxtSerialProd.Size = New Size(200, 22)
        Me.Label48.AutoSize = True
        Me.Label48.Location = New Point(272, 6)
        Me.Label48.Name = "Label48"
        Me.Label48.Text = "Código"
        Me.TxtCodigoProd.Location = New Point(340, 3)
        Me.TxtCodigoProd.Name = "TxtCodigoProd"
        Me.TxtCodigoProd.Size = New Size(200, 22)
        Me.LabelLinha.AutoSize = True
        Me.LabelLinha.Location = New Point(8, 606)
        Me.LabelLinha.Name = "LabelLinha"
        Me.LabelLinha.Text = "Linha"
        Me.ComboBoxLinha.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxLinha.Items.AddRange(New Object() {"Linha 1", "Linha 2"})
        Me.ComboBoxLinha.Location = New Point(60, 602)
        Me.ComboBoxLinha.Name = "ComboBoxLinha"
        Me.ComboBoxLinha.Size = New Size(120, 24)
        Me.Panel9.Controls.Add(Me.TxtClock)
        ' On the first tab, so that it is created at load and its binding to the scale clients is live.
        Me.TxtDisplay.Location = New Point(190, 602)
        Me.TxtDisplay.Multiline = True
        Me.TxtDisplay.Name = "TxtDisplay"
        Me.clientBindingSource.DataSource = Me.clients
        Me.TxtDisplay.DataBindings.Add("Text", Me.clientBindingSource, "Text", False, DataSourceUpdateMode.Never)
        Me.TxtDisplay.Size = New Size(224, 26)
        Me.Panel9.Location = New Point(420, 600)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New Size(128, 30)
        Me.TxtClock.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtClock.Font = New Font("Arial", 14.25!, FontStyle.Bold)
        Me.TxtClock.Name = "TxtClock"
        Me.TxtClock.ReadOnly = True
        Me.TxtClock.TextAlign = HorizontalAlignment.Center
        Me.Panel11.Controls.AddRange(New System.Windows.Forms.Control() {Me.C1F2, Me.Label1, Me.C1F3, Me.gbC1F8, Me.gbFIFOPeso, Me.btnLimparFila, Me.lblLeituras, Me.PictureBox1, Me.PictureBox2})
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel11.Name = "Panel11"
        Me.C1F2.ColumnInfo = ":20|Id:40|Campo:110|dados:150|tipo:60|formato:70|origem:70|campozpl:80|campointerno:90|expressao:80|expressaopre:90|valororig:90|validade:60"
        Me.C1F2.Location = New Point(4, 4)
        Me.C1F2.Name = "C1F2"
        Me.C1F2.Size = New Size(490, 250)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New Point(4, 260)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Movimentos"
        Me.C1F3.ColumnInfo = ":24|Id:45|DataHora:125|RG:160|Conferido:55|Peso:70"
        Me.C1F3.Location = New Point(4, 278)
        Me.C1F3.Name = "C1F3"
        Me.C1F3.Size = New Size(490, 350)
        Me.gbC1F8.Controls.Add(Me.C1F8)
        Me.gbC1F8.Location = New Point(502, 0)
        Me.gbC1F8.Name = "gbC1F8"
        Me.gbC1F8.Size = New Size(196, 312)
        Me.gbC1F8.Text = "Tempo impressão (ms)"
        Me.C1F8.ColumnInfo = "Tempo:160"
        Me.C1F8.Location = New Point(8, 18)
        Me.C1F8.Name = "C1F8"
        Me.C1F8.Rows.Count = 14
        Me.C1F8.Size = New Size(180, 290)
        Me.gbFIFOPeso.Controls.Add(Me.dgFIFOPeso)
        Me.gbFIFOPeso.Location = New Point(502, 156)
        Me.gbFIFOPeso.Name = "gbFIFOPeso"
        Me.gbFIFOPeso.Size = New Size(196, 240)
        Me.gbFIFOPeso.Text = "FIFO Peso"
        Me.gbFIFOPeso.Visible = False
        Me.dgFIFOPeso.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.pesoformatado, Me.peso})
        Me.dgFIFOPeso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgFIFOPeso.Name = "dgFIFOPeso"
        Me.dgFIFOPeso.RowHeadersVisible = False
        Me.pesoformatado.HeaderText = "Peso"
        Me.pesoformatado.Name = "pesoformatado"
        Me.peso.HeaderText = "Valor"
        Me.peso.Name = "peso"
        Me.btnLimparFila.Location = New Point(502, 400)
        Me.btnLimparFila.Name = "btnLimparFila"
        Me.btnLimparFila.Size = New Size(196, 32)
        Me.btnLimparFila.Text = "Limpar Fila"
        Me.btnLimparFila.Visible = False
        Me.lblLeituras.Font = New Font("Arial", 12.0!, FontStyle.Bold)
        Me.lblLeituras.Location = New Point(502, 440)
        Me.lblLeituras.Name = "lblLeituras"
        Me.lblLeituras.Size = New Size(196, 100)
        Me.PictureBox1.Location = New Point(502, 560)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New Size(48, 48)
        Me.PictureBox2.Location = New Point(556, 560)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New Size(48, 48)
        Me.TabPage4.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label2, Me.C1F4, Me.C1F6})
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Text = "Pallets"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Pallets"
        Me.C1F4.ColumnInfo = ":24|Id:45|DataHora:125|RGPallet:170|Fechado:55|Quant:60"
        Me.C1F4.Location = New Point(8, 26)
        Me.C1F4.Name = "C1F4"
        Me.C1F4.Size = New Size(500, 560)
        Me.C1F6.ColumnInfo = ":24|Id:45|DataHora:125|RG:170|Conferido:55"
        Me.C1F6.Location = New Point(516, 26)
        Me.C1F6.Name = "C1F6"
        Me.C1F6.Size = New Size(440, 560)
        Me.TabPage5.Controls.Add(Me.C1F5)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Text = "Rejeitos"
        Me.C1F5.ColumnInfo = ":24|Id:50|DataHora:130|RG:170|Motivo:400"
        Me.C1F5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1F5.Name = "C1F5"
        Me.TabPage3.Controls.Add(Me.Panel4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "Entradas/Saídas"
        Me.Panel4.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox1, Me.GroupBox2, Me.GroupBox3, Me.dgDataBlockS7})
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Name = "Panel4"
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Ck01, Me.Ck02, Me.Ck03, Me.Ck04, Me.Ck05, Me.Ck06, Me.Ck07, Me.Ck08, Me.Ck09, Me.Ck10, Me.Ck11, Me.Ck12, Me.Ck13, Me.Ck14, Me.Ck15, Me.Ck16, Me.chkCLPConectado, Me.chkSensorLinha1, Me.chkSensorLinha2, Me.chkResetLinha1, Me.chkResetLinha2})
        Me.GroupBox1.Location = New Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New Size(420, 260)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Text = "Entradas"
        Me.Ck01.AutoSize = True
        Me.Ck01.Checked = True
        Me.Ck01.Location = New Point(12, 22)
        Me.Ck01.Name = "Ck01"
        Me.Ck01.Text = "Entrada 1"
        Me.Ck02.AutoSize = True
        Me.Ck02.Location = New Point(12, 50)
        Me.Ck02.Name = "Ck02"
        Me.Ck02.Text = "Entrada 2"
        Me.Ck03.AutoSize = True
        Me.Ck03.Location = New Point(12, 78)
        Me.Ck03.Name = "Ck03"
        Me.Ck03.Text = "Entrada 3"
        Me.Ck04.AutoSize = True
        Me.Ck04.Location = New Point(12, 106)
        Me.Ck04.Name = "Ck04"
        Me.Ck04.Text = "Entrada 4"
        Me.Ck05.AutoSize = True
        Me.Ck05.Location = New Point(12, 134)
        Me.Ck05.Name = "Ck05"
        Me.Ck05.Text = "Entrada 5"
        Me.Ck06.AutoSize = True
        Me.Ck06.Location = New Point(12, 162)
        Me.Ck06.Name = "Ck06"
        Me.Ck06.Text = "Entrada 6"
        Me.Ck07.AutoSize = True
        Me.Ck07.Location = New Point(12, 190)
        Me.Ck07.Name = "Ck07"
        Me.Ck07.Text = "Entrada 7"
        Me.Ck08.AutoSize = True
        Me.Ck08.Location = New Point(12, 218)
        Me.Ck08.Name = "Ck08"
        Me.Ck08.Text = "Entrada 8"
        Me.Ck09.AutoSize = True
        Me.Ck09.Location = New Point(140, 22)
        Me.Ck09.Name = "Ck09"
        Me.Ck09.Text = "Entrada 9"
        Me.Ck10.AutoSize = True
        Me.Ck10.Location = New Point(140, 50)
        Me.Ck10.Name = "Ck10"
        Me.Ck10.Text = "Entrada 10"
        Me.Ck11.AutoSize = True
        Me.Ck11.Location = New Point(140, 78)
        Me.Ck11.Name = "Ck11"
        Me.Ck11.Text = "Entrada 11"
        Me.Ck12.AutoSize = True
        Me.Ck12.Location = New Point(140, 106)
        Me.Ck12.Name = "Ck12"
        Me.Ck12.Text = "Entrada 12"
        Me.Ck13.AutoSize = True
        Me.Ck13.Location = New Point(140, 134)
        Me.Ck13.Name = "Ck13"
        Me.Ck13.Text = "Entrada 13"
        Me.Ck14.AutoSize = True
        Me.Ck14.Location = New Point(140, 162)
        Me.Ck14.Name = "Ck14"
        Me.Ck14.Text = "Entrada 14"
        Me.Ck15.AutoSize = True
        Me.Ck15.Location = New Point(140, 190)
        Me.Ck15.Name = "Ck15"
        Me.Ck15.Text = "Entrada 15"
        Me.Ck16.AutoSize = True
        Me.Ck16.Location = New Point(140, 218)
        Me.Ck16.Name = "Ck16"
        Me.Ck16.Text = "Entrada 16"
        Me.chkCLPConectado.AutoSize = True
        Me.chkCLPConectado.Location = New Point(270, 22)
        Me.chkCLPConectado.Name = "chkCLPConectado"
        Me.chkCLPConectado.Text = "CLP Conectado"
        Me.chkSensorLinha1.AutoSize = True
        Me.chkSensorLinha1.Location = New Point(270, 50)
        Me.chkSensorLinha1.Name = "chkSensorLinha1"
        Me.chkSensorLinha1.Text = "Sensor Linha 1"
        Me.chkSensorLinha2.AutoSize = True
        Me.chkSensorLinha2.Location = New Point(270, 78)
        Me.chkSensorLinha2.Name = "chkSensorLinha2"
        Me.chkSensorLinha2.Text = "Sensor Linha 2"
        Me.chkResetLinha1.AutoSize = True
        Me.chkResetLinha1.Location = New Point(270, 106)
        Me.chkResetLinha1.Name = "chkResetLinha1"
        Me.chkResetLinha1.Text = "Reset Linha 1"
        Me.chkResetLinha2.AutoSize = True
        Me.chkResetLinha2.Location = New Point(270, 134)
        Me.chkResetLinha2.Name = "chkResetLinha2"
        Me.chkResetLinha2.Text = "Reset Linha 2"
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Bt1, Me.Bt2, Me.Bt3, Me.Bt4, Me.Bt5, Me.Bt6, Me.Bt7, Me.Bt8, Me.NumericUpDown1, Me.Button1, Me.Button2, Me.TxtSerial})
        Me.GroupBox2.Location = New Point(440, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New Size(420, 160)
        Me.GroupBox2.Enabled = False
        Me.GroupBox2.Text = "Saídas"
        Me.Bt1.Location = New Point(12, 22)
        Me.Bt1.Name = "Bt1"
        Me.Bt1.Size = New Size(90, 36)
        Me.Bt1.Text = "Saída 1"
        Me.Bt2.Location = New Point(112, 22)
        Me.Bt2.Name = "Bt2"
        Me.Bt2.Size = New Size(90, 36)
        Me.Bt2.Text = "Saída 2"
        Me.Bt3.Location = New Point(212, 22)
        Me.Bt3.Name = "Bt3"
        Me.Bt3.Size = New Size(90, 36)
        Me.Bt3.Text = "Saída 3"
        Me.Bt4.Location = New Point(312, 22)
        Me.Bt4.Name = "Bt4"
        Me.Bt4.Size = New Size(90, 36)
        Me.Bt4.Text = "Saída 4"
        Me.Bt5.Location = New Point(12, 64)
        Me.Bt5.Name = "Bt5"
        Me.Bt5.Size = New Size(90, 36)
        Me.Bt5.Text = "Saída 5"
        Me.Bt6.Location = New Point(112, 64)
        Me.Bt6.Name = "Bt6"
        Me.Bt6.Size = New Size(90, 36)
        Me.Bt6.Text = "Saída 6"
        Me.Bt7.Location = New Point(212, 64)
        Me.Bt7.Name = "Bt7"
        Me.Bt7.Size = New Size(90, 36)
        Me.Bt7.Text = "Saída 7"
        Me.Bt8.Location = New Point(312, 64)
        Me.Bt8.Name = "Bt8"
        Me.Bt8.Size = New Size(90, 36)
        Me.Bt8.Text = "Saída 8"
        Me.NumericUpDown1.Location = New Point(12, 114)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {16, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New Size(60, 22)
        Me.Button1.Location = New Point(80, 110)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New Size(90, 30)
        Me.Button1.Text = "Acionar"
        Me.Button2.Location = New Point(176, 110)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New Size(90, 30)
        Me.Button2.Text = "Apagar"
        Me.TxtSerial.Location = New Point(272, 114)
        Me.TxtSerial.Name = "TxtSerial"
        Me.TxtSerial.Size = New Size(136, 22)
        Me.GroupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtRejeito, Me.Label3, Me.NumAtrasoS4, Me.Label4, Me.NumTempoS4, Me.Button8})
        Me.GroupBox3.Location = New Point(440, 176)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New Size(420, 92)
        Me.GroupBox3.Text = "Rejeito (saída D)"
        Me.BtRejeito.Appearance = System.Windows.Forms.Appearance.Button
        Me.BtRejeito.Location = New Point(12, 22)
        Me.BtRejeito.Name = "BtRejeito"
        Me.BtRejeito.Size = New Size(100, 30)
        Me.BtRejeito.Text = "Rejeito"
        Me.BtRejeito.TextAlign = ContentAlignment.MiddleCenter
        Me.Label3.AutoSize = True
        Me.Label3.Location = New Point(124, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Atraso ms"
        Me.NumAtrasoS4.Location = New Point(196, 26)
        Me.NumAtrasoS4.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.NumAtrasoS4.Name = "NumAtrasoS4"
        Me.NumAtrasoS4.Size = New Size(70, 22)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New Point(276, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Tempo ms"
        Me.NumTempoS4.Location = New Point(344, 26)
        Me.NumTempoS4.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.NumTempoS4.Name = "NumTempoS4"
        Me.NumTempoS4.Size = New Size(70, 22)
        Me.Button8.Location = New Point(124, 56)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New Size(90, 28)
        Me.Button8.Text = "Salvar"
        Me.Button8.Visible = False
        Me.dgDataBlockS7.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.entrada, Me.funcao, Me.valor})
        Me.dgDataBlockS7.Location = New Point(8, 276)
        Me.dgDataBlockS7.Name = "dgDataBlockS7"
        Me.dgDataBlockS7.Size = New Size(420, 200)
        Me.dgDataBlockS7.Visible = False
        Me.entrada.HeaderText = "Entrada"
        Me.entrada.Name = "entrada"
        Me.funcao.HeaderText = "Função"
        Me.funcao.Name = "funcao"
        Me.valor.HeaderText = "Valor"
        Me.valor.Name = "valor"
        Me.TabPage2.Controls.Add(Me.Panel2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Comunicação"
        Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox5, Me.TextBox1, Me.TxtDisplay2, Me.TxtSerialBarcode, Me.GroupBox7, Me.Panel1})
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Name = "Panel2"
        Me.GroupBox5.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label24, Me.txtIP, Me.Label25, Me.TextBox2, Me.btnConnect, Me.Button21, Me.Label28, Me.TxtDisplay3, Me.Label17, Me.TxtInput3, Me.Button4})
        Me.GroupBox5.Location = New Point(8, 8)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New Size(600, 520)
        Me.GroupBox5.Text = "Impressora"
        Me.Label24.AutoSize = True
        Me.Label24.Location = New Point(10, 24)
        Me.Label24.Name = "Label24"
        Me.Label24.Text = "IP"
        Me.txtIP.Location = New Point(40, 20)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New Size(160, 22)
        Me.Label25.AutoSize = True
        Me.Label25.Location = New Point(214, 24)
        Me.Label25.Name = "Label25"
        Me.Label25.Text = "Porta"
        Me.TextBox2.Location = New Point(260, 20)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New Size(70, 22)
        Me.TextBox2.Text = "9100"
        Me.btnConnect.Location = New Point(344, 17)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New Size(110, 28)
        Me.btnConnect.Text = "Conectar"
        Me.Button21.Location = New Point(464, 17)
        Me.Button21.Name = "Button21"
        Me.Button21.Visible = False
        Me.Label28.AutoSize = True
        Me.Label28.Location = New Point(10, 54)
        Me.Label28.Name = "Label28"
        Me.Label28.Text = "Resposta"
        Me.TxtDisplay3.Location = New Point(10, 72)
        Me.TxtDisplay3.Name = "TxtDisplay3"
        Me.TxtDisplay3.Size = New Size(580, 180)
        Me.Label17.AutoSize = True
        Me.Label17.Location = New Point(10, 260)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "ZPL"
        Me.TxtInput3.Location = New Point(10, 278)
        Me.TxtInput3.Multiline = True
        Me.TxtInput3.Name = "TxtInput3"
        Me.TxtInput3.ScrollBars = ScrollBars.Vertical
        Me.TxtInput3.Size = New Size(580, 190)
        Me.Button4.Location = New Point(490, 476)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New Size(100, 32)
        Me.Button4.Text = "Enviar"
        Me.TextBox1.Location = New Point(928, 8)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = ScrollBars.Vertical
        Me.TextBox1.Size = New Size(300, 90)
        Me.TxtDisplay2.Location = New Point(620, 104)
        Me.TxtDisplay2.Multiline = True
        Me.TxtDisplay2.Name = "TxtDisplay2"
        Me.TxtDisplay2.ScrollBars = ScrollBars.Vertical
        Me.TxtDisplay2.Size = New Size(300, 90)
        Me.TxtSerialBarcode.Location = New Point(928, 104)
        Me.TxtSerialBarcode.Multiline = True
        Me.TxtSerialBarcode.Name = "TxtSerialBarcode"
        Me.TxtSerialBarcode.ScrollBars = ScrollBars.Vertical
        Me.TxtSerialBarcode.Size = New Size(300, 90)
        Me.GroupBox7.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtOpenPort, Me.TxtSerialBalanca50KG, Me.Num2, Me.C1Peso2, Me.Button9, Me.TxtSerialBag, Me.TextBox3, Me.Num1, Me.BtReset})
        Me.GroupBox7.Location = New Point(620, 200)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New Size(608, 170)
        Me.GroupBox7.Text = "Balança 50 KG / Bag"
        Me.BtOpenPort.Location = New Point(10, 20)
        Me.BtOpenPort.Name = "BtOpenPort"
        Me.BtOpenPort.Size = New Size(90, 28)
        Me.BtOpenPort.Text = "Start"
        Me.TxtSerialBalanca50KG.Location = New Point(108, 23)
        Me.TxtSerialBalanca50KG.Name = "TxtSerialBalanca50KG"
        Me.TxtSerialBalanca50KG.Size = New Size(160, 22)
        Me.Num2.Location = New Point(276, 23)
        Me.Num2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.Num2.Name = "Num2"
        Me.Num2.Size = New Size(80, 22)
        Me.C1Peso2.Location = New Point(364, 20)
        Me.C1Peso2.Name = "C1Peso2"
        Me.C1Peso2.Size = New Size(140, 28)
        Me.Button9.Location = New Point(512, 20)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New Size(86, 28)
        Me.Button9.Text = "Teste"
        Me.TxtSerialBag.Location = New Point(10, 56)
        Me.TxtSerialBag.Multiline = True
        Me.TxtSerialBag.Name = "TxtSerialBag"
        Me.TxtSerialBag.ScrollBars = ScrollBars.Vertical
        Me.TxtSerialBag.Size = New Size(300, 104)
        Me.TextBox3.Location = New Point(318, 56)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ScrollBars = ScrollBars.Vertical
        Me.TextBox3.Size = New Size(180, 104)
        Me.Num1.Location = New Point(506, 56)
        Me.Num1.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.Num1.Name = "Num1"
        Me.Num1.Size = New Size(92, 22)
        Me.BtReset.Location = New Point(506, 130)
        Me.BtReset.Name = "BtReset"
        Me.BtReset.Visible = False
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtDelImage})
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Visible = False
        Me.BtPrinter.Image = My.Resources.printer
        Me.BtPrinter.Name = "BtPrinter"
        Me.BtPrinter.Location = New Point(502, 166)
        Me.BtPrinter.Size = New Size(46, 46)
        Me.BtDelImage.Image = My.Resources.delete21
        Me.BtDelImage.Name = "BtDelImage"
        Me.TabPage6.Controls.Add(Me.Panel3)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Text = "Balanças Extra"
        Me.Panel3.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBoxBalanca01, Me.TextBoxBalanca02, Me.TextBox4})
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Name = "Panel3"
        Me.TextBoxBalanca01.Font = New Font("Arial", 18.0!, FontStyle.Bold)
        Me.TextBoxBalanca01.Location = New Point(8, 8)
        Me.TextBoxBalanca01.Name = "TextBoxBalanca01"
        Me.TextBoxBalanca01.Size = New Size(300, 40)
        Me.TextBoxBalanca02.Font = New Font("Arial", 18.0!, FontStyle.Bold)
        Me.TextBoxBalanca02.Location = New Point(316, 8)
        Me.TextBoxBalanca02.Name = "TextBoxBalanca02"
        Me.TextBoxBalanca02.Size = New Size(300, 40)
        Me.TextBox4.Location = New Point(8, 56)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New Size(608, 22)
        Me.TimerClock.Enabled = True
        Me.TimerClock.Interval = 1000
        Me.TimerStartProd.Interval = 5000
        Me.TimerAtualizaTela.Interval = 50
        Me.TimerPlaca.Interval = 100
        Me.TimerBigBag.Interval = 1000
        Me.TimerBalanca50KG.Interval = 100
        Me.TimerBalancaBag.Interval = 100
        Me.Timer2.Interval = 3000
        Me.TimerVerOP.Interval = 60000
        Me.timerS71200.Interval = 100
        Me.DataSetLic.DataSetName = "DataSetLic"
        Me.ClientSize = New Size(1264, 761)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip2)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FrmMain"
        Me.Text = "Produção"
        CType(Me.C1Peso, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1Peso2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1F2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1F3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1F4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1F5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1F6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1F8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgFIFOPeso, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgDataBlockS7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumAtrasoS4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumTempoS4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Num1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Num2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
