Imports System.Net
Imports System.Net.Sockets
Imports ZenveVan

''' <summary>
''' Outputs, PLC, scale UDP, Mecalux export and the UDP listener, run through station 61
''' (order, product and layout 61, printer 61 on a TcpListener), and the rules of ModuloSupervisorio they rest on.
''' </summary>
Public Class SaidasTests
    ''' <summary>
    ''' A file next to the test binaries, named after the PLC address. Tests write DB10 bits into
    ''' it, and Memoria reads back the M bits the station sets.
    ''' </summary>
    Private Shared ReadOnly PLC As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PLC_127.0.0.1.txt")

    ''' <summary>
    ''' Takes key and value pairs. PastaExportacao and XMLPalletInCompleto go to section Mecalux,
    ''' every other key to Conexoes. An odd count fails on kv(i + 1).
    ''' </summary>
    Private Shared Sub Conf(ParamArray kv() As String)
        For i = 0 To kv.Length - 1 Step 2
            BancoDeTeste.Conf(kv(i), kv(i + 1), If(kv(i) = "PastaExportacao" OrElse kv(i) = "XMLPalletInCompleto", "Mecalux", "Conexoes"))
        Next
    End Sub

    ' Seeds station 61 and shows its FrmMain; ajustes override the base settings.
    Private Shared Function Estacao(trigger As String, impressora As TcpListener, ParamArray ajustes() As String) As FrmMain
        ' Base settings for station 61: S7 PLC on, 50 ms pulses, automatic production, and no UDP
        ' scale, Mecalux label, extra scale or print signal.
        Conf("CLPS71200", "1", "IpCLP", "127.0.0.1", "TempoPulsoCLP", "50", "ProducaoAuto_61", "1", "IsBalancaUDP_61", "0",
             "IsEnviarDadosBalancaUDP_61", "0", "CriarEtiquetaMecalux", "0", "BufferOnStart", "0", "ISBalancaExtra_61", "0", "IsSinalImpressao_61", "0")
        ' Applied after the base, so a key repeated in ajustes wins.
        Conf(ajustes)
        vIsPortaSerialPlaca = 2 : vIsConvertZPL = 0 : vSerialNumerico = 0 : vIsPrinterManual = 0 : apenasImpressao = False
        ' All inputs are cleared, then input 1 is set on.
        Array.Clear(xEntradas, 0, xEntradas.Length)
        xEntradas(1) = True
        ' With no printer listener, port 9 is stored.
        Dim porta = If(impressora Is Nothing, 9, CType(impressora.LocalEndpoint, IPEndPoint).Port)
        ' Only rows with id 61 are deleted, so other stations' data stays. SaidaRejeito 2 and
        ' TempoRejeito 300 set the reject output that RejeitoPulsaSaidaEBitM201 watches.
        Sql("delete from OpcoesForm where idOpcoesForm=61", "delete from printers where idPrinter=61", "delete from balancas where idBalanca=61",
            "delete from etiquetas where idEtiquetas=61", "delete from Produtos where idProduto=61", "delete from OrdemProd where idOrdemProd=61",
            "delete from Producao where IdOrdemProd=61",
            "insert into OpcoesForm (idOpcoesForm,Texto,Terminal,IdLinhaProd,IdPrinter1,IdBalanca,SaidaRejeito,TempoRejeito,SinalTrigger) values (61,'L61','T61',61,61,61,2,300,'" & trigger & "')",
            "insert into printers (idPrinter,TipoPrinter,IP,Porta) values (61,'Rede','127.0.0.1'," & porta & ")",
            "insert into balancas (idBalanca,tipoSocket,TipoCom,TipoBalanca,IP,Porta) values (61,'Server','Rede','Dinamica','127.0.0.1',9)",
            "insert into etiquetas (idEtiquetas,nome,TipoEtiqueta,CodZPL) values (61,'E61',0,'^XA^FDL61^FS^XZ')",
            "insert into Produtos (idProduto,Codigo,Descricao,Descricao3,idEtiquetas,FormatoBalanca) values (61,'P61','Prod 61','Prod 61',61,'FMT;P61')",
            "insert into OrdemProd (idOrdemProd,NumeroOP,Lote,DataOP,IdProduto,IdLinhaProd,IdEtiquetas,QtPrevista) values (61,'OP61','L61',now(),61,61,61,10)")
        ' Tag 61 selects the row and settings; the form is shown but not started.
        Dim f As New FrmMain With {.Tag = 61}
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' Calls BtStart_Click directly, with level 5.
    ''' </summary>
    Private Shared Sub Inicia(f As FrmMain)
        f.CbOrdemProd.SelectedIndex = 1
        vNivel = 5
        Chama(f, "BtStart_Click", Nothing, Nothing)
        Assert.Equal("Stop", f.BtStart.Text)
    End Sub

    ' Starts the line, then raises the print sensor bit DB10.DBX0.0 that the station's S7 timer reads.
    Private Shared Sub IniciaESensor(f As FrmMain)
        Inicia(f)
        IO.File.WriteAllText(PLC, "DB10.DBX0.0=1")
        Chama(f, "timerS71200_Tick", Nothing, Nothing)
        Chama(f, "timerS71200_Tick", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Stops with level 5 when running, then closes.
    ''' </summary>
    Private Shared Sub Fecha(f As FrmMain)
        vNivel = 5
        If f.BtStart.Text = "Stop" Then Chama(f, "BtStart_Click", Nothing, Nothing)
        f.Close()
    End Sub

    ' What one connection to the printer brought ("" when none came).
    Private Shared Function Impresso(l As TcpListener) As String
        ' Waits for a pending connection; if none comes, nothing was printed.
        If Not Espera(Function() l.Pending) Then Return ""
        ' One connection is one print job; ReadToEnd returns when the station closes it.
        Using c = l.AcceptTcpClient(), r As New IO.StreamReader(c.GetStream)
            Return r.ReadToEnd
        End Using
    End Function

    Private Shared Function Impressora() As TcpListener
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Return l
    End Function

    Private Shared Function Memoria() As String
        Return If(IO.File.Exists(PLC), IO.File.ReadAllText(PLC), "")
    End Function

    <Fact>
    Public Sub AcionarEApagarSaidaPeloPainel()
        Dim f = Estacao("", Nothing)
        Try
            f.NumericUpDown1.Value = 3
            Chama(f, "Button1_Click", Nothing, Nothing)
            Assert.True(xSaidas(3))
            Assert.Equal(Color.DarkOrange, f.Bt3.BackColor)
            Using i As New FrmIngresso
                ' Output 3 on is bit 2 of the first byte, 1 << 2 = 4; the second byte is 0.
                Assert.Equal(New Byte() {4, 0}, CType(Chama(i, "GetBytesPortas"), Byte()))
            End Using
            Chama(f, "Button2_Click", Nothing, Nothing)
            Assert.False(xSaidas(3))
        Finally
            Fecha(f)
        End Try
    End Sub

    <Fact>
    Public Sub RejeitoPulsaSaidaEBitM201()
        ' The file is deleted so that Memoria sees only what this test writes.
        IO.File.Delete(PLC)
        ' A 300 ms pulse leaves time to see output 2 and M20.1 both on, then both off.
        Dim f = Estacao("", Nothing, "TempoPulsoCLP", "300")
        Try
            f.BackRejeito.RunWorkerAsync()
            Assert.True(Espera(Function() xSaidas(2)))
            Assert.True(Espera(Function() Memoria.Contains("M20.1=1")))
            Assert.True(Espera(Function() Not xSaidas(2) AndAlso Memoria.Contains("M20.1=0")))
        Finally
            Fecha(f)
        End Try
    End Sub

    <Fact>
    Public Sub BitDB10DoCLPImprimePulsaSaidaCEDepoisReimprime()
        IO.File.Delete(PLC)
        Dim p = Impressora()
        ' The trigger waits for the PLC, the print signal is on, and output 3 pulses for 1000 ms
        ' after each print, with no delay.
        Dim f = Estacao("Entrada CLP", p, "IsSinalImpressao_61", "1", "AtrasoSaida03_61", "0", "TempoSaida03_61", "1000")
        Try
            IniciaESensor(f)
            Assert.Equal("^XA^FDL61^FS^XZ", Impresso(p))
            Assert.True(Espera(Function() xSaidas(3)))
            Assert.True(Espera(Function() Not xSaidas(3)))
            ' The bit falls to 0 and rises again. This second rise prints the same label again,
            ' and Producao still holds one row for order 61.
            IO.File.WriteAllText(PLC, "DB10.DBX0.0=0")
            Chama(f, "timerS71200_Tick", Nothing, Nothing)
            IO.File.WriteAllText(PLC, "DB10.DBX0.0=1")
            Chama(f, "timerS71200_Tick", Nothing, Nothing)
            Assert.Equal("^XA^FDL61^FS^XZ", Impresso(p))
            Assert.Equal(1, CInt(Valor("select count(*) from Producao where IdOrdemProd=61")))
        Finally
            Fecha(f)
            p.Stop()
        End Try
    End Sub

    ' Modbus TCP peer: function 1 answers the coils, function 5 sets one and is echoed.
    Private coils(3) As Boolean
    ''' <summary>
    ''' Filled from pool threads and read by the test thread, hence a concurrent queue. Each entry
    ''' is "address=value" for a function 5 write.
    ''' </summary>
    Private escritas As New Concurrent.ConcurrentQueue(Of String)

    ' Each connection has its own thread: Stop aborts the station's Modbus loop, which can leave one open.
    Private Sub PeerModbus(l As TcpListener)
        ' Loops until Stop on the listener makes AcceptTcpClient throw.
        Try
            Do
                Dim c = l.AcceptTcpClient()
                Threading.ThreadPool.QueueUserWorkItem(Sub() AtendeModbus(c))
            Loop
        Catch
        End Try
    End Sub

    Private Sub AtendeModbus(c As TcpClient)
        Try
            Using s = c.GetStream()
                Dim q(11) As Byte
                ' Reads 12-byte requests: the 7-byte MBAP header, then function, address, and
                ' value or count. The loop ends when a read returns anything other than 12, as
                ' when the station closes the stream.
                While s.Read(q, 0, 12) = 12
                    ' The address comes from bytes 8 and 9, high byte first: bytes 0 and 3 give
                    ' coil 3.
                    Dim a = q(8) * 256 + q(9)
                    If q(7) = 5 Then
                        ' A coil is on only when the value's high byte is FF.
                        coils(a) = q(10) = &HFF
                        escritas.Enqueue(a & "=" & coils(a))
                        s.Write(q, 0, 12)
                    Else
                        Dim b = 0
                        ' Read coils: bit i of the one data byte is coil a + i, for q(11) coils.
                        For i = 0 To q(11) - 1
                            If coils(a + i) Then b = b Or 1 << i
                        Next
                        ' The reply keeps the transaction id and unit, with length 4, function 1
                        ' and one data byte.
                        s.Write({q(0), q(1), 0, 0, 0, 4, q(6), 1, 1, CByte(b)}, 0, 10)
                    End If
                End While
            End Using
        Catch
        End Try
    End Sub

    <Fact>
    Public Sub SerialIlegivelImprimeErroDeComunicacao()
        IO.File.Delete(PLC)
        Dim p = Impressora()
        Dim f = Estacao("Entrada CLP", p, "ZPLForaPeso", "^XA^FD@forapeso@^FS^XZ")
        Try
            ' A serial of today followed by "61ABCDE", a row the next-serial logic cannot
            ' continue.
            Sql("insert into Producao (DataHora,Etiqueta,IdOrdemProd) values (now(),'" & Format(Now, "yyMMdd") & "61ABCDE',61)")
            IniciaESensor(f)
            ' ERRO DE COMUNICACAO COM SERVIDOR is printed through ZPLForaPeso, and no unit is
            ' added.
            Assert.Equal("^XA^FDERRO DE COMUNICACAO COM SERVIDOR^FS^XZ", Impresso(p))
            Assert.Equal(1, CInt(Valor("select count(*) from Producao where IdOrdemProd=61")))
        Finally
            Fecha(f)
            p.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub LimparFilaZeraOGridEPulsaM203()
        IO.File.Delete(PLC)
        Dim f = Estacao("", Nothing)
        Try
            f.dgFIFOPeso.Rows.Add("1,25", "1,25")
            Chama(f, "btnLimparFila_Click", Nothing, Nothing)
            ' The new-row placeholder is excluded, since the grid may still show it.
            Assert.Equal(0, f.dgFIFOPeso.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
            Assert.Contains("M20.3=0", Memoria)
        Finally
            Fecha(f)
        End Try
    End Sub

    <Fact>
    Public Sub AplicadorPulsaSaidaDNaDescidaEGuardaOsTempos()
        ' TipoSaidaAplicador 0, with output 4 held for 1000 ms and no delay.
        Dim f = Estacao("", Nothing, "TipoSaidaAplicador_61", "0", "AtrasoSaida04_61", "0", "TempoSaida04_61", "1000")
        Try
            ' With BtRejeito checked, input 2 rises and then falls; output 4 pulses on the fall.
            f.BtRejeito.Checked = True
            f.Ck02.Checked = True
            f.Ck02.Checked = False
            Assert.True(Espera(Function() xSaidas(4)))
            Assert.True(Espera(Function() Not xSaidas(4)))
            ' Button8 saves 700 under TempoSaida04_61 in section Conexoes.
            f.NumTempoS4.Value = 700
            Chama(f, "Button8_Click", Nothing, Nothing)
            Assert.Equal("700", LeggeStr("Conexoes", "TempoSaida04_61").ToString)
        Finally
            Fecha(f)
        End Try
    End Sub

    <Fact>
    Public Sub ConsoleDaImpressoraMostraRespostaEEnviaZPL()
        Dim p = Impressora()
        Dim f = Estacao("", p)
        Try
            f.txtIP.Text = "127.0.0.1"
            f.TextBox2.Text = CType(p.LocalEndpoint, IPEndPoint).Port.ToString
            Chama(f, "btnConnect_Click", Nothing, Nothing)
            Assert.Equal("Desconectar", f.btnConnect.Text)
            Using c = p.AcceptTcpClient()
                c.GetStream.Write(Text.Encoding.ASCII.GetBytes("PRONTO"), 0, 6)
                Assert.True(Espera(Function() f.TxtDisplay3.Text.Contains("PRONTO")), f.TxtDisplay3.Text)
                f.TxtInput3.Text = "^XA^FDteste^FS^XZ"
                ' Button4 sends the typed ZPL. Impresso accepts a new connection, so the ZPL
                ' arrives on one of its own, apart from the console's.
                Chama(f, "Button4_Click", Nothing, Nothing)
                Assert.Equal("^XA^FDteste^FS^XZ", Impresso(p))
            End Using
            Chama(f, "btnConnect_Click", Nothing, Nothing)
            Assert.Equal("Conectar", f.btnConnect.Text)
        Finally
            Fecha(f)
            p.Stop()
        End Try
    End Sub

    ' The printer closing the console's connection ends its reader thread.
    <Fact>
    Public Sub ConsoleDaImpressoraParaQuandoElaFecha()
        Dim p = Impressora()
        Dim f = Estacao("", p)
        Try
            f.txtIP.Text = "127.0.0.1"
            f.TextBox2.Text = CType(p.LocalEndpoint, IPEndPoint).Port.ToString
            Chama(f, "btnConnect_Click", Nothing, Nothing)
            Dim t = CType(Campo(f, "telnetThread3"), Threading.Thread)
            ' The first accepted connection is the console's; closing it at once must end the
            ' reader thread.
            p.AcceptTcpClient().Close()
            Assert.True(Espera(Function() Not t.IsAlive))
            Chama(f, "btnConnect_Click", Nothing, Nothing)
        Finally
            Fecha(f)
            p.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SensoresDasLinhasNoModbusImprimemEPulsamReset()
        Dim p = Impressora()
        Dim m As New TcpListener(IPAddress.Loopback, 0)
        m.Start()
        Dim t As New Threading.Thread(Sub() PeerModbus(m)) With {.IsBackground = True}
        t.Start()
        ' CLPS71200 0 and PortaCLP point the station at the Modbus peer instead of the S7 file.
        Dim f = Estacao("Manual", p, "CLPS71200", "0", "PortaCLP", CType(m.LocalEndpoint, IPEndPoint).Port.ToString)
        Try
            ' The Entradas/Saídas tab shown, and input 3 while stopped turns the cross-thread checks on.
            f.TabControl1.SelectedTab = f.TabPage3
            f.Ck03.Checked = True
            For linha = 0 To 1
                f.ComboBoxLinha.SelectedIndex = linha
                Inicia(f)
                For n = 1 To 2
                    ' pulsos is the write count once a reset has gone on and off. Waiting for more
                    ' than pulsos − 2 catches the first of those writes.
                    Dim pulsos = escritas.Count + 2
                    coils(2 * linha) = True
                    Assert.True(Espera(Function() escritas.Count > pulsos - 2))
                    coils(2 * linha) = False
                    Assert.Equal("^XA^FDL61^FS^XZ", Impresso(p))
                    Assert.True(Espera(Function() escritas.Count = pulsos))
                Next
                Chama(f, "BtStart_Click", Nothing, Nothing)
            Next
            Assert.Equal("1=True 1=False 1=True 1=False 3=True 3=False 3=True 3=False", String.Join(" ", escritas))
        Finally
            Fecha(f)
            m.Stop()
            p.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub FormatoDoProdutoVaiPorUDPParaABalanca()
        Using u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            ' A 5 s timeout makes Receive fail rather than hang.
            u.Client.ReceiveTimeout = 5000
            Dim f = Estacao("", Nothing, "IsEnviarDadosBalancaUDP_61", "1", "PortaEnvioParaBalancaUDP_61", CType(u.Client.LocalEndPoint, IPEndPoint).Port.ToString)
            Try
                ' Selecting order 61 sends FormatoBalanca "FMT;P61" followed by two CRs.
                f.CbOrdemProd.SelectedIndex = 1
                Assert.Equal("FMT;P61" & vbCr & vbCr, Text.Encoding.ASCII.GetString(u.Receive(Nothing)))
            Finally
                Fecha(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MecaluxGravaXMLRegistraEImprimeEtiqueta()
        Dim pasta = IO.Path.Combine(IO.Path.GetTempPath, "zv_mecalux_61")
        ' The folder is emptied, so GetFiles finds only this test's file.
        If IO.Directory.Exists(pasta) Then IO.Directory.Delete(pasta, True)
        IO.Directory.CreateDirectory(pasta)
        Dim p = Impressora()
        Dim f = Estacao("", p, "PastaExportacao", pasta, "ZPLEtiquetaPallet", "^XA^FD999999999999999999|@barcode@|@produto@^FS^XZ",
                        "XMLPalletInCompleto", "<ASN s=""@serial@"" c=""@codigo@"" q=""@quant@"" u=""@um@"" l=""@lote@"" d=""@data@"" t=""@status@""/>")
        Try
            Sql("insert into Producao (idProducao,Etiqueta,IdOrdemProd,idProduto,LoteProd,VencProd,xCodigo) values (6100,'RG61',61,61,'L9','2027-01-31','C61')")
            ' Unit 6100 with quantity 1 and status BIN, which appear in the XML as q "01" and t
            ' "BIN".
            Chama(f, "CarregaDadosParaMecalux", 6100L, 1, "BIN")
            Dim c = Banco()
            ' The serial is the newest idMecaLux, padded to 18 digits.
            Dim serial = Format(CLng(c.Execute("select max(idMecaLux) from mecalux").Fields(0).Value), "000000000000000000")
            Dim xml = "<ASN s=""" & serial & """ c=""C61"" q=""01"" u=""CX"" l=""L9"" d=""2027-01-31T00:00:00Z"" t=""BIN""/>"
            Assert.Equal(xml, IO.File.ReadAllText(IO.Directory.GetFiles(pasta, "ASN01*000.xml").Single))
            Assert.Equal(xml, c.Execute("select CodXML from MecaluxXML where idMecaLux=" & CLng(serial)).Fields(0).Value)
            Assert.Equal(1, CInt(c.Execute("select vistomecalux from Producao where idProducao=6100").Fields(0).Value))
            c.Close()
            ' The eighteen nines become the serial, @barcode@ becomes RG61, and @produto@ becomes
            ' the code and description.
            Assert.Equal("^XA^FD" & serial & "|RG61|P61 - Prod 61^FS^XZ", Impresso(p))
        Finally
            Fecha(f)
            p.Stop()
        End Try
    End Sub

    ' Each unit gets its own label, also right after another; an ASN file that cannot be written is shown, and the label keeps its serial.
    <Fact>
    Public Sub MecaluxEtiquetaCadaUnidadeEMostraFalhaDoArquivo()
        ' CreateDirectory also returns a folder that already exists, so reruns do not fail.
        Dim pasta = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, "zv_mecalux_62")).FullName
        Dim p = Impressora()
        Dim f = Estacao("", p, "PastaExportacao", pasta, "ZPLEtiquetaPallet", "^XA^FD999999999999999999^FS^XZ", "XMLPalletInCompleto", "<ASN/>")
        Try
            Sql("insert into Producao (idProducao,Etiqueta,IdOrdemProd) values (6101,'RG611',61),(6102,'RG612',61),(6103,'RG613',61)")
            Dim serial = Function() Format(CLng(Valor("select max(idMecaLux) from mecalux")), "000000000000000000")
            Dim etiquetas As New List(Of String)
            For Each id In {6101L, 6102L, 6103L}
                ' For 6103 the folder is changed to a missing subfolder so the file write fails.
                ' LblError is cleared first.
                If id = 6103 Then vPastaMecalux = pasta & "\nada" : f.LblError.Text = ""
                Chama(f, "CarregaDadosParaMecalux", id, 1, "BIN")
                ' Each unit's expected label takes the newest serial right after its call.
                etiquetas.Add("^XA^FD" & serial() & "^FS^XZ")
            Next
            Assert.NotEqual("", f.LblError.Text)
            ' The serials grow and all have 18 digits, so the expected list is already in order;
            ' the received labels are sorted before comparing.
            Assert.Equal(etiquetas, etiquetas.Select(Function(e) Impresso(p)).OrderBy(Function(e) e))
        Finally
            Fecha(f)
            p.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub UDPListenerImprimeODatagrama()
        ' Console output is captured to read what UDPListener prints, and restored in Finally.
        Dim saida As New IO.StringWriter, antes = Console.Out
        Console.SetOut(saida)
        Try
            Dim t As New Threading.Thread(Sub() UDPListener.Main()) With {.IsBackground = True}
            t.Start()
            ' Waits for the Waiting line before sending, so the datagram is not sent too early.
            Espera(Function() saida.ToString.Contains("Waiting"))
            Using u As New UdpClient
                ' Port 11000 is fixed; it is the port UDPListener.Main is expected to listen on.
                u.Send({104, 105}, 2, "127.0.0.1", 11000)
            End Using
            Assert.True(Espera(Function() saida.ToString.Contains("from 127.0.0.1:")))
            Assert.True(Espera(Function() saida.ToString.Contains("hi")))
        Finally
            Console.SetOut(antes)
        End Try
    End Sub

    <Fact>
    Public Sub RegrasDeTextoESaidas()
        ' Weights 3 and 1 alternate from the rightmost digit. For 400638133393 the weighted sum is
        ' 89, and 90 − 89 gives 1.
        Assert.Equal("1", GetDigitoVerificadorGS1("400638133393"))
        Assert.Equal("2", GetDigitoVerificadorGS1("03600029145"))
        Assert.Equal("0", GetDigitoVerificadorGS1("00614141123456789"))
        ' A single quote is doubled; DBNull gives "".
        Assert.Equal("d''Avila", DoubleApice("d'Avila"))
        Assert.Equal("", DoubleApice(DBNull.Value))
        Assert.Equal(2, TransformaSaida("B"))
        Assert.Equal(16, TransformaSaida("p"))
        ' Returns the text between the start marker and the end marker, or "" when either is
        ' missing.
        Assert.Equal("3+4", GetEntrePalavras("x{SUM_3+4}y", "{SUM_", "}"))
        Assert.Equal("", GetEntrePalavras("x{SUM_3+4", "{SUM_", "}"))
        Assert.Equal("", GetEntrePalavras("x3+4}", "{SUM_", "}"))
    End Sub

    <Fact>
    Public Sub SeriaisSeguemOMaiorExistenteDoSeuPrefixo()
        Dim d As New Date(2031, 3, 7)
        Sql("delete from Producao where Etiqueta like '3103076%' or Etiqueta like '20310307%' or Etiqueta like '98765432%'",
            "delete from ProducaoArc where Etiqueta like '3103076%'", "delete from Pallet where RGPallet like '31%' or RGPallet like '20310307%'",
            "insert into Producao (Etiqueta) values ('3103076100041'),('3103076299999'),('2031030700010000009'),('987654320')",
            "insert into ProducaoArc (Etiqueta) values ('3103076100057')",
            "insert into Pallet (RGPallet) values ('310660041'),('310307000009'),('2031030700610000004')")
        ' Station 61 gets one above the highest serial in Producao and ProducaoArc together:
        ' 3103076100057 in the archive beats 3103076100041, giving ...100058. 3103076299999
        ' belongs to another station and is ignored.
        Assert.Equal("3103076100058", GetProgressivo12(d, 61))
        ' Station 63 has no serials yet, so it starts at 00001.
        Assert.Equal("3103076300001", GetProgressivo12(d, 63))
        Assert.Equal("2031030700010000010", GetProgressivo(d, 1))
        Assert.Equal("987654321", GetProgressivo09(61, 61))
        ' Each pallet form continues from the highest RGPallet of its own pattern: 310660041 gives
        ' 310660042.
        Assert.Equal("310660042", GetProgressivoPallet_09(d))
        Assert.Equal("310307000010", GetProgressivoPallet_12(d))
        Assert.Equal("2031030700610000005", GetProgressivoPallet(d, 61))
    End Sub

    <Fact>
    Public Sub EtiquetaGravadaEmBinarioVoltaIgual()
        Dim zpl = "^XA^FH^FDPão ~ 10,5kg^FS^XZ"
        ' Layout 62 is stored in binary form with a " " separator; the text includes a non-ASCII
        ' letter and '~'.
        Sql("delete from etiquetas where idEtiquetas=62", "insert into etiquetas (idEtiquetas,nome,CodZPL) values (62,'B62','" & Conversor.StringToBinary(zpl, " ") & "')")
        ' vIsConvertZPL 1 makes CarregaCodZPL convert the stored layout back to text.
        vIsConvertZPL = 1
        Using f As New FrmMain
            Chama(f, "CarregaCodZPL", 62L)
            Assert.Equal(zpl, Campo(f, "xyCodigoZPL").ToString)
        End Using
        vIsConvertZPL = 0
    End Sub

    <Fact>
    Public Sub MensagemDaBalancaSoSaiCompletaNoCR()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Using t As New TcpClient("127.0.0.1", CType(l.LocalEndpoint, IPEndPoint).Port)
            Dim c As New ConnectedClient(t), avisos = 0
            AddHandler c.PropertyChanged, Sub() avisos += 1
            ' Only the first 6 bytes are taken, so "XX" is ignored. With no CR yet, Text stays "".
            c.AppendData(Text.Encoding.ASCII.GetBytes("12,5kgXX"), 6)
            Assert.Equal("", c.Text)
            ' One byte, a CR, completes the message: Text becomes "12,5kg" plus CR,
            ' PropertyChanged is raised once, and Received is empty.
            c.AppendData({13, 0}, 1)
            Assert.Equal("12,5kg" & vbCr, c.Text)
            Assert.Equal(1, avisos)
            Assert.Empty(c.Received)
        End Using
        l.Stop()
    End Sub
End Class
