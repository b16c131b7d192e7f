Imports ZenveVan
Imports System.Net
Imports System.Net.Sockets

''' <summary>Pallets and checking through a FrmMain station on line 40.</summary>
Public Class PalletTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own printer listener,
    ''' started in Abre and stopped in Fecha.
    ''' </summary>
    Private Impressora As New TcpListener(IPAddress.Loopback, 0)

    ' Station 40 (pallet printer 40 on the listener, reader 40), then the order op selected in the combo.
    Private Function Abre(op As Long, Optional opcoes As String = "0,0,0,0", Optional portaLeitor As Integer = 0, Optional sinalizador As String = "") As FrmMain
        Impressora.Start()
        ' Earlier rows with id 40 are removed so reruns insert cleanly. opcoes fills IsConfereRG,
        ' SaidaRejeito, TempoRejeito and conferir_peso in that order, e.g. "1,1,400,0" turns RG
        ' checking on with output 1 for 400 and weight checking off.
        Sql("delete from OpcoesForm where idOpcoesForm = 40", "delete from printers where idPrinter = 40", "delete from Leitores where idLeitor = 40",
            "insert into OpcoesForm (idOpcoesForm,IdLinhaProd,IdPrinterPallet,IdLeitor1,IsConfereRG,SaidaRejeito,TempoRejeito,conferir_peso) values (40,40,40,40," & opcoes & ")",
            "insert into printers (idPrinter,TipoPrinter,IP,Porta) values (40,'Rede','127.0.0.1'," & CType(Impressora.LocalEndpoint, IPEndPoint).Port & ")")
        ' Output "E" is seen as xSaidas(5) in the first test, on for about TempoSinalizador's
        ' 1000.
        If sinalizador <> "" Then Sql("update OpcoesForm set MonitorExterno=1, TempoSinalizador=1000, SaidaSinalizador='" & sinalizador & "' where idOpcoesForm = 40")
        If portaLeitor > 0 Then Sql("insert into Leitores (idLeitor,TipoCom,IP,Porta) values (40,'Rede','127.0.0.1'," & portaLeitor & ")")
        Conf("ProducaoAuto_40", 1) : Conf("CLPS71200", 0) : Conf("IsPaletizar_40", 1)
        ' The first test expects the closed pallet's script to hold its RG left-padded with zeros
        ' to 18 characters.
        Conf("ZPLEtiquetaPallet", "^XA^FD>;999999999999999999^FS^XZ")
        vIsPortaSerialPlaca = 2 : vSerialNumerico = 0 : vIsConvertZPL = 0 : vIsPrinterManual = 0
        Dim f As New FrmMain With {.Tag = 40}
        f.Show()
        ' Selecting the order is what opens or picks the pallet, so this happens after Show.
        For i = 1 To f.CbOrdemProd.Items.Count - 1
            If CType(f.CbOrdemProd.Items(i), CaricaCombo).Valor = op Then f.CbOrdemProd.SelectedIndex = i
        Next
        Return f
    End Function

    Private Sub Fecha(f As FrmMain)
        vNivel = 4
        f.Close()
        f.Dispose()
        Impressora.Stop()
    End Sub

    ''' <summary>
    ''' Returns "" when the station never connected; otherwise reads until the station closes the
    ''' connection, with a 3-second receive timeout.
    ''' </summary>
    Private Function Impresso() As String
        If Not Impressora.Pending Then Return ""
        Using c = Impressora.AcceptTcpClient(), r As New IO.StreamReader(c.GetStream)
            c.ReceiveTimeout = 3000
            Return r.ReadToEnd
        End Using
    End Function

    Private Sub Ordem(op As Long, Optional status As Integer = 1, Optional produto As Integer = 40)
        ' QuantPallet 2 makes a pallet full at two boxes.
        Sql("delete from OrdemProd where idOrdemProd = " & op, "delete from Producao where IdOrdemProd = " & op, "delete from Pallet where IdOrdemProd = " & op,
            "insert into OrdemProd (idOrdemProd,NumeroOP,DataOP,IdLinhaProd,idStatusOP,IdProduto,IsPaletizar,QuantPallet) values (" & op & ",'OP" & op & "',now(),40," & status & "," & produto & ",1,2)")
    End Sub

    ''' <summary>
    ''' pallet is an Object so that both a value from Valor and a literal 0 (no pallet) can be
    ''' concatenated into the SQL. Each RG becomes one box, already checked, with quantity 1.
    ''' </summary>
    Private Sub Caixas(op As Long, pallet As Object, ParamArray rgs() As String)
        For Each rg In rgs
            Sql("insert into Producao (DataHora,Etiqueta,Conferido,IdOrdemProd,IdPallet,Quant) values (now(),'" & rg & "',1," & op & "," & pallet & ",1)")
        Next
    End Sub

    <Fact>
    Public Sub PalletCriadoFechaQuandoCheioEImprimeEtiquetaESinaliza()
        Ordem(400)
        Dim f = Abre(400, sinalizador:="E")
        Dim pallet = Valor("select idPallet from Pallet where Fechado = 0 and IdOrdemProd = 400")
        Dim rg As String = Valor("select RGPallet from Pallet where idPallet = " & pallet)
        ' The RG starts with today's yyMMdd and is 12 characters long.
        Assert.Equal(Format(Now, "yyMMdd"), rg.Substring(0, 6))
        Assert.Equal(12, rg.Length)
        Assert.Equal(rg, f.LblPalletRG.Text)
        Caixas(400, pallet, "4000001", "4000002")
        ' With two boxes on a two-box pallet, this closes the pallet, prints its label, signals
        ' output E and opens a new pallet with a new RG.
        Chama(f, "CarregaDadosReport")
        Dim zpl As String = Valor("select scriptZPL from Pallet where Fechado = 1 and QtCaixas = 2 and idPallet = " & pallet)
        Assert.Contains(rg.PadLeft(18, "0"c), zpl)
        Assert.Equal(zpl, Impresso())
        Assert.True(Espera(Function() xSaidas(5)))
        ' The signal must go off again, after the 1000 set as TempoSinalizador.
        Assert.True(Espera(Function() Not xSaidas(5)))
        Assert.Equal(2, CInt(Valor("select count(*) from Producao where PalletFechado = 1 and IdOrdemProd = 400")))
        Assert.NotEqual(rg, f.LblPalletRG.Text)
        Assert.Equal(f.LblPalletRG.Text, Valor("select RGPallet from Pallet where Fechado = 0 and IdOrdemProd = 400"))
        Fecha(f)
    End Sub

    <Fact>
    Public Sub PalletAbertoDeOrdemFinalizadaEscolhidoNaLista()
        ' Orders 411 and 412 are finished and use the same product 41 as the new order 410, and
        ' each keeps an open pallet.
        Ordem(411, 3, 41) : Ordem(412, 3, 41) : Ordem(410, 1, 41)
        Sql("insert into Pallet (RGPallet,IdOrdemProd,QtCaixas,Fechado) values ('P411',411,1,0),('P412',412,1,0)")
        Dim lista = 0
        ' The pallet list is modal while Abre runs, so a Timer on the UI message loop answers it;
        ' lista counts its rows without the header.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim d = Application.OpenForms.OfType(Of FrmSelecionaPallet)().FirstOrDefault
                               If d Is Nothing Then Return
                               t.Stop()
                               lista = d.C1F2.Rows.Count - 1
                               Chama(d.C1F2, "OnKeyDown", New KeyEventArgs(Keys.Down))
                               d.Button1.PerformClick()
                           End Sub
        t.Start()
        Dim f = Abre(410)
        Assert.Equal(2, lista)
        Assert.Equal("P411", f.LblPalletRG.Text)
        ' The chosen pallet P411 moves to order 410; P412 stays on order 412.
        Assert.Equal(410, CInt(Valor("select IdOrdemProd from Pallet where RGPallet = 'P411'")))
        Assert.Equal(412, CInt(Valor("select IdOrdemProd from Pallet where RGPallet = 'P412'")))
        Fecha(f)
    End Sub

    <Fact>
    Public Sub FinalizarOrdemFechaPalletCheio()
        Ordem(420)
        Sql("insert into startproducao (IdOrdemProd,statusExecucao) values (420,2)")
        Dim f = Abre(420)
        Dim pallet = Valor("select idPallet from Pallet where Fechado = 0 and IdOrdemProd = 420")
        Caixas(420, pallet, "4200001", "4200002", "4200003")
        ' Finishing runs with level 1; Fecha sets it back to 4.
        vNivel = 1
        Chama(f, "BtFinOP_Click", Nothing, EventArgs.Empty)
        ' Finishing closes the open pallet with the boxes it holds, three here, above QuantPallet
        ' 2, and prints its label.
        Assert.Equal(3, CInt(Valor("select QtCaixas from Pallet where Fechado = 1 and idPallet = " & pallet)))
        Assert.Contains(CStr(Valor("select RGPallet from Pallet where idPallet = " & pallet)), Impresso())
        Assert.Equal(3, CInt(Valor("select idStatusOP from OrdemProd where idOrdemProd = 420")))
        Assert.Null(Valor("select * from startproducao where IdOrdemProd = 420"))
        ' The order is done, so the combo goes back to item 0.
        Assert.Equal(0, f.CbOrdemProd.SelectedIndex)
        Fecha(f)
    End Sub

    ' While stopped, a pallet row lists its labels; each row change leaves no connection open.
    <Fact>
    Public Sub LinhaDoPalletListaOsRGsSemDeixarConexoes()
        Ordem(440)
        Dim f = Abre(440)
        Caixas(440, Valor("select idPallet from Pallet where IdOrdemProd = 440"), "4400001")
        Chama(f, "CarregaDadosReport")
        Dim antes = Conexoes()
        For i = 1 To 3
            Chama(f, "C1F4_RowColChange", f.C1F4, EventArgs.Empty)
        Next
        Assert.Equal("4400001", f.C1F6(1, "RG"))
        ' Three row changes may not leave more connections than were open before.
        Assert.InRange(Conexoes(), 0, antes)
        Fecha(f)
    End Sub

    Private Function Rejeito(lido As String) As Object
        ' Newest rejection first, so the latest reason for that code is checked.
        Return Valor("select MotivoRejeito from Rejeitadas where CodigoPequeno = '" & lido & "' order by idRejeitadas desc")
    End Function

    <Fact>
    Public Sub LeitorRedeConfereRGERejeita()
        Ordem(430)
        ' Pallet 0: the box is on no pallet.
        Caixas(430, 0, "4300000000000000001")
        Sql("update Producao set Conferido = 0 where IdOrdemProd = 430")
        Dim leitor As New TcpListener(IPAddress.Loopback, 0)
        leitor.Start()
        Dim f = Abre(430, "1,1,400,0", CType(leitor.LocalEndpoint, IPEndPoint).Port)
        ' The station connects to the reader listener while it loads.
        Dim c = leitor.AcceptTcpClient()
        ' 21 bytes: the 19-digit RG plus CR LF.
        c.GetStream.Write(Text.Encoding.ASCII.GetBytes("4300000000000000001" & vbCrLf), 0, 21)
        Espera(Function() Valor("select Conferido from Producao where Etiqueta = '4300000000000000001'") = 1)
        Assert.Equal(1, CInt(Valor("select Conferido from Producao where Etiqueta = '4300000000000000001'")))
        Assert.Null(Rejeito("4300000000000000001"))
        ' Cleared so the rejection pulse on output 1 can be seen.
        xSaidas(1) = False
        ' A line ending in CR LF in TxtSerialBarcode is checked like a reader line; the RG is
        ' already checked, so it is rejected.
        f.TxtSerialBarcode.Text = "4300000000000000001" & vbCrLf
        Assert.Equal("RG JA CONFERIDO", Rejeito("4300000000000000001"))
        Dim pulso = Now.AddSeconds(2)
        ' Waits up to two seconds for the rejection output to turn on.
        While Not xSaidas(1) And Now < pulso
        End While
        Assert.True(xSaidas(1))
        f.TxtSerialBarcode.Text = "4399999999999999999" & vbCrLf
        Assert.Equal("RG NAO EXISTE", Rejeito("4399999999999999999"))
        f.TxtSerialBarcode.Text = "NO READ" & vbCrLf
        Assert.Equal("ERRO LEITURA: ", Rejeito("NO READ"))
        f.TxtSerialBarcode.Text = "12345" & vbCrLf
        Assert.Equal("ERRO LEITURA - LIDO:", Rejeito("12345"))
        ' The RG exists and is unchecked again, so the only reason left to reject it is the closed
        ' order.
        Sql("update OrdemProd set idStatusOP = 3 where idOrdemProd = 430", "update Producao set Conferido = 0 where IdOrdemProd = 430")
        f.TxtSerialBarcode.Text = "4300000000000000001" & vbCrLf
        Assert.Equal("OP FECHADA", Rejeito("4300000000000000001"))
        ' Closed while the reader is still connected: only the reader's thread ends.
        Dim leitura As Threading.Thread = Campo(f, "telnetThread2")
        Fecha(f)
        ' After the form closes, the reader thread ends although the reader's socket c is still
        ' open.
        Assert.True(Espera(Function() Not leitura.IsAlive))
        c.Close() : leitor.Stop()
    End Sub

    <Fact>
    Public Sub EstornoVoltaORGParaConferir()
        Ordem(450)
        Caixas(450, 0, "4500000000000000001")
        Dim f = Abre(450)
        ' After EstornoRG the RG is unchecked again, so ConfereRG accepts it and stores the read
        ' code in LeituraBarcode.
        Chama(f, "EstornoRG", "4500000000000000001")
        Assert.Equal(0, CInt(Valor("select Conferido from Producao where Etiqueta = '4500000000000000001'")))
        Assert.Equal("OK", ConfereRG("4500000000000000001"))
        Assert.Equal("4500000000000000001", Valor("select LeituraBarcode from Producao where Etiqueta = '4500000000000000001'"))
        Fecha(f)
    End Sub
End Class
