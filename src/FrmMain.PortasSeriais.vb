' Opens and reads the station's serial devices: a scale, a 50 kg scale, a barcode reader, a bag
' port and the shared plate port serialPort3. Each AprePorta routine closes its port if it is
' open, sets the framing, opens it and shows either "Porta … Aberta" or the exception message in a
' label. Each DataReceived handler fires on the port's event thread. All but the 50 kg one use
' Invoke to read the data on the UI thread and show it, and the plate text also goes on to
' CarregaPlaca. The fields declared here, including worker threads created but not started in this
' file, are shared with the other parts of FrmMain.
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Timers
Imports ZenveVan.ModuloSupervisorio
Imports System.Drawing.Printing
Imports S7.Net
Imports EasyModbus

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Dim clients As New ConnectedClientCollection
    Private clientTasks As New List(Of Task)
    Friend WithEvents clientBindingSource As New BindingSource
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach the DataReceived handlers to these ports,
    ''' so the handlers follow whatever instance the field holds.
    ''' </summary>
    Private WithEvents serialPortBalanca As New System.IO.Ports.SerialPort
    Private WithEvents serialPortBarcode As New System.IO.Ports.SerialPort
    Private WithEvents serialPortBag As New System.IO.Ports.SerialPort
    Private WithEvents serialPort50KG As New System.IO.Ports.SerialPort
    Dim xyCodigoZPL As New StringBuilder()
    Dim xyCodigoZPLNew As New StringBuilder()
    Dim xIdOrdemProdSel As Long = 0
    Dim xEmbalagemProd As Long = 0
    Dim xIsMovEstoque As Long = 0
    Dim xQtEmbalagem As Double = 0
    Dim xQtPrevista As Double = 0
    Dim xIsPaletizar As Double = 0
    Dim xIdPalletSel As Long = 0
    Dim xQtPerPallet As Long = 0
    Dim xPrefixoGS1 As String = ""
    Dim clientSocket As New TcpClient
    Dim clientSocket2 As New TcpClient
    Dim clientSocketPlaca As New TcpClient
    Public vSinalSensorImpressao As Boolean = False
    Dim xPesoMin As Double = 0
    Dim xPesoMax As Double = 0
    Dim xUltimoRG As String = ""
    Public vTipoLogin As Integer = 0
    Public vProdutoSel As Long = 0
    Public vClienteSel As Long = 0
    Public vMateriaPrimaSel As Long = 0
    Public vOrdemSel As Long = 0
    Public vIsChrysler As Integer = 0
    Public NovaPlaca As Integer = 0
    Public vIsPortaSerialBag As Integer = 0
    Public vIsPortaSerialBalanca As Integer = 0
    Public vIsPortaSerialBarcode As Integer = 0
    Public vIsIPBarcode As Integer = 0
    Public vIsPortaSerialBalanca50KG As Integer = 0
    Public vIsIPBalanca As Integer = 0
    Public vIsConfereRG As Integer = 0
    Public vIsPingPrinter As Integer = 0
    Public vEnviarZPLStart As Integer = 0
    Public vIsProducaoBalanca As Integer = 0
    Public vIsBalancaIntermitente As Integer = 0
    Public vIsBotaoProd As Integer = 0
    Public vIsBotaoBigBag As Integer = 0
    Public IsBalancaPresente As Integer = 1
    Public vIsMonitorExterno As Integer = 0
    Public vIsPortaSerialBarcode2 As Integer = 0
    Public vIsIPBarcode2 As Integer = 0
    Private xxTrigger As String = ""
    Dim vQtPalletUsado As Long = 0
    ''' <summary>
    ''' IPAddress.Any with port 0 matches any sender address and port.
    ''' </summary>
    Public RemoteIpEndPoint As New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)
    Dim vPesoBalanca01 As Double = 0
    Dim vPEsoBalanca02 As Double = 0
    ''' <summary>
    ''' Starts at 1, so dividing by it leaves a weight unchanged until another value is set.
    ''' </summary>
    Dim vDivisorBalancaExtra As Long = 1
    Dim readBuffer As String = String.Empty
    ''' <summary>
    ''' Declared with three slots, but DataReceived50KG replaces the array with the port's NewLine
    ''' characters on every read.
    ''' </summary>
    Dim byteEnd(2) As Char
    Dim xStringaBag As String = ""
    Public vTentativaConexaoS71200 As Boolean = False
    Dim xVerTodasOPs As Boolean = False
    Dim vTipoValidade As String = ""
    Public arrayCamposZPLPeso As New ArrayList
    Public arrayCamposZPL As New ArrayList
    Public arrayCamposZPLAntesDoPeso As New ArrayList
    Public xCodigoZPLBruto As New StringBuilder
    Public vIDEtiqueta As Long = 0
    Dim vQuantidadeExata As Integer = 0
    Dim ctrlProducao1 As Boolean = False
    Dim ZPLTriggerEntradaCLP As String = ""
    Dim clientSocket3 As New TcpClient
    Dim xxUltimoPeso As Double = 0
    Dim xJaFiz As Boolean = False
    Dim xxIsVerDados As Boolean = False
    ''' <summary>
    ''' Both threads are built with the form, and a Thread object can be started only once.
    ''' </summary>
    Private t1 As Thread = New Thread(AddressOf RecieveModBus)
    Private t2 As Thread = New Thread(AddressOf Producao1)
    Dim state As Boolean = True
    Dim StatusCLp As String = ""
    Dim serv As Serv = New Serv
    Dim PortaCLP As String = ""
    Dim LinhaSelecionnada As String = ""
    Dim CbEtiquetaArray As New ArrayList
    Dim Sensor1Aacionado As Boolean = False
    Dim Sensor2Aacionado As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' AddHandler is used because serialPort3 is not a WithEvents field of this class, so a
        ' Handles clause cannot bind it.
        AddHandler serialPort3.DataReceived, AddressOf DataReceivedPlaca
    End Sub

    Public Sub updateTextBox()
        ' The raw text, line breaks included, goes to the textbox. CarregaPlaca gets "ABC1234\r\n"
        ' as "ABC1234"; removing vbCrLf first and then any lone vbCr also strips stray CRs.
        TxtSerial.Text = xStringaPlaca
        CarregaPlaca(xStringaPlaca.Replace(vbCrLf, "").Replace(vbCr, ""))
    End Sub
    Private Sub DataReceived50KG(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles serialPort50KG.DataReceived
        Try
            ' The NewLine characters are captured, but the read below always stops at vbCr
            ' regardless of NewLine.
            byteEnd = serialPort50KG.NewLine.ToCharArray
            ' Records how many bytes were waiting before the read.
            Bytenumber = serialPort50KG.BytesToRead
            ' ReadTo blocks this event thread until a CR arrives and returns the text before it,
            ' dropping the CR. For example "  12.5 kg\r" gives "  12.5 kg".
            readBuffer = serialPort50KG.ReadTo(vbCr)
            ' No Invoke is needed because only a field is written, not a control. On any exception
            ' the catch leaves xStringa50KG at its previous reading.
            xStringa50KG = readBuffer
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' serialPort3 is global and FrmIngresso opens it, so each station joins it in New. The read runs
    ''' on the UI thread, so a closed station's failing Invoke leaves the data for the open ones.
    ''' </summary>
    Private Sub DataReceivedPlaca(sender As Object, e As SerialDataReceivedEventArgs)
        Try
            ' Invoke runs the lambda synchronously on the UI thread, so the serial event thread
            ' waits until the text is read and CarregaPlaca returns.
            Me.Invoke(New myDelegate(Sub()
                                         xStringaPlaca = serialPort3.ReadExisting
                                         updateTextBox()
                                     End Sub))
        Catch ex As Exception
        End Try
    End Sub
    Private Sub AprePortaCom3()
        ' PortName and the other settings are changed below, and SerialPort throws if PortName is
        ' set while the port is open, so the port is closed first.
        If serialPort3.IsOpen = True Then
            serialPort3.Close()
        End If
        Try
            serialPort3.PortName = vPortaSerialPlaca
            serialPort3.BaudRate = vSpeedSerialPlaca
            serialPort3.Parity = Parity.None
            serialPort3.DataBits = 8
            serialPort3.StopBits = StopBits.One
            serialPort3.Encoding = System.Text.Encoding.ASCII

            serialPort3.Open()
            LblStatusSerialPlaca.Text = "Porta " & vPortaSerialPlaca & " Aberta"
        Catch ex As Exception
            ' An invalid port name, a port in use or a bad baud rate all end here, and the message
            ' replaces the status text.
            LblStatusSerialPlaca.Text = ex.Message
        End Try
    End Sub
    Private Sub AprePortaComBalanca50KG()
        If serialPort50KG.IsOpen = True Then
            serialPort50KG.Close()
        End If
        Try
            With serialPort50KG
                .PortName = vPortaSerialBalanca50KG
                .BaudRate = vSpeedSerialBalanca50KG
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                .Encoding = System.Text.Encoding.ASCII
            End With

            ' The reading handler is already bound through Handles, so data may arrive as soon as
            ' Open returns.
            serialPort50KG.Open()

            LblErrorBalanca.Text = "Balanca 50 KG Conectada"
        Catch ex As Exception
            LblErrorBalanca.Text = ex.Message
        End Try
    End Sub
    Public Sub updateTextBoxBag()
        With TxtSerialBag
            ' ReadExisting takes whatever bytes are buffered, so one device message may arrive
            ' split across several calls. AppendText then ScrollToCaret keeps the newest text in
            ' view.
            .AppendText(serialPortBag.ReadExisting)
            .ScrollToCaret()
        End With
    End Sub
    Private Sub DataReceivedBag(sender As Object, e As SerialDataReceivedEventArgs) Handles serialPortBag.DataReceived
        Try
            ' Only the string field is reset on failure; the text already shown in TxtSerialBag
            ' stays.
            TxtSerialBag.Invoke(New myDelegate(AddressOf updateTextBoxBag))
        Catch ex As Exception
            xStringaBag = ""
        End Try
    End Sub
    Private Sub AprePortaComBag()
        If serialPortBag.IsOpen = True Then
            serialPortBag.Close()
        End If
        Try
            With serialPortBag
                .PortName = vPortaSerialBag
                .BaudRate = vSpeedSerialBag
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                .Encoding = System.Text.Encoding.ASCII
            End With

            serialPortBag.Open()
            LblStatusSerialBag.Text = "Porta " & vPortaSerialBag & " Aberta"
        Catch ex As Exception
            LblStatusSerialBag.Text = ex.Message
        End Try
    End Sub
    Public Sub updateTextBoxBalanca()
        With TxtSerialBalanca
            .AppendText(serialPortBalanca.ReadExisting)
            .ScrollToCaret()
        End With
    End Sub
    Private Sub DataReceivedBalanca(sender As Object, e As SerialDataReceivedEventArgs) Handles serialPortBalanca.DataReceived
        ' Invoke blocks the serial event thread until updateTextBoxBalanca has read the buffer on
        ' the UI thread.
        TxtSerialBalanca.Invoke(New myDelegate(AddressOf updateTextBoxBalanca))
    End Sub
    Dim TimerStatusCLPBool As Boolean = False

    Private Sub AprePortaComBalanca()
        If serialPortBalanca.IsOpen = True Then
            serialPortBalanca.Close()
        End If
        Try
            With serialPortBalanca
                .PortName = vPortaSerialBalanca
                .BaudRate = vSpeedSerialBalanca
                ' Unlike the other ports, which are fixed at 8 data bits, no parity and one stop
                ' bit, this scale's framing comes from My.Settings, so it must match the scale's
                ' configuration.
                .Parity = My.Settings.SerialParityBalanca
                .DataBits = My.Settings.SerialDataBitsBalanca
                .StopBits = My.Settings.SerialStopBitsBalanca
                .Encoding = System.Text.Encoding.ASCII
            End With

            serialPortBalanca.Open()

            LblStatusSerialBalanca.Text = "Porta " & vPortaSerialBalanca & " Aberta"
            LblErrorBalanca.Text = "Balanca conectada via serial"
        Catch ex As Exception
            LblErrorBalanca.Text = ex.Message
        End Try
    End Sub
    Public Sub updateTextBoxBarcode()
        With TxtSerialBarcode
            .AppendText(serialPortBarcode.ReadExisting)
            .ScrollToCaret()
        End With
    End Sub
    Private Sub DataReceivedBarcode(sender As Object, e As SerialDataReceivedEventArgs) Handles serialPortBarcode.DataReceived
        ' Same pattern as the scale: the read happens inside the Invoke on the UI thread, not on
        ' the event thread.
        TxtSerialBarcode.Invoke(New myDelegate(AddressOf updateTextBoxBarcode))
    End Sub
    Private Sub AprePortaComBarcode()
        If serialPortBarcode.IsOpen = True Then
            serialPortBarcode.Close()
        End If
        Try
            With serialPortBarcode
                .PortName = vPortaSerialBarcode
                .BaudRate = vSpeedSerialBarcode
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                .Encoding = System.Text.Encoding.ASCII
            End With

            serialPortBarcode.Open()
            LblStatusSerialBarcode.Text = "Porta " & vPortaSerialBarcode & " Aberta"
        Catch ex As Exception
            LblStatusSerialBarcode.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' t2, this field and ThrEtiquetaTecnica are three separate Thread objects on Producao1. Each
    ''' can be started once, so more than one of them can run Producao1 concurrently.
    ''' </summary>
    Private thrBalancaDadosFixos As New Thread(AddressOf Producao1)
    Private cntreconectarS71200 As Integer = 0
    ''' <summary>
    ''' The FIFO and S7-1200 threads are also created with the form and are not started in this
    ''' file.
    ''' </summary>
    Dim ThreadFIFORejeitar As New Thread(AddressOf FIFORejeitar)
    Dim ThreadFIFONaoRejeitar As New Thread(AddressOf FIFONaoRejeitar)
    Dim ThreadS71200 As New Thread(AddressOf S71200)

    Public cntRejeitos As Integer = 0

    Public ThrEtiquetaTecnica As New Thread(AddressOf Producao1)

End Class
