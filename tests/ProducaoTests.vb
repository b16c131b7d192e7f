Imports ZenveVan
Imports System.Net
Imports System.Net.Sockets

' Production on station 7: devices played on 127.0.0.1, the operator's steps through the form.
Public Class ProducaoTests
    Private imp As Impressora

    ' Station 7 on line 1, printer 1 = imp, scale 1 on 127.0.0.1:portaBal (none when 0), order 5 of product 1
    ' (1 to 2 kg) with layout 3: a serial and a weight field.
    Private Sub Estacao(trigger As String, Optional portaBal As Integer = 0, Optional tipoBal As String = "Dinamica", Optional controlaPeso As Integer = 0, Optional udp As Integer = 0)
        ' A new Impressora per station gives each test a fresh port and an empty Recebido, so
        ' label counts start at zero.
        imp = New Impressora
        vIsConvertZPL = 0 : vTolPesoVar = 0.5 ' FrmIngresso_Load (InicioTests) leaves others
        ' Every table the station reads is emptied first, so order 5, product 1 and layout 3 are
        ' the only rows. IdBalanca is 1 only when portaBal is above 0; with the default 0 the
        ' balancas row is still written, but the station points at no scale. QtPrevista 2 with
        ' tolerances of 1 to 2 kg means 2500 g is out of range and two good units finish the
        ' order.
        Sql("delete from OpcoesForm", "delete from printers", "delete from balancas", "delete from OrdemProd", "delete from Produtos", "delete from etiquetas", "delete from etiquetasMov",
            "delete from Producao", "delete from producaotempzpl", "delete from Estoque", "delete from Logs", "delete from startproducao", "delete from usuarios",
            "insert into OpcoesForm (idOpcoesForm,Texto,IdLinhaProd,IdPrinter1,IdBalanca,IsControlaPeso,DivisorBalanca50KG,SinalTrigger) values (7,'Linha 1',1,1," & If(portaBal > 0, 1, 0) & "," & controlaPeso & ",1000,'" & trigger & "')",
            "insert into printers (idPrinter,TipoPrinter,IP,Porta) values (1,'Rede','127.0.0.1'," & imp.Porta & ")",
            "insert into balancas (idBalanca,tipoSocket,TipoCom,TipoBalanca,IP,Porta,pesagem) values (1,'Server','Rede','" & tipoBal & "','127.0.0.1'," & portaBal & ",'Gramas')",
            "insert into etiquetas (idEtiquetas,nome,TipoEtiqueta,CodZPL) values (3,'Caixa',0,'^XA^FD@serial@^FS^FD@peso@^FS^XZ')",
            "insert into etiquetasMov (idEtiquetas,campo,campoTipo,formato,origem,campoInterno,campoZPL) values (3,'Serial','String','','producao','rgproduto','@serial@'),(3,'Peso','String','','balanca','pesoformatado','@peso@')",
            "insert into Produtos (idProduto,Descricao,Descricao3,idEtiquetas,PesoTolMin,PesoTolMax) values (1,'Arroz','Arroz',3,1,2)",
            "insert into OrdemProd (idOrdemProd,NumeroOP,DataOP,IdProduto,IdLinhaProd,IdEtiquetas,QtPrevista) values (5,'OP5',now(),1,1,3,2)")
        ' The per-station keys carry the suffix _7 to match idOpcoesForm 7. udp switches the scale
        ' between TCP and UDP. ZPLForaPeso is the label printed for an out-of-range weight, with
        ' @forapeso@ replaced by the reason and the weight.
        Conf("ProducaoAuto_7", 1) : Conf("IsEstocar_7", 1) : Conf("IsPaletizar_7", 0) : Conf("IsBalancaUDP_7", udp)
        Conf("IsBotaoProducao_7", 0) : Conf("ISBalancaExtra_7", 0) : Conf("CLPS71200", 1) : Conf("ZPLForaPeso", "^XA^FD@forapeso@^FS^XZ")
    End Sub

    ' Shows the station; logged in at level 4 (as GetStartProducao sets it), order 5 selected and started when inicia.
    Private Shared Function Abre(Optional inicia As Boolean = True) As FrmMain
        ' Tag 7 ties the form to the OpcoesForm row and to the _7 settings that Estacao seeds.
        Dim f As New FrmMain With {.Tag = 7}
        f.Show()
        If Not inicia Then Return f
        ' Level 4 and a user are set before the click, the same values the queue test shows the
        ' station takes when it starts from startproducao.
        vNivel = 4 : vUtente = "ana"
        ' Index 1 is order 5, the only order Estacao seeds. EtiquetaQueFalhaNaoReenviaAAnterior
        ' moves through index 0 and back to reload it.
        f.CbOrdemProd.SelectedIndex = 1
        f.BtStart.PerformClick()
        ' The button text is the only sign the start went through: "Stop" while running, "Start"
        ' while stopped.
        Assert.Equal("Stop", f.BtStart.Text)
        Return f
    End Function

    Private Sub Fecha(f As FrmMain)
        ' Leaving with level 0 is refused with a message and the form stays open, so the level is
        ' raised before stopping and closing.
        vNivel = 4
        ' Stopping first releases the order's semaforo and writes the ProducaoF log entry that the
        ' first test checks after Fecha.
        If f.BtStart.Text = "Stop" Then f.BtStart.PerformClick()
        f.Close()
        f.Dispose()
        ' Stopping the listener makes the pending AcceptTcpClient throw, which ends the printer
        ' thread through its empty Catch.
        imp.Para()
    End Sub

    ' A network printer: the bytes of every connection are added to Recebido.
    Private Class Impressora
        Public ReadOnly Porta As Integer
        Public Recebido As String = ""
        ''' <summary>
        ''' Port 0 lets the system pick a free port, which is read back into Porta once the listener
        ''' has started.
        ''' </summary>
        Private ReadOnly l As New TcpListener(IPAddress.Loopback, 0)
        Sub New()
            l.Start()
            Porta = CType(l.LocalEndpoint, IPEndPoint).Port
            ' A background thread, so a listener still waiting never keeps the test process alive.
            Dim t As New Threading.Thread(Sub()
                                              Try
                                                  While True
                                                      ' ReadToEnd returns only when the station closes its
                                                      ' connection, so a label reaches Recebido only after
                                                      ' that; tests therefore poll with Espera instead of
                                                      ' reading once.
                                                      Using c = l.AcceptTcpClient(), r As New IO.StreamReader(c.GetStream, Text.Encoding.ASCII)
                                                          Dim s = r.ReadToEnd
                                                          ' The lock serialises appends made by this thread;
                                                          ' test threads only read the string.
                                                          SyncLock Me
                                                              Recebido &= s
                                                          End SyncLock
                                                      End Using
                                                  End While
                                              Catch
                                              End Try
                                          End Sub) With {.IsBackground = True}
            t.Start()
        End Sub
        ''' <summary>
        ''' Counts labels by their ^XZ terminators. Removing every "^XZ" shortens the text by 3 per
        ''' label, so "^XA^FD1^FS^XZ^XA^FD2^FS^XZ" of length 26 becomes 20, giving (26 − 20) \ 3 =
        ''' 2.
        ''' </summary>
        Function Etiquetas() As Integer
            Return (Recebido.Length - Recebido.Replace("^XZ", "").Length) \ 3
        End Function
        Sub Para()
            l.Stop()
        End Sub
    End Class

    ''' <summary>
    ''' A fake scale or reader on a free loopback port. The station connects to it as a client, and
    ''' the test takes the station's socket with AcceptSocket.
    ''' </summary>
    Private Shared Function Escuta() As TcpListener
        Escuta = New TcpListener(IPAddress.Loopback, 0)
        Escuta.Start()
    End Function

    ''' <summary>
    ''' Sends ASCII text with no framing; each test adds the terminator its scale type expects:
    ''' CRLF, CR, or STX/ETX.
    ''' </summary>
    Private Shared Sub Envia(s As Socket, texto As String)
        s.Send(Text.Encoding.ASCII.GetBytes(texto))
    End Sub

    ''' <summary>
    ''' Reads the port the system assigned, for the balancas and Leitores rows.
    ''' </summary>
    Private Shared Function Porta(l As TcpListener) As Integer
        Return CType(l.LocalEndpoint, IPEndPoint).Port
    End Function

    <Fact>
    Public Sub BalancaTcpRejeitaForaDoPesoEProduzComEtiqueta()
        Dim bal = Escuta()
        ' controlaPeso 1 turns the tolerance check on, so the 2500 g reading below is refused.
        Estacao("Balanca", Porta(bal), controlaPeso:=1)
        Dim f = Abre()
        Try
            ' While running, the order's semaforo holds the station id 7; after Fecha it returns
            ' to 0, which is checked at the end.
            Assert.Equal(7, CInt(Valor("select semaforo from OrdemProd where idOrdemProd=5")))
            Using s = bal.AcceptSocket()
                ' 2500 g is 2.5 kg, above PesoTolMax 2. Only the ZPLForaPeso label prints, and no
                ' Producao row is written.
                Envia(s, "  2500 g" & vbCrLf)
                Assert.True(Espera(Function() imp.Etiquetas = 1), imp.Recebido)
                Assert.Equal("^XA^FDPeso acima: " & Format(2.5, "N2") & "^FS^XZ", imp.Recebido)
                Assert.Null(Valor("select Etiqueta from Producao"))
                ' 1250 g is 1.25 kg, within 1 to 2 kg, and produces the real label.
                Envia(s, "  1250 g" & vbCrLf)
                Assert.True(Espera(Function() imp.Etiquetas = 2), imp.Recebido)
            End Using
            ' The scale closing its connection ends the reader thread.
            Assert.True(Espera(Function() Not CType(Campo(f, "telnetThread"), Threading.Thread).IsAlive))
            ' The unit is found by order, by weight in kg and by terminal, which shows the grams
            ' were divided by 1000.
            Dim serial As String = Valor("select Etiqueta from Producao where IdOrdemProd=5 and PesoBalanca=1.25 and idTerminal=7")
            ' The serial is today's date as yyMMdd followed by 0100001, the first serial issued
            ' after Producao was emptied.
            Assert.Equal(Format(Now, "yyMMdd") & "0100001", serial)
            ' @serial@ gets the serial. @peso@ renders 1.25 kg as 01250, the grams padded to five
            ' digits, as 2500 g gives 02500 in the barcode test.
            Dim zpl = "^XA^FD" & serial & "^FS^FD01250^FS^XZ"
            Assert.EndsWith(zpl, imp.Recebido)
            ' The same ZPL is kept in producaotempzpl. The unit is stocked with its weight because
            ' IsEstocar_7 is 1.
            Assert.Equal(zpl, Valor("select CodZPL from producaotempzpl"))
            Assert.Equal(1.25, CDbl(Valor("select Peso from Estoque where Etiqueta='" & serial & "'")))
            Assert.Equal(serial, f.C1F2(1, "dados"))
            Assert.True(CDbl(f.C1F8(f.C1F8.Rows.Count - 1, 0)) > 0)
            ' One of the two planned units is done, and the order status has moved to 2.
            Assert.Equal("1/2", f.LblProdOP.Text)
            Assert.Equal(2, CInt(Valor("select idStatusOP from OrdemProd")))
        Finally
            Fecha(f)
            bal.Stop()
        End Try
        ' After Fecha the order is released, and the log holds exactly one start and one stop, in
        ' that order.
        Assert.Equal(0, CInt(Valor("select semaforo from OrdemProd where idOrdemProd=5")))
        Assert.Equal("ProducaoI ProducaoF", Valor("select group_concat(Evento order by idLogs separator ' ') from Logs where Tipo='LogStart'"))
    End Sub

    <Fact>
    Public Sub BalancaUdpProduz()
        ' Binding a UdpClient to port 0 and then closing it yields a port that was free a moment
        ' ago, for the station to bind as its UDP scale.
        Dim livre As New UdpClient(0)
        Dim p = CType(livre.Client.LocalEndPoint, IPEndPoint).Port
        livre.Close()
        Estacao("Balanca", p, udp:=1)
        Dim f = Abre()
        Try
            Using u As New UdpClient
                For Each q In {"  1500 g", "  1600 g"}
                    ' The 10 bytes are the eight characters of "  1500 g" plus CR and LF.
                    u.Send(Text.Encoding.ASCII.GetBytes(q & vbCrLf), 10, "127.0.0.1", p)
                    ' Trimmed, and with " g" replaced, "  1500 g" becomes "1500^FS^XZ", the tail
                    ' of the label for 1.5 kg. Each datagram is confirmed before the next is sent.
                    Assert.True(Espera(Function() imp.Recebido.Contains(q.Trim.Replace(" g", "^FS^XZ"))), imp.Recebido)
                Next
            End Using
            Assert.Equal("1.5 1.6", Valor("select group_concat(PesoBalanca order by idProducao separator ' ') from Producao"))
        Finally
            ' The station's UDP receiver is closed before Fecha stops and closes the form.
            f.receivingUdpClient.Close()
            Fecha(f)
        End Try
    End Sub

    <Fact>
    Public Sub BalancaIntermitenteProduzUmaVezPorCarga()
        Dim bal = Escuta()
        ' With Sacaria as the scale type, the station produces once per stable load rather than
        ' once per frame.
        Estacao("Balanca", Porta(bal), "Sacaria")
        Dim f = Abre()
        Try
            Using s = bal.AcceptSocket()
                ' Stable ('p') loads of 1250 and 1260 g, an empty pan, a load in motion, then a new stable load.
                For Each q In {"p  001250", "p  001260", "p  000005", "   001400", "p  001300"}
                    ' Each frame is STX, 'A', DLE, the flag and six weight digits, then ETX.
                    Envia(s, Chr(2) & "A" & Chr(16) & q & Chr(3))
                    ' A 300 ms gap between frames; Espera serves only as a delay here, and its
                    ' result is ignored.
                    Dim fim = Now.AddMilliseconds(300)
                    Espera(Function() Now > fim)
                Next
                ' Of the five frames, two produce. 1250 g produces; 1260 g with the load still on
                ' does not; 5 g clears the pan; 1400 g in motion is skipped; 1300 g produces
                ' again. This gives the 1.25 and 1.3 checked below.
                Assert.True(Espera(Function() imp.Etiquetas = 2), imp.Recebido)
            End Using
            Assert.Equal("1.25 1.3", Valor("select group_concat(PesoBalanca order by idProducao separator ' ') from Producao"))
        Finally
            Fecha(f)
            bal.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub BotaoEProducaoManualComPesoDigitado()
        Dim bal = Escuta()
        Estacao("Manual", Porta(bal))
        ' Set after Estacao, which seeds IsBotaoProducao_7 as 0.
        Conf("IsBotaoProducao_7", 1)
        Dim f = Abre()
        ' The 1200 in C1Peso is in grams; the button records it as 1.2 kg.
        f.C1Peso.Value = 1200
        f.BotaoProducao.PerformClick()
        Assert.False(f.BotaoProducao.Enabled)
        ' The timer is armed before BtProducaoManual is clicked so it can act while
        ' FrmProducaoManual is open. On the first tick that finds the dialog visible, it stops
        ' itself, types 1500 and sends Enter through the key handler.
        Dim t As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler t.Tick, Sub()
                               Dim d = Application.OpenForms.OfType(Of FrmProducaoManual).FirstOrDefault
                               If d Is Nothing OrElse Not d.Visible Then Return
                               t.Stop()
                               d.C1Peso.Text = "1500"
                               Chama(d, "C1Peso_KeyPress", d.C1Peso, New KeyPressEventArgs(ChrW(13)))
                           End Sub
        Try
            f.BtProducaoManual.PerformClick()
            Assert.True(Espera(Function() imp.Etiquetas = 3), imp.Recebido)
            ' After the 1.2 from the button, the typed 1500 gives two units of 1.5, with a single
            ' 'Producao Manual' log entry.
            Assert.Equal("1.2 1.5 1.5", Valor("select group_concat(PesoBalanca order by idProducao separator ' ') from Producao"))
            Assert.Equal(1, CInt(Valor("select count(*) from Logs where Tipo='Producao Manual'")))
            ' The manual flow leaves vIsPrinterManual back at 0.
            Assert.Equal(0, vIsPrinterManual)
        Finally
            t.Dispose()
            Fecha(f)
            bal.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' The number of dialogs the FechaAvisos timer has closed; reset each time a timer is made.
    ''' </summary>
    Private avisos As Integer

    ' Plays the operator at each message box over f: closes it and counts it in avisos.
    Private Function FechaAvisos(f As FrmMain) As Timer
        avisos = 0
        ' The timer ticks on the UI thread, so it also closes message boxes opened while a click
        ' handler runs. The caller must dispose it.
        FechaAvisos = New Timer With {.Interval = 50, .Enabled = True}
        AddHandler FechaAvisos.Tick, Sub()
                                         ' ToList takes a copy first, because closing a form
                                         ' changes Application.OpenForms while the loop is
                                         ' running.
                                         For Each d In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot f AndAlso x.Modal).ToList
                                             avisos += 1
                                             d.Close()
                                         Next
                                     End Sub
    End Function

    <Fact>
    Public Sub StartDeOrdemDeOutroTerminalESaidaSemLoginRecusados()
        Estacao("Manual")
        ' Semaforo 9 marks the order as held by terminal 9, not by this station 7.
        Sql("update OrdemProd set semaforo=9")
        Dim f = Abre(False)
        Dim t = FechaAvisos(f)
        Try
            vNivel = 4 : vUtente = "ana"
            f.CbOrdemProd.SelectedIndex = 1
            f.BtStart.PerformClick()
            ' Start is refused with one message: the button stays on Start, and the semaforo keeps
            ' 9.
            Assert.Equal(1, avisos)
            Assert.Equal("Start", f.BtStart.Text)
            Assert.Equal(9, CInt(Valor("select semaforo from OrdemProd")))
            ' With level 0, closing is refused too: a second message appears, and the form stays
            ' visible.
            vNivel = 0
            f.Close()
            Assert.Equal(2, avisos)
            Assert.True(f.Visible)
        Finally
            t.Dispose()
            Fecha(f)
        End Try
    End Sub

    <Fact>
    Public Sub FilaIniciaEOrdemFinalizadaPara()
        Estacao("Manual")
        ' A queue row for order 5 by user bia, level 4, with statusExecucao 1, waiting to be
        ' picked up.
        Sql("insert into usuarios (usuario,nivel) values ('bia',4)", "insert into startproducao (IdOrdemProd,Usuario,statusExecucao,datahora) values (5,'bia',1,now())")
        ' Level 0 here shows that the level after the tick comes from the queue's user, not from
        ' the test.
        vNivel = 0
        Dim f = Abre(False)
        Try
            ' One tick of the queue timer starts the order as bia, selects order 5 and layout 3,
            ' marks the row 2 and takes the semaforo.
            Chama(f, "TimerStartProd_Tick", Nothing, Nothing)
            Assert.Equal("Stop", f.BtStart.Text)
            Assert.Equal("bia", vUtente)
            Assert.Equal(4, vNivel)
            Assert.Equal(5, CType(f.CbOrdemProd.SelectedItem, CaricaCombo).Valor)
            Assert.Equal(3, CType(f.CbEtiqueta.SelectedItem, CaricaCombo).Valor)
            Assert.Equal(2, CInt(Valor("select statusExecucao from startproducao")))
            Assert.Equal(7, CInt(Valor("select semaforo from OrdemProd")))
            ' With the "Manual" trigger, input 3 prints a label.
            f.Ck03.Checked = True
            Assert.True(Espera(Function() imp.Recebido.Contains("^XZ")), imp.Recebido)
            ' Status 3 on the order makes the next clock tick stop the station, release the
            ' semaforo and delete the queue row.
            Sql("update OrdemProd set idStatusOP=3")
            Chama(f, "TimerClock_Tick", Nothing, Nothing)
            Assert.Equal("Start", f.BtStart.Text)
            Assert.Equal(0, CInt(Valor("select semaforo from OrdemProd")))
            Assert.Null(Valor("select 1 from startproducao"))
        Finally
            Fecha(f)
        End Try
    End Sub

    ' A poll of the empty queue while stopped leaves no connection open.
    <Fact>
    Public Sub FilaVaziaNaoDeixaConexoesAbertas()
        Estacao("Manual")
        Dim f = Abre(False)
        Try
            ' Conexoes is read before and after three polls; the count must not grow.
            Dim antes = Conexoes()
            For i = 1 To 3
                Chama(f, "TimerStartProd_Tick", Nothing, Nothing)
            Next
            Assert.InRange(Conexoes(), 0, antes)
        Finally
            Fecha(f)
        End Try
    End Sub

    <Fact>
    Public Sub EntradasBigBagBalanca50KgEBalancasExtraProduzemAteQuantidadeExata()
        Dim ext = Escuta()
        Estacao("Entrada")
        ' TempoBigBag 100 drives TimerBigBag. QtPrevista 5 with QuantExata 1 makes the station
        ' stop at exactly five units.
        Sql("update OpcoesForm set TempoBigBag=100", "update OrdemProd set QtPrevista=5, QuantExata=1")
        ' Extra scale 01 connects to ext.
        Conf("ISBalancaExtra_7", 1) : Conf("IPBalancaExtra01_7", "127.0.0.1") : Conf("PortaBalancaExtra01_7", Porta(ext))
        Dim f = Abre()
        Try
            f.Ck03.Checked = True
            f.Ck05.Checked = True
            f.Ck06.Checked = True
            ' Inputs 3, 5 and 6 each produce a unit of weight 0, which makes three labels, and
            ' TimerBigBag must have stopped.
            Assert.True(Espera(Function() imp.Etiquetas = 3 AndAlso Not f.TimerBigBag.Enabled), imp.Recebido)
            Using s = ext.AcceptSocket()
                ' Two equal readings of 50.3 kg make the extra scale's stable weight 50.3.
                Envia(s, "50.3 kg" & vbCrLf & "50.3 kg" & vbCrLf)
                Assert.True(Espera(Function() f.TextBoxBalanca01.ValorPesoEstavel = 50.3))
            End Using
            ' Input 8 records the stable 50.3 as the fourth unit.
            f.Ck08.Checked = True
            ' The digits 00000001800 divided by DivisorBalanca50KG 1000 give 1.8 kg for the fifth
            ' unit. That reaches QtPrevista 5, so Start returns.
            f.TxtSerialBalanca50KG.Text = "00000001800=p"
            Assert.True(Espera(Function() imp.Etiquetas = 5 AndAlso f.BtStart.Text = "Start"), imp.Recebido)
            Assert.Equal("0 0 0 50.3 1.8", Valor("select group_concat(PesoBalanca order by idProducao separator ' ') from Producao"))
        Finally
            Fecha(f)
            ext.Stop()
        End Try
    End Sub
    <Fact>
    Public Sub BalancaConectadaNoOuvinteProduz()
        ' The listener is opened and stopped only to find a free port.
        Dim livre = Escuta()
        Dim p = Porta(livre)
        livre.Stop()
        Estacao("Balanca", p)
        ' With tipoSocket Cliente, the station listens on p and the test connects to it as the
        ' scale.
        Sql("update balancas set tipoSocket='Cliente'")
        Dim f = Abre()
        Try
            Using c As New TcpClient("127.0.0.1", p)
                ' Each connected scale is listed in clientBindingSource; closing the client below
                ' removes it again.
                Assert.True(Espera(Function() f.clientBindingSource.Count = 1))
                ' .NET's BindingSource refreshes TxtDisplay on its current item's PropertyChanged; Mono's does not, so this refreshes it.
                AddHandler CType(f.clientBindingSource(0), ConnectedClient).PropertyChanged, Sub() f.BeginInvoke(Sub() f.TxtDisplay.DataBindings(0).ReadValue())
                ' Nine bytes: "  1500 g" plus CR, which completes one message.
                c.GetStream.Write(Text.Encoding.ASCII.GetBytes("  1500 g" & vbCr), 0, 9)
                Assert.True(Espera(Function() imp.Etiquetas = 1), imp.Recebido)
            End Using
            Assert.Equal(1.5, CDbl(Valor("select PesoBalanca from Producao")))
            Assert.True(Espera(Function() f.clientBindingSource.Count = 0))
        Finally
            Fecha(f)
        End Try
    End Sub

    ' From the station's first label on, the weight in the barcode is queued and checked when the reader reads it back.
    <Fact>
    Public Sub PesoNoCodigoDeBarrasVaiParaAFilaEConfereALeitura()
        Dim bal = Escuta()
        Estacao("Balanca", Porta(bal))
        ' conferir_peso turns the barcode check on, and SaidaRejeito 1 is the reject output. The
        ' layout prints only the weight, as a barcode. QtPrevista 5 leaves room for three units.
        Sql("update OpcoesForm set conferir_peso=1, SaidaRejeito=1", "update etiquetas set CodZPL='^XA^BCN^FD@peso@^FS^XZ'", "update OrdemProd set QtPrevista=5")
        Dim f = Abre()
        Try
            Using s = bal.AcceptSocket()
                ' 2500 g is printed here because controlaPeso stays 0 in this station.
                For Each g In {"2500", "1250", "2500"}
                    Envia(s, "  " & g & " g" & vbCrLf)
                    Assert.True(Espera(Function() imp.Recebido.EndsWith("^FD0" & g & "^FS^XZ")), imp.Recebido)
                Next
            End Using
            Assert.Equal("^XA^BCN^FD02500^FS^XZ^XA^BCN^FD01250^FS^XZ^XA^BCN^FD02500^FS^XZ", imp.Recebido)
            ' producaotempzpl keeps the same three labels, in print order.
            Assert.Equal(imp.Recebido, Valor("select group_concat(CodZPL order by idproducao separator '') from producaotempzpl"))
            ' Each label's weight in grams is queued in dgFIFOPeso, in print order.
            Assert.Equal({2500.0, 1250.0, 2500.0}, f.dgFIFOPeso.Rows.Cast(Of DataGridViewRow).Take(3).Select(Function(r) CDbl(r.Cells("peso").Value)))
            ' Reading 02500 and then 01250 matches the first two queued weights, and both are
            ' approved.
            For Each lido In {"02500", "01250"}
                f.TxtSerialBarcode.Text = lido & vbCrLf
                Assert.Equal("APROVADO - Esp: " & lido & " | Lido: " & lido, f.LblError.Text)
            Next
            ' An accept's PLC thread clears the reject count; the count below starts after it.
            CType(Campo(f, "ThreadFIFONaoRejeitar"), Threading.Thread).Join()
            ' The expected weight is now 2500, from the third label, so reading 01250 is rejected
            ' with the reason PESO INVERTIDO.
            f.TxtSerialBarcode.Text = "01250" & vbCrLf
            Assert.Equal("REJEITO - Esp: 02500 | Lido: 01250", f.LblError.Text)
            Assert.Equal("PESO INVERTIDO", Valor("select MotivoRejeito from Rejeitadas where CodigoPequeno = '01250'"))
            ' Two NO READ readings add two rejects to the one above, three in all, which stops the
            ' line.
            f.TxtSerialBarcode.Text = "NO READ" & vbCrLf
            f.TxtSerialBarcode.Text = "NO READ" & vbCrLf
            Assert.Contains("PARADA: 3 REJEITOS", f.lblLeituras.Text)
        Finally
            Fecha(f)
            bal.Stop()
        End Try
    End Sub

    ' The IP reader answers a no-op and DO BINARY, keeps the text around them, and its thread ends when the reader closes.
    <Fact>
    Public Sub LeitorIPRespondeTelnetEParaQuandoFecha()
        Dim l = Escuta()
        Estacao("Manual")
        ' Reader 1 is a network reader on l, set as the station's IdLeitor1.
        Sql("delete from Leitores", "insert into Leitores (idLeitor,TipoCom,IP,Porta) values (1,'Rede','127.0.0.1'," & Porta(l) & ")", "update OpcoesForm set IdLeitor1=1")
        Dim f = Abre(False)
        Try
            ' telnetThread2 is taken before the connection, so its end can be checked once the
            ' reader closes.
            Dim t = CType(Campo(f, "telnetThread2"), Threading.Thread), r(2) As Byte
            Using s = l.AcceptSocket()
                ' A 5 s timeout makes a missing reply fail the test instead of hanging it.
                s.ReceiveTimeout = 5000
                s.Send({255, 241, 65, 66, 255, 253, 0, 67})
                Assert.Equal(3, s.Receive(r))
                Assert.Equal({255, 251, 0}, r)
                Assert.True(Espera(Function() f.TxtDisplay2.Text = "ABC"), f.TxtDisplay2.Text)
            End Using
            Assert.True(Espera(Function() Not t.IsAlive))
        Finally
            Fecha(f)
            l.Stop()
        End Try
    End Sub

    ' The bag scale's last frame divided by DivisorBag is the bag's weight in kg; input 6 records it.
    <Fact>
    Public Sub BalancaBigBagPesaPeloDivisor()
        ' Port 9 only makes IdBalanca 1, so the Big-Bag type applies; controlaPeso 1 checks the
        ' product tolerance.
        Estacao("Entrada", 9, "Big-Bag", 1)
        ' The product tolerance is raised to 20 to 30 kg to fit the bag weights.
        Sql("update OpcoesForm set DivisorBag=1000, TempoBigBag=100", "update Produtos set PesoTolMin=20, PesoTolMax=30")
        Dim f = Abre()
        Try
            ' The frame's digits 025300 divided by DivisorBag 1000 give 25.3 kg.
            f.TxtSerialBag.Text = Chr(2) & "025300" & Chr(3)
            f.Ck06.Checked = True
            Assert.True(Espera(Function() imp.Etiquetas = 1 AndAlso Not f.TimerBigBag.Enabled), imp.Recebido)
            Assert.Equal(25.3, CDbl(Valor("select PesoBalanca from Producao")))
        Finally
            Fecha(f)
        End Try
    End Sub

    ' BtProduzir records the bag in C1Peso, one unit a click, checked against the product; stopped, it only warns.
    <Fact>
    Public Sub BotaoProduzirRegistraOBag()
        Estacao("Entrada", 9, "Big-Bag", 1)
        Sql("update OpcoesForm set DivisorBag=1000", "update Produtos set PesoTolMin=20, PesoTolMax=30")
        ' Opened without starting, so the first click meets a stopped station.
        Dim f = Abre(False)
        Dim t = FechaAvisos(f)
        Try
            f.TxtSerialBag.Text = Chr(2) & "015000" & Chr(3)
            ' While stopped, the click only warns: one message, and no label.
            f.BtProduzir.PerformClick()
            Assert.Equal(1, avisos)
            vNivel = 4 : vUtente = "ana"
            f.CbOrdemProd.SelectedIndex = 1
            f.BtStart.PerformClick()
            ' 25.3 and 27.8 kg are within 20 to 30 and are recorded. 15.0 is below the minimum and
            ' prints only the "Peso abaixo" label.
            For Each q In {"025300", "027800", "015000"}
                ' The expected count is taken before each click, since every click sends exactly
                ' one label either way.
                Dim n = imp.Etiquetas + 1
                f.TxtSerialBag.Text = Chr(2) & q & Chr(3)
                f.BtProduzir.PerformClick()
                Assert.True(Espera(Function() imp.Etiquetas = n), imp.Recebido)
            Next
            Assert.Equal({25.3, 27.8}, {CDbl(Valor("select min(PesoBalanca) from Producao")), CDbl(Valor("select max(PesoBalanca) from Producao"))})
            Assert.Equal(2L, CLng(Valor("select count(*) from Producao")))
            Assert.EndsWith("^XA^FDPeso abaixo: " & Format(15, "N2") & "^FS^XZ", imp.Recebido)
            ' Still one warning: the bag below tolerance prints a label instead of opening a
            ' message.
            Assert.Equal(1, avisos)
        Finally
            t.Dispose()
            Fecha(f)
        End Try
    End Sub

    ' The layout, edited to ask for an EAN-13 digit with no barcode, fails to build: the error shows, the last label is not sent again.
    <Fact>
    Public Sub EtiquetaQueFalhaNaoReenviaAAnterior()
        Estacao("Manual")
        Sql("update OrdemProd set QtPrevista=5")
        Dim f = Abre()
        Try
            f.Ck03.Checked = True
            Assert.True(Espera(Function() imp.Etiquetas = 1), imp.Recebido)
            ' A field that asks for the internal value digitoEan13 while the layout has no
            ' barcode.
            Sql("insert into etiquetasMov (idEtiquetas,campo,origem,campoInterno,campoZPL) values (3,'Digito','producao','digitoEan13','@dv@')")
            ' Stop, reselect the order and start again, so that the edited layout is loaded.
            f.BtStart.PerformClick()
            f.CbOrdemProd.SelectedIndex = 0 : f.CbOrdemProd.SelectedIndex = 1
            f.BtStart.PerformClick()
            ' Input 3 drops and rises again with LblError cleared, so a new trigger is seen and
            ' any error shown comes from this attempt.
            f.Ck03.Checked = False : f.LblError.Text = ""
            f.Ck03.Checked = True
            ' After a short wait, no second label may have arrived.
            Assert.False(Espera(Function() imp.Etiquetas = 2, 1), imp.Recebido)
            Assert.NotEqual("", f.LblError.Text)
        Finally
            Fecha(f)
        End Try
    End Sub

    ' With the database gone when the unit is recorded, CarregaDados shows the error and returns 0.
    <Fact>
    Public Sub RegistroSemBancoMostraOErro()
        Estacao("Manual")
        Dim f = Abre()
        ' The database name is saved and restored in Finally, since later tests use it.
        Dim banco = xBancoDeDados
        Try
            xBancoDeDados = "zv_sem_banco"
            ' Called with an unknown database name, CarregaDados returns 0 and puts the error in
            ' LblError.
            Assert.Equal(0L, Chama(f, "CarregaDados", "1", "0", "", 0, 1, 5L, 1.5, "", 1L))
            Assert.NotEqual("", f.LblError.Text)
        Finally
            xBancoDeDados = banco
            Fecha(f)
        End Try
    End Sub

End Class
