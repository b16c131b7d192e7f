' Initializes the main form on Load by reading each setting through LeggeStr; when the store
' returns the "?!?" marker, it writes a default with ScriveStr and uses that default, so a first
' run fills the store. Keys ending in the form's Tag hold per-instance settings, while the others
' are shared by all instances. The loaded values then decide which controls are visible, whether
' the S7 PLC or the I/O board timer is used, and which bag, scale and barcode connections are
' opened. GetConfiguracao runs next, then the list loaders, then the production start timer, with
' xLoad held True until the lists are loaded.
Imports System.IO
Imports System.Data.OleDb
Imports System.Threading
Imports System.Net.Mail
Imports ADODB
Imports System.Net.Sockets
Imports ZenveVan.ModuloSupervisorio
Imports S7.Net
Imports EasyModbus.ModbusClient
Imports ZenveVan.Serv

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per form instance. The connection attempts wrapped in Try here show their failure
    ''' in a label or ignore it, so loading goes on; the serial-port openers are called without a
    ''' Try.
    ''' </summary>
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' o is used only at the end, to log the PLC connection state.
        Dim o As Serv = New Serv
        state = True
        ' 50 ms gives the screen refresh timer about 20 ticks per second.
        TimerAtualizaTela.Interval = 50
        ComboBoxLinha.SelectedIndex = 0
        ComboBoxLinha.Enabled = True
        ' xLoad stays True until after the order, label and product lists are loaded below,
        ' marking the span in which the form is still being set up.
        xLoad = True
        ' xxTag holds the form's Tag and is appended to per-instance keys. For example, Tag 2
        ' turns "IsBalancaUDP_" into "IsBalancaUDP_2", so two forms with different tags keep
        ' separate values for the same setting.
        xxTag = Me.Tag
        vIsNewSerial = 1
        'Configuração de conexão - CLP.
        If LeggeStr("Conexoes", "IpCLP") = "?!?" Then
            ' A missing key is written with its default, and the default is used directly;
            ' otherwise the stored value is read with a second LeggeStr call. Every setting below
            ' follows this pattern.
            ScriveStr("Conexoes", "IpCLP", "127.0.0.1", "System.String")
            IPCLP = "127.0.0.1" 'Mudar para o IP do CLP
        Else
            IPCLP = LeggeStr("Conexoes", "IpCLP")
        End If

        If LeggeStr("Conexoes", "PortaCLP") = "?!?" Then
            ScriveStr("Conexoes", "PortaCLP", "502", "System.String")
            PortaCLP = "502"
        Else
            PortaCLP = LeggeStr("Conexoes", "PortaCLP")
        End If

        If LeggeStr("Conexoes", "QuantMaxManual") = "?!?" Then
            ' Numeric settings are written with the type name "System.Double" and text settings
            ' with "System.String"; that fourth argument is the only difference between the two
            ' kinds of call.
            ScriveStr("Conexoes", "QuantMaxManual", 1000, "System.Double")
            vQuantMaxManual = 1000
        Else
            vQuantMaxManual = LeggeStr("Conexoes", "QuantMaxManual")
        End If

        If LeggeStr("Conexoes", "IsBalancaUDP_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsBalancaUDP_" & xxTag.ToString, 0, "System.Double")
            vIsBalancaUDP = 0
        Else
            vIsBalancaUDP = LeggeStr("Conexoes", "IsBalancaUDP_" & xxTag.ToString)
        End If

        If LeggeStr("Conexoes", "TipoSaidaAplicador_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "TipoSaidaAplicador_" & xxTag.ToString, 0, "System.Double")
            vTipoSaidaAplicador = 0
        Else
            vTipoSaidaAplicador = LeggeStr("Conexoes", "TipoSaidaAplicador_" & xxTag.ToString)
        End If

        If LeggeStr("Conexoes", "IsQuantidade_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsQuantidade_" & xxTag.ToString, 0, "System.Double")
            vIsImprimirQuantidade = 0
        Else
            vIsImprimirQuantidade = LeggeStr("Conexoes", "IsQuantidade_" & xxTag.ToString)
        End If

        If LeggeStr("Conexoes", "ProducaoAuto_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "ProducaoAuto_" & xxTag.ToString, 0, "System.Double")
            vProducaoAuto = 0
        Else
            vProducaoAuto = LeggeStr("Conexoes", "ProducaoAuto_" & xxTag.ToString)
        End If

        If LeggeStr("Conexoes", "IsBigBag_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsBigBag_" & xxTag.ToString, 0, "System.Double")
            vIsBigBag = 0
        Else
            vIsBigBag = LeggeStr("Conexoes", "IsBigBag_" & xxTag.ToString)
        End If

        If LeggeStr("Conexoes", "TempoPulsoCLP") = "?!?" Then
            ScriveStr("Conexoes", "TempoPulsoCLP", 50, "System.Double")
            TempoPulsoCLP = 50
        Else
            TempoPulsoCLP = LeggeStr("Conexoes", "TempoPulsoCLP")
        End If
        ' Defaults to 1, so on a first run the S7 PLC path below is taken and the I/O board timer
        ' stays off.
        If LeggeStr("Conexoes", "CLPS71200") = "?!?" Then
            ScriveStr("Conexoes", "CLPS71200", 1, "System.Double")
            isCLPS71200 = 1
        Else
            isCLPS71200 = LeggeStr("Conexoes", "CLPS71200")
        End If
        'Verifica se isSyradex
        If LeggeStr("Conexoes", "isSyradex") = "?!?" Then
            ScriveStr("Conexoes", "isSyradex", 1, "System.Double")
            vIsSyradex = 1
        Else
            vIsSyradex = LeggeStr("Conexoes", "isSyradex")
        End If
        ' Only the value 1 shows the line selector and the per-line sensor and reset checkboxes;
        ' any other value hides them.
        If vIsSyradex = 1 Then
            LabelLinha.Visible = True
            ComboBoxLinha.Visible = True
            chkSensorLinha1.Visible = True
            chkSensorLinha2.Visible = True
            chkResetLinha1.Visible = True
            chkResetLinha2.Visible = True
        Else
            LabelLinha.Visible = False
            ComboBoxLinha.Visible = False
            chkSensorLinha1.Visible = False
            chkSensorLinha2.Visible = False
            chkResetLinha1.Visible = False
            chkResetLinha2.Visible = False
        End If
        ' The data block grid is hidden whatever the settings hold.
        dgDataBlockS7.Visible = False
        'Carrega ZPL Fora do Peso
        If LeggeStr("Conexoes", "ZPLForaPeso") = "?!?" Then
            ScriveStr("Conexoes", "ZPLForaPeso", "^XA^PW679^FT124,634^A0B,70,72^FH^FDGALDANO^FS^FT211,651^A0B,31,31^FH^FD@forapeso@^FS^FO45,216^GB105,433,8^FS^PQ1,0,1,Y^XZ", "System.String")
            vZPLForaPeso = "^XA^PW679^FT124,634^A0B,70,72^FH^FDGALDANO^FS^FT211,651^A0B,31,31^FH^FD@forapeso@^FS^FO45,216^GB105,433,8^FS^PQ1,0,1,Y^XZ"
        Else
            vZPLForaPeso = LeggeStr("Conexoes", "ZPLForaPeso")
        End If
        ' An empty stored value, as opposed to a missing key, falls back to the file
        ' CodigoForaPeso.sbpl in the application folder. If that file is absent, the value stays
        ' empty.
        If vZPLForaPeso = "" Then
            If File.Exists(Application.StartupPath & "\CodigoForaPeso.sbpl") Then
                Dim objReader As New System.IO.StreamReader(Application.StartupPath & "\CodigoForaPeso.sbpl")
                vZPLForaPeso = objReader.ReadToEnd()
                objReader.Close()
                objReader = Nothing
            End If
        End If
        'Carrega BotoesProducao
        If LeggeStr("Conexoes", "IsBotaoProducao_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsBotaoProducao_" & xxTag.ToString, 0, "System.Double")
            vIsBotaoProd = 0
        Else
            vIsBotaoProd = LeggeStr("Conexoes", "IsBotaoProducao_" & xxTag.ToString)
        End If
        'Carrega Paletizar
        If LeggeStr("Conexoes", "IsPaletizar_" & xxTag.ToString) = "?!?" Then
            ' Unlike most per-tag flags, palletizing defaults to 1.
            ScriveStr("Conexoes", "IsPaletizar_" & xxTag.ToString, 1, "System.Double")
            vIsPaletizar = 1
        Else
            vIsPaletizar = LeggeStr("Conexoes", "IsPaletizar_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "IsEstocar_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsEstocar_" & xxTag.ToString, 0, "System.Double")
            vIsEstocar = 0
        Else
            vIsEstocar = LeggeStr("Conexoes", "IsEstocar_" & xxTag.ToString)
        End If
        'Carrega Enviar Dados para Balança UDP (Por causa da Balança de Pallet)
        If LeggeStr("Conexoes", "IsEnviarDadosBalancaUDP_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsEnviarDadosBalancaUDP_" & xxTag.ToString, 0, "System.Double")
            vIsEnviarDadosBalancaUDP = 0
        Else
            vIsEnviarDadosBalancaUDP = LeggeStr("Conexoes", "IsEnviarDadosBalancaUDP_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "LiberarBotaoFinalizar_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "LiberarBotaoFinalizar_" & xxTag.ToString, 0, "System.Double")
            LiberarBotaoPallet = 0
        Else
            LiberarBotaoPallet = LeggeStr("Conexoes", "LiberarBotaoFinalizar_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "LiberarBotaoEstorno_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "LiberarBotaoEstorno_" & xxTag.ToString, 0, "System.Double")
            LiberarBotaoEstorno = 0
        Else
            LiberarBotaoEstorno = LeggeStr("Conexoes", "LiberarBotaoEstorno_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "ImpedirExclusaoOP_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "ImpedirExclusaoOP_" & xxTag.ToString, 0, "System.Double")
            ImpedirExclusaoOP = 0
        Else
            ImpedirExclusaoOP = LeggeStr("Conexoes", "ImpedirExclusaoOP_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "IsSinalImpressao_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsSinalImpressao_" & xxTag.ToString, 0, "System.Double")
            IsSinalImpressao = 0
        Else
            IsSinalImpressao = LeggeStr("Conexoes", "IsSinalImpressao_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "AtrasoSaida03_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "AtrasoSaida03_" & xxTag.ToString, 0, "System.Double")
            vAtrasoSaida03 = 0
        Else
            vAtrasoSaida03 = LeggeStr("Conexoes", "AtrasoSaida03_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "TempoSaida03_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "TempoSaida03_" & xxTag.ToString, 0, "System.Double")
            vTempoSaida03 = 0
        Else
            vTempoSaida03 = LeggeStr("Conexoes", "TempoSaida03_" & xxTag.ToString)
        End If
        ' The value 0 hides the pallet buttons and grids and shows the movements load button; any
        ' other value shows the pallet view and hides that button.
        If vIsPaletizar = 0 Then
            Button3.Visible = False
            Button6.Visible = False
            C1F4.Visible = False
            C1F6.Visible = False
            Label1.Text = "Movimentos"
            Label2.Visible = False
            BtCarregaMov.Visible = True
        Else
            Button3.Visible = True
            Button6.Visible = True
            C1F4.Visible = True
            C1F6.Visible = True
            Label1.Text = "Movimentos Ultimo Pallet"
            Label2.Visible = True
            BtCarregaMov.Visible = False
        End If
        'Carrega Atrasos Saida 4
        If LeggeStr("Conexoes", "AtrasoSaida04_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "AtrasoSaida04_" & xxTag.ToString, 0, "System.Double")
            vAtrasoSaida04 = 0
        Else
            vAtrasoSaida04 = LeggeStr("Conexoes", "AtrasoSaida04_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "TempoSaida04_" & xxTag.ToString) = "?!?" Then
            ' The output 4 time defaults to 400, while its delay defaults to 0.
            ScriveStr("Conexoes", "TempoSaida04_" & xxTag.ToString, 400, "System.Double")
            vTempoSaida04 = 400
        Else
            vTempoSaida04 = LeggeStr("Conexoes", "TempoSaida04_" & xxTag.ToString)
        End If
        ' Output 4 values are copied to their numeric controls right after loading; output 3
        ' values get no control here.
        NumAtrasoS4.Value = vAtrasoSaida04
        NumTempoS4.Value = vTempoSaida04
        Button8.Visible = False
        'Carrega ZPL para Estiquetas de Pallet
        If LeggeStr("Conexoes", "ZPLEtiquetaPallet") = "?!?" Then
            ' The pallet label template default is stored as text, like the out-of-weight template
            ' above.
            ScriveStr("Conexoes", "ZPLEtiquetaPallet", "^XA^PW623^BY5,3,295^FT437,890^BCB,,Y,N^FD>;999999999999999999^FS^PQ1,0,1,Y^XZ", "System.String")
            vZPLEtiquetaPallet = "^XA^PW623^BY5,3,295^FT437,890^BCB,,Y,N^FD>;999999999999999999^FS^PQ1,0,1,Y^XZ"
        Else
            vZPLEtiquetaPallet = LeggeStr("Conexoes", "ZPLEtiquetaPallet")
        End If

        'Carrega Exportação para o Mecalux
        If LeggeStr("Mecalux", "PastaExportacao") = "?!?" Then
            ' The export folder defaults to the all-users application data folder. It is kept in
            ' its own section rather than under "Conexoes".
            ScriveStr("Mecalux", "PastaExportacao", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData, "System.String")
            vPastaMecalux = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
        Else
            vPastaMecalux = LeggeStr("Mecalux", "PastaExportacao")
        End If
        If LeggeStr("Mecalux", "XMLPalletInCompleto") = "?!?" Then
            ' The incomplete-pallet XML defaults to, and is stored as, an empty string.
            ScriveStr("Mecalux", "XMLPalletInCompleto", "", "System.String")
            vXMLPalletIncompleto = ""
        Else
            vXMLPalletIncompleto = LeggeStr("Mecalux", "XMLPalletInCompleto")
        End If
        If LeggeStr("Conexoes", "CriarEtiquetaMecalux") = "?!?" Then
            ScriveStr("Conexoes", "CriarEtiquetaMecalux", 0, "System.Double")
            vIsCriarEtiquetaMecalux = 0
        Else
            vIsCriarEtiquetaMecalux = LeggeStr("Conexoes", "CriarEtiquetaMecalux")
        End If

        'Porta para Envio de Dados Para a Balança UDP
        If LeggeStr("Conexoes", "PortaEnvioParaBalancaUDP_" & xxTag.ToString) = "?!?" Then
            ' This send port, like the extra scale ports below, is stored as a number per tag.
            ScriveStr("Conexoes", "PortaEnvioParaBalancaUDP_" & xxTag.ToString, 2307, "System.Double")
            vPortaEnvioBalancaUDP = 2307
        Else
            vPortaEnvioBalancaUDP = LeggeStr("Conexoes", "PortaEnvioParaBalancaUDP_" & xxTag.ToString)
        End If
        'vIsEnviarGiro180SBPL
        If LeggeStr("Conexoes", "IsEnviarGiro180SBPL_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IsEnviarGiro180SBPL_" & xxTag.ToString, 0, "System.Double")
            vIsEnviarGiro180SBPL = 0
        Else
            vIsEnviarGiro180SBPL = LeggeStr("Conexoes", "IsEnviarGiro180SBPL_" & xxTag.ToString)
        End If

        If LeggeStr("Conexoes", "ISBalancaExtra_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "ISBalancaExtra_" & xxTag.ToString, 0, "System.Double")
            vIsBalancaExtra = 0
        Else
            vIsBalancaExtra = LeggeStr("Conexoes", "ISBalancaExtra_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "DivisorBalancaExtra_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "DivisorBalancaExtra_" & xxTag.ToString, 1, "System.Double")
            vDivisorBalancaExtra = 1
        Else
            vDivisorBalancaExtra = LeggeStr("Conexoes", "DivisorBalancaExtra_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "IPBalancaExtra01_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IPBalancaExtra01_" & xxTag.ToString, "127.0.0.1", "System.String")
            vIPBalancaExtra01 = "127.0.0.1"
        Else
            vIPBalancaExtra01 = LeggeStr("Conexoes", "IPBalancaExtra01_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "PortaBalancaExtra01_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "PortaBalancaExtra01_" & xxTag.ToString, 4001, "System.Double")
            vPortaBalancaExtra01 = 4001
        Else
            vPortaBalancaExtra01 = LeggeStr("Conexoes", "PortaBalancaExtra01_" & xxTag.ToString)
        End If

        If LeggeStr("Conexoes", "IPBalancaExtra02_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "IPBalancaExtra02_" & xxTag.ToString, "127.0.0.1", "System.String")
            vIPBalancaExtra02 = "127.0.0.1"
        Else
            vIPBalancaExtra02 = LeggeStr("Conexoes", "IPBalancaExtra02_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "PortaBalancaExtra02_" & xxTag.ToString) = "?!?" Then
            ScriveStr("Conexoes", "PortaBalancaExtra02_" & xxTag.ToString, 4002, "System.Double")
            vPortaBalancaExtra02 = 4002
        Else
            vPortaBalancaExtra02 = LeggeStr("Conexoes", "PortaBalancaExtra02_" & xxTag.ToString)
        End If
        If LeggeStr("Conexoes", "BufferOnStart") = "?!?" Then
            ScriveStr("Conexoes", "BufferOnStart", 0, "System.Double")
            vBufferOnStart = 0
        Else
            vBufferOnStart = LeggeStr("Conexoes", "BufferOnStart")
        End If

        ' With the extra scales on, each reader gets its own address and port but both share one
        ' divisor and the "N3" format (three decimal places). Each connects and refreshes at once,
        ' and the panel holding them is shown.
        If vIsBalancaExtra = 1 Then
            TextBoxBalanca01.IPLeitor = vIPBalancaExtra01
            TextBoxBalanca01.PortaLeitor = vPortaBalancaExtra01
            TextBoxBalanca01.NomeLeitor = ""
            TextBoxBalanca01.FormatoPeso = "N3"
            TextBoxBalanca01.Divisor = vDivisorBalancaExtra
            TextBoxBalanca01.ConectarLeitor2()
            TextBoxBalanca01.AtualizarDados()

            TextBoxBalanca02.IPLeitor = vIPBalancaExtra02
            TextBoxBalanca02.PortaLeitor = vPortaBalancaExtra02
            TextBoxBalanca02.NomeLeitor = ""
            TextBoxBalanca02.FormatoPeso = "N3"
            TextBoxBalanca02.Divisor = vDivisorBalancaExtra
            TextBoxBalanca02.ConectarLeitor2()
            TextBoxBalanca02.AtualizarDados()

            Panel3.Visible = True
        Else
            Panel3.Visible = False
        End If
        ' Both PLC objects use CpuType.S71200 with rack 0 and slot 0 at the address read above,
        ' and both are created whatever isCLPS71200 holds. Only PLCEscrita is opened, and only
        ' when that flag is 1.
        PLCEscrita = New Plc(CpuType.S71200, ModuloSupervisorio.IPCLP, 0, 0)



        PLCLeitura = New Plc(CpuType.S71200, ModuloSupervisorio.IPCLP, 0, 0)
        If isCLPS71200 = 1 Then
            Try
                ' A failed Open is caught and reported in LblError, so the load continues without
                ' the PLC; the connection state is checked again at the end.
                PLCEscrita.Open()
            Catch ex As Exception
                LblError.Text = "S71200 Não Conectado"

            End Try


        End If


        ' Runs with the form's Tag before the bag, scale, barcode, monitor and big bag flags are
        ' tested. None of those flags is assigned earlier in this method.
        GetConfiguracao(Me.Tag)
        'Start Comunicação com Placa de Entrada Saída
        If isCLPS71200 = 0 Then
            ' The I/O board timer runs only when the S7 PLC is not selected, so for the values 0
            ' and 1 exactly one of the two I/O paths is started.
            TimerPlaca.Enabled = True
        End If

        'Start Portas Seriais
        If vIsPortaSerialBag <> 0 Then
            ' The produce button is shown for any nonzero bag port setting.
            BtProduzir.Visible = True
        Else
            BtProduzir.Visible = False
        End If
        If IsBalancaPresente = 1 Then
            LblBalanca.Visible = True
        Else
            LblBalanca.Visible = False
        End If
        If vIsBotaoBigBag = 1 Then
            BtProduzirBigBag.Visible = True
        Else
            BtProduzirBigBag.Visible = False
        End If
        If vIsBotaoProd = 1 Then
            BotaoProducao.Visible = True
        Else
            BotaoProducao.Visible = False
        End If

        ' The bag serial port opens only for the value 1, even though the button above appears for
        ' any nonzero value.
        If vIsPortaSerialBag = 1 Then AprePortaComBag()

        ' In normal mode a serial scale takes priority over a network one. A network scale uses
        ' the routine behind Button7_Click when vIsBalancaUDP is 1, and ConectarBalanca otherwise.
        ' In intermittent mode only a network scale is connected here, through ConectarBalanca,
        ' and no serial scale port is opened.
        If vIsBalancaIntermitente = 0 Then
            'Conectando Balança do Padrão
            If vIsPortaSerialBalanca = 1 Then
                AprePortaComBalanca()

            Else
                If vIsIPBalanca = 1 Then

                    If ModuloSupervisorio.vIsBalancaUDP = 1 Then
                        Try
                            ' Button7_Click is called with Nothing for both arguments, and any
                            ' exception from it is discarded without a message.
                            Button7_Click(Nothing, Nothing)
                        Catch ex As Exception

                        End Try

                    Else
                        Try
                            ConectarBalanca()
                        Catch ex As Exception
                            ' The exception message is shown in the scale error label, and loading
                            ' continues.
                            LblErrorBalanca.Text = ex.Message
                        End Try
                    End If


                End If
            End If
        Else

            If vIsIPBalanca = 1 Then
                Try
                    ConectarBalanca()
                Catch ex As Exception
                    LblErrorBalanca.Text = ex.Message
                End Try
            End If

        End If

        ' Shows the first printer's address in the IP text box.
        txtIP.Text = vIpZebra1
        'Start Monitor Externo'
        If vIsMonitorExterno > 0 Then
            ' The external monitor form receives the setting's value itself, so values above 1
            ' reach it unchanged; it starts with both labels blank.
            xxFrm = New FrmMonitorExterno
            xxFrm.xxMonitorExterno = vIsMonitorExterno
            xxFrm.Label1.Text = ""
            xxFrm.Label2.Text = ""
            xxFrm.Show()
        End If
        If vIsPortaSerialBalanca50KG = 1 Then
            AprePortaComBalanca50KG()
            ' The 50 kg scale timer starts only after its port has been opened.
            TimerBalanca50KG.Enabled = True
        End If
        ' The barcode reader mirrors the scale logic: serial first, otherwise network. A network
        ' failure shows its message in the barcode status label.
        If vIsPortaSerialBarcode = 1 Then
            AprePortaComBarcode()
        Else
            If vIsIPBarcode = 1 Then
                Try
                    ConectarLeitorRejeito()
                Catch ex As Exception
                    LblStatusSerialBarcode.Text = ex.Message
                End Try
            End If
        End If

        ' Loading starts with a default user at level 0, set before the lists are loaded.
        vUtente = "Sistema"
        vNivel = 0
        LblUser.Text = vUtente
        CarregaOrdemProd()
        CarregaEtiquetas()
        CarregaProdutos()

        ' The big bag timer keeps its designer interval unless a positive time is configured,
        ' since a Windows Forms timer rejects an interval below 1.
        If vTempoBigBag > 0 Then TimerBigBag.Interval = vTempoBigBag
        ' Shows the assembly version number from the application info.
        LblVersao.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        xLoad = False

        ' Enabled only after xLoad is cleared; its ticks are raised on the UI thread after this
        ' handler returns, when loading has finished.
        TimerStartProd.Enabled = True

        'Leitura da CPU para S7-1200
        If ModuloSupervisorio.isCLPS71200 = 1 Then
            ' Only the connection state is logged here, because the attempt itself happened before
            ' GetConfiguracao. PLCLeitura is not checked.
            If PLCEscrita.IsConnected Then
                LblError.Text = "S71200 Conectado"
                o.Logging(LogNivel.DEBUG, "CLP SIEMENS S71200 conectado", "")
            Else
                o.Logging(LogNivel.DEBUG, "CLP SIEMENS S71200 não conectado", "")
            End If
        End If

    End Sub


End Class
