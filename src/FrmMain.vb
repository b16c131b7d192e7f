' Declares the shared state of the production-line program's main form. This includes the
' connection and timing settings, the streams, buffers and threads for several TCP links, a UDP
' receiver, two S7.Net PLC handles, a Modbus client and the designer controls. No method appears
' in this part of the class, so these fields are used only by other code in FrmMain or, for Public
' members, by code outside it. Each socket link gets its own stream, text, byte buffer and display
' string, so concurrent readers do not share a buffer. Telnet command and option codes sit beside
' eight numbered modes named after negotiation steps.
Imports System.IO.Ports
Imports System.Threading
Imports System.Text
Imports System.Net.Sockets
Imports System.Net
Imports S7.Net

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Variável de Registros"
    ''' <summary>
    ''' At class level, Dim means Private in VB. A CancellationTokenSource cannot be un-cancelled,
    ''' so once Cancel has been called, a new instance is needed before fresh tokens can be issued.
    ''' </summary>
    Dim tokenSource As CancellationTokenSource
    Private listener As TcpListener
#End Region

#Region "SerialPort"
#End Region


    Dim xxHoraSoftwareSeg As Long
#Region "Criando String para Montar ZPL"
    Dim xProd As Integer
    Dim xyNomeFile As String
#End Region

    Dim xLoad As Boolean
    Dim xxIdLocale As Long
    Dim xUltimoRGImpresso As String

#Region "Comunicação Board Placa"
    ''' <summary>
    ''' This is the first of three parallel connection sets: unsuffixed, 2 and Placa. A fourth set
    ''' with suffix 3 is declared further down. Each set pairs a NetworkStream with its own received
    ''' text, byte buffer and display string, so changing one connection touches only the fields of
    ''' its own set.
    ''' </summary>
    Dim serverStream As System.Net.Sockets.NetworkStream
    Dim serverStream2 As System.Net.Sockets.NetworkStream
    Dim serverStreamPlaca As System.Net.Sockets.NetworkStream
    Dim readData As String
    Dim readData2 As String
    Dim readDataPlaca As String
    ''' <summary>
    ''' VB checks integer overflow by default, so incrementing this counter past 2,147,483,647
    ''' raises OverflowException unless that check is turned off for the project.
    ''' </summary>
    Dim infiniteCounter As Integer
    ''' <summary>
    ''' This array is declared without a size, so it stays Nothing until it is allocated. It must be
    ''' created with New or ReDim before a stream Read can fill it.
    ''' </summary>
    Dim DispBuf() As Byte
    Dim DispData As String
    Dim DispBuf2() As Byte
    Dim DispData2 As String
    Dim DispBufPlaca() As Byte
    Dim DispDataPlaca As String
#End Region

    Dim telnetThread As Thread 'Thrad para rodar conexão com o leitor
#Region "Configuração Aplicador Saida 04"
    Dim vAtrasoSaida04 As Integer
    Dim vTempoSaida04 As Integer
#End Region

    ''' <summary>
    ''' These values match the standard Telnet option codes, for example 0 binary transmission, 1
    ''' echo, 3 suppress go-ahead, 24 terminal type, 31 window size and 39 new environment. On the
    ''' wire, an option code follows a WILL, WONT, DO, DONT or SB byte.
    ''' </summary>
    Private Const OPT_BIN As Integer = 0
    Private Const OPT_ECHO As Integer = 1
    Private Const OPT_RECN As Integer = 2
    Private Const OPT_SUPP As Integer = 3
    Private Const OPT_APRX As Integer = 4
    Private Const OPT_STAT As Integer = 5
    Private Const OPT_TIM As Integer = 6
    Private Const OPT_REM As Integer = 7
    Private Const OPT_OLW As Integer = 8
    Private Const OPT_OPS As Integer = 9
    Private Const OPT_OCRD As Integer = 10
    Private Const OPT_OHT As Integer = 11
    Private Const OPT_OHTD As Integer = 12
    Private Const OPT_OFD As Integer = 13
    Private Const OPT_OVT As Integer = 14
    Private Const OPT_OVTD As Integer = 15
    Private Const OPT_OLD As Integer = 16
    Private Const OPT_EXT As Integer = 17
    Private Const OPT_LOGO As Integer = 18
    Private Const OPT_BYTE As Integer = 19
    Private Const OPT_DATA As Integer = 20
    Private Const OPT_SUP As Integer = 21
    Private Const OPT_SUPO As Integer = 22
    Private Const OPT_SNDL As Integer = 23
    Private Const OPT_TERM As Integer = 24
    Private Const OPT_EOR As Integer = 25
    Private Const OPT_TACACS As Integer = 26
    Private Const OPT_OM As Integer = 27
    Private Const OPT_TLN As Integer = 28
    Private Const OPT_3270 As Integer = 29
    Private Const OPT_X3 As Integer = 30
    Private Const OPT_NAWS As Integer = 31
    Private Const OPT_TS As Integer = 32
    Private Const OPT_RFC As Integer = 33
    Private Const OPT_LINE As Integer = 34
    Private Const OPT_XDL As Integer = 35
    Private Const OPT_ENVIR As Integer = 36
    Private Const OPT_AUTH As Integer = 37
    Private Const OPT_NENVIR As Integer = 39
    ''' <summary>
    ''' These are the Telnet command bytes, 240 to 255. Every command is introduced by IAC (255), so
    ''' a literal 255 in the data is sent as IAC IAC. SB opens a sub-negotiation that lasts until
    ''' IAC SE arrives.
    ''' </summary>
    Private Const CMD_SE As Integer = 240
    Private Const CMD_NOP As Integer = 241
    Private Const CMD_DM As Integer = 242
    Private Const CMD_BRK As Integer = 243
    Private Const CMD_IP As Integer = 244
    Private Const CMD_AO As Integer = 245
    Private Const CMD_AYT As Integer = 246
    Private Const CMD_EC As Integer = 247
    Private Const CMD_EL As Integer = 248
    Private Const CMD_GA As Integer = 249
    Private Const CMD_SB As Integer = 250
    Private Const CMD_WILL As Integer = 251
    Private Const CMD_WONT As Integer = 252
    Private Const CMD_DO As Integer = 253
    Private Const CMD_DONT As Integer = 254
    Private Const CMD_IAC As Integer = 255
    ''' <summary>
    ''' The eight modes are numbered 0 to 7 with no gaps. Their names follow the negotiation steps:
    ''' after IAC, after each of the four option verbs, inside SB, and waiting for SE. Code that
    ''' compares against them depends only on the values being distinct.
    ''' </summary>
    Private Const MOD_INIT As Integer = 0
    Private Const MOD_IAC_START As Integer = 1
    Private Const MOD_DONT As Integer = 2
    Private Const MOD_DO As Integer = 3
    Private Const MOD_WONT As Integer = 4
    Private Const MOD_WILL As Integer = 5
    Private Const MOD_SB As Integer = 6
    Private Const MOD_WAITFOR_SE As Integer = 7

#Region "Configuração MatrixBarcode"
    Dim xStringaPlaca As String

#End Region

    Dim readbufferPlaca As String
    Dim xxFrm As FrmMonitorExterno

    ''' <summary>
    ''' Public fields, unlike the Dim fields, can be read and written from outside the class, so
    ''' renaming or retyping one can affect other forms.
    ''' </summary>
    Public xIdOpcoesForm As Long
    Dim xSaidaLigada As String
    Dim xSaidaRejeito As String
#Region "Variáveis Config"
    Public vIsBalancaIP As Boolean
    Public vStringaBalancaIni As String
    Public vStringaBalancaFin As String
    Public vIsRejeitarDiferentes As Boolean
    Public vTipoProduto As String
    Public vTipoPeso As String
    Public vIsSemprePistao As Boolean
    Public vIsSimulador As Boolean
    Public vStampanteZPL As String
    Public vIsEmFalha As Boolean
    Public vModeloLeitor As String
    Public vConferir As Integer
    Public vPrinterDiretaPallet As Integer
    ''' <summary>
    ''' Delay and duration settings come in pairs per device: rejection, reader, cylinders,
    ''' applicators, seals, big bag, signaller, and outputs 03 and 04. Each pair is two plain
    ''' Integers, so nothing here keeps the two values consistent with each other.
    ''' </summary>
    Public vAtrasoRejeito As Integer
    Public vTempoRejeito As Integer
    Public vAtrasoLeitor As Integer
    Public vTempoLeitor As Integer
    Public vAtrasoAplicador As Integer
    Public vTempoMaxRejeito As Integer
    Public vAtrasoCilindro2 As Integer
    Public vTempoCilindro2 As Integer

    Public vAtrasoAplicador2 As Integer
    Public vTempoAplicador2 As Integer
    Public vAtrasoLacre2 As Integer
    Public vTempoLacre2 As Integer

    Public vAtrasoCilindro1 As Integer
    Public vTempoCilindro1 As Integer
    Public vAtrasoAplicador1 As Integer
    Public vTempoAplicador1 As Integer
    Public vAtrasoBigBag As Integer
    Public vTempoBigBag As Integer
    Public vFiltraEntradas As Integer
    Public vAtrasoMiudos As Integer
    Public vAtrasoDesossa As Integer

    Public PastaImagens As String

    Public vCodProdSel As String

    Public vIpZebra1 As String
    Public vPortaZebra1 As Integer
    Public vIpZebra2 As String
    Public vPortaZebra2 As Integer

    Public vIpZebraPallet As String
    Public vPortaZebraPallet As Integer

    Public vTempoAplicador As Integer
    Public IsLeitorAplicador As Integer
    Public IsAplicaDopoStampa As Integer
    Public IsPistaoRejeito As Integer
    Public vTempoAplicadorBK As Integer

    Public vTurno1Dal As String
    Public vTurno1Al As String
    Public vTurno2Dal As String
    Public vTurno2Al As String
    Public vTurno3Dal As String
    Public vTurno3Al As String


    ''' <summary>
    ''' Output identifiers are stored as String rather than a number, so comparing them with numeric
    ''' values requires an explicit conversion.
    ''' </summary>
    Public vSaidaAplicador1 As String
    Public vSaidaAplicador2 As String
    Public vSaidaPirulito1 As String
    Public vSaidaPirulito2 As String
    Public vSaidaLeitor As String
    Public vSaidaRejeito As String
    Public vSaidaEsteira As String
    Public vSaidaLigada As String
    Public vSaidaReset1 As String
    Public vSaidaReset2 As String
    Public vSaidaRele2 As String
    Public TempoSensor03 As Integer

    Public vPrinterZebra1 As String
    Public vPrinterZebra2 As String
    Public vPrinterZebraPallet As String


    Public vPrinterDireta As Integer
    Public vPrinterDireta2 As Integer
    Public vIsMatrix300 As Integer
    Public vIsTalvedex As Integer


    Public vCodiceImpresso As String

    Public vSpeedSerialBag As Integer
#Region "Senha Balança Extra"

    Public xStringa50KgTrova As String
#End Region

    Public vPortaSerialBag As String

    Public vIdLinhaProd As Long
    Public vNomeLinhaProd As String

    Public vSpeedSerialBalanca As Integer
    Public vPortaSerialBalanca As String

    Public vSpeedSerialBarcode As Integer
    Public vPortaSerialBarcode As String
    Public vPortaIPBarcode As Integer
    Public vIPBarcode As String
    Public vConferirPeso As Boolean

    Public vSpeedSerialBalanca50KG As Integer
    Public vPortaSerialBalanca50KG As String

    Public vIpPlaca As String
    Public vPortaPlaca As Integer
    Public vIsPlacaIP As Integer

    Public vLinhaDefault As Integer

    Public vIsControlaPeso As Integer
    Public vZPLForaPeso As String

    Public vIsRejeitoLeitor As Integer

    Public vAtrasoSinalizador As Integer
    Public vTempoSinalizador As Integer

    ''' <summary>
    ''' Parity, data bits and stop bits are plain Integers. The Parity and StopBits types in
    ''' System.IO.Ports are enums, so applying these settings goes through the enums' numeric
    ''' values. Any integer is accepted here, including ones with no matching enum member.
    ''' </summary>
    Public vBalancaSerialParityBalanca As Integer
    Public vBalancaSerialDataBitsBalanca As Integer
    Public vBalancaSerialStopBitsBalanca As Integer

    Public vLeitorSerialParityBalanca As Integer
    Public vLeitorSerialDataBitsBalanca As Integer
    Public vLeitorSerialStopBitsBalanca As Integer


    Public vSpeedSerialBarcode2 As Integer
    Public vPortaSerialBarcode2 As String
    Public vPortaIPBarcode2 As Integer
    Public vIPBarcode2 As String
    Public vLeitorSerialParityBalanca2 As Integer
    Public vLeitorSerialDataBitsBalanca2 As Integer
    Public vLeitorSerialStopBitsBalanca2 As Integer
    Dim xSaidaSinalizador As String


#End Region


    ' Receiving UDp client declaration
    Public receivingUdpClient As System.Net.Sockets.UdpClient
    ''' <summary>
    ''' A Thread object cannot be started a second time after it finishes, so receiving again
    ''' requires a new Thread instance.
    ''' </summary>
    Public ThreadReceive As Thread
    Dim SocketNO As Integer

    Dim vTipoSaidaAplicador As Integer


    Public vIsPaletizar As Integer
    Public vIsEstocar As Integer
    Private vIsImprimirQuantidade As Integer

    Dim vIsEnviarDadosBalancaUDP As Integer
    Dim vPortaEnvioBalancaUDP As Integer
    Dim vIsEnviarGiro180SBPL As Integer

    Dim LiberarBotaoPallet As Integer
    Dim LiberarBotaoEstorno As Integer
    Dim ImpedirExclusaoOP As Integer
    Dim IsSinalImpressao As Integer
    Dim vAtrasoSaida03 As Integer
    Dim vTempoSaida03 As Integer
    Dim vProducaoAuto As Integer
    Dim vIsBigBag As Integer
    Dim vIsBalancaExtra As Integer
    Dim vIPBalancaExtra01 As String
    Dim vPortaBalancaExtra01 As Integer
    Dim vIPBalancaExtra02 As String
    Dim vPortaBalancaExtra02 As Integer
    ''' <summary>
    ''' These are two separate S7.Net Plc objects. Each keeps its own connection state, so opening
    ''' or closing one has no effect on the other.
    ''' </summary>
    Public PLCLeitura As Plc
    Public PLCEscrita As Plc
    Public vBufferOnStart As Integer


    Dim xStringa50KG As String
    Dim Bytenumber As Integer
    Dim ByteToRead As Integer
    Dim xxTag As String
    Public vIsSyradex As Integer
    Dim tipoSocketBalanca As String
    Dim xArrayCombo As String()


    Public pesoNoCodigodeBarras As String
    Public posCampoPesoNoCodigo As Integer
    Public strCodBarrasLimpa As String
    Public strCodBarrasSemTags As String
    Public qtdCaracteresFixos As Integer


    ''' <summary>
    ''' This field starts as an empty string instead of Nothing, so calls such as Length on it do
    ''' not throw before its first assignment.
    ''' </summary>
    Public strOutrosCampos As String = ""
    Public cntIdentificaPesoNoCodigo As Integer

    Public vPosicaoPesoNoCodigo As Integer

    Public vTamanhoPesoNoCodigo As Integer

    Dim xxxNumeroOP As String
    Dim xxxLote As String
    Dim xxxUtente As String
    Dim xxxLiderProd As String
    Dim xIdOrdemProd As Long
    Dim vRespostaBalnacaOK As Boolean


    Dim xTimeInicio As DateTime

    Dim serverStream3 As System.Net.Sockets.NetworkStream
    Dim readData3 As String
    Dim infiniteCounter3 As Integer
    Dim DispBuf3() As Byte
    Dim DispData3 As String
    ''' <summary>
    ''' The existing comment on this thread is shared with telnetThread and telnetThread2. Three
    ''' separate Thread fields let each link's reader be created and stopped on its own.
    ''' </summary>
    Dim telnetThread3 As Thread 'Thrad para rodar conexão com o leitor

    Dim vPesoD As Double
    Dim telnetThread2 As Thread 'Thrad para rodar conexão com o leitor

    Dim xTempoPeso50KG As Integer
    Dim xTimePeso As DateTime
    Dim xPesoMedido As Double
    Dim vDesc1PLM As String
    Dim vDesc2PLM As String
    Dim vCodigoPLM As String
    Dim vEtiquetaPLM As String

    Dim xSerialePalletMecalux As String

    Dim xxxDadosBalanca As String


    ''' <summary>
    ''' This is a client from the EasyModbus library. It must be connected to a Modbus device before
    ''' any register or coil read or write.
    ''' </summary>
    Dim EMB As EasyModbus.ModbusClient

    Dim servidor As Serv


    Dim CbEtiquetaBool As Boolean

#Region "FIFOS"
#End Region

    Public vMemoriaSinalImpressao As Boolean

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Fields declared WithEvents let Handles clauses bind to whichever control is assigned.
    ''' Assigning a different instance moves those handlers to the new control automatically.
    ''' </summary>
    Friend WithEvents LblALLARIA As ToolStripStatusLabel
    Friend WithEvents Ck08 As CheckBox
    Friend WithEvents Ck06 As CheckBox
    Friend WithEvents Ck05 As CheckBox
    Friend WithEvents Ck07 As CheckBox
    Friend WithEvents Ck04 As CheckBox
    Friend WithEvents Ck02 As CheckBox
    Friend WithEvents Ck01 As CheckBox
    Friend WithEvents Ck03 As CheckBox
    Friend WithEvents dgFIFOPeso As DataGridView
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so their handlers can update dgFIFOPeso
    ''' and dgDataBlockS7 directly. However, a slow PLC call inside a Tick freezes the form until it
    ''' returns.
    ''' </summary>
    Friend WithEvents timerS71200 As System.Windows.Forms.Timer
    Friend WithEvents gbC1F8 As GroupBox
    Friend WithEvents gbFIFOPeso As GroupBox
    Friend WithEvents pesoformatado As DataGridViewTextBoxColumn
    Friend WithEvents peso As DataGridViewTextBoxColumn
    Friend WithEvents btnLimparFila As Button
    Friend WithEvents DataSetLic As DataSetLic
    Friend WithEvents lblLeituras As Label
    Friend WithEvents dgDataBlockS7 As DataGridView
    ''' <summary>
    ''' This is a second, independent UI-thread timer. Its interval and enabled state are separate
    ''' from timerS71200, so the grid refresh can be paced apart from the other PLC timer.
    ''' </summary>
    Friend WithEvents timerDgS7 As System.Windows.Forms.Timer
    Friend WithEvents entrada As DataGridViewTextBoxColumn
    Friend WithEvents funcao As DataGridViewTextBoxColumn
    Friend WithEvents valor As DataGridViewTextBoxColumn

End Class
