Imports ZenveVan
Imports System.Net
Imports System.Net.Sockets

''' <summary>Start (FrmIngresso_Load) and a station's load and selections.</summary>
Public Class InicioTests
    ''' <summary>
    ''' The same key encrypts the password in Conexao and decrypts it in the assertions; with
    ''' another key Decrypt would return "?!?".
    ''' </summary>
    Private Const Chave As String = "<ENCRYPTION_KEY>"

    ' The test database's settings as FrmIngresso_Load reads them (password encrypted with its key).
    Private Sub Conexao(Optional nome As String = Nothing, Optional placa As Integer = 0, Optional portaClp As Integer = 502)
        ' A connection is opened and closed once before the settings are rewritten and before
        ' xBancoDeDados and xPasswordMySQL are read as the defaults below.
        Banco().Close()
        If nome Is Nothing Then nome = xBancoDeDados
        ' A flat list of name/value pairs, nine settings in 18 entries; placa goes to
        ' IsPortaSerialPlaca (0 by default, 2 in the CLP test) and portaClp to PortaCLP.
        Dim kv = {"DatabaseTipo", "MySQL", "IpServidor", "127.0.0.1", "BancoDeDados", nome,
                  "PasswordMySQL", New Encryption64().Encrypt(xPasswordMySQL, Chave), "TerminalNome", "TermInicio", "CLPS71200", "0",
                  "IsPortaSerialPlaca", CStr(placa), "IpCLP", "127.0.0.1", "PortaCLP", CStr(portaClp)}
        ' Step 2 walks the pairs: i = 0 writes DatabaseTipo = MySQL, i = 2 writes IpServidor, up
        ' to i = 16 for PortaCLP.
        For i = 0 To kv.Length - 1 Step 2
            Conf(kv(i), kv(i + 1))
        Next
        ' The global flag is cleared as well as the stored CLPS71200 setting.
        isCLPS71200 = 0
    End Sub

    ''' <summary>
    ''' Returns the first column of each row joined by commas in the query's order, so rows INI1 and
    ''' INI2 give "INI1,INI2" and no rows give "".
    ''' </summary>
    Private Function Le(sql As String) As String
        Dim c = Banco(), rs = c.Execute(sql), l As New List(Of String)
        While Not rs.EOF : l.Add(CStr(rs.Fields(0).Value)) : rs.MoveNext() : End While
        c.Close()
        Return String.Join(",", l)
    End Function

    ''' <summary>
    ''' The settings are keyed by the tag (tag 7201 writes ProducaoAuto_7201) and written before
    ''' Show, which runs the form's load and reads the OpcoesForm row with that id.
    ''' </summary>
    Private Function Estacao(tag As Integer) As FrmMain
        Conf("ProducaoAuto_" & tag, "1") : Conf("IsPaletizar_" & tag, "0") : Conf("CLPS71200", "0")
        Dim f As New FrmMain With {.Tag = tag}
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' vNivel is set back to 4 before closing, so a lower level left by a test does not stay in
    ''' force when the form closes.
    ''' </summary>
    Private Sub Fecha(f As Form)
        vNivel = 4 : f.Close() : f.Dispose()
    End Sub

    ''' <summary>
    ''' Item 0 is skipped; in CbOrdemProd it holds Valor 0. Setting SelectedIndex runs the combo's
    ''' selection handling. If nothing matches, the selection stays as it was; if several match, the
    ''' last one wins.
    ''' </summary>
    Private Sub Escolhe(cb As ComboBox, valor As Long)
        For i = 1 To cb.Items.Count - 1
            If CType(cb.Items(i), CaricaCombo).Valor = valor Then cb.SelectedIndex = i
        Next
    End Sub

    ''' <summary>
    ''' Instance fields, and xUnit builds a new test class instance for each test, so both counters
    ''' start at 0 in every test.
    ''' </summary>
    Private msgs, dialogos As Integer

    ' Plays the user: closes each message box; in FrmDadosServer types the database, first with a wrong password, then the right one.
    Private Sub Usuario(banco As String, senha As String)
        ' ToList copies OpenForms first, because closing a message box inside the loop changes
        ' that collection.
        For Each d As Form In Application.OpenForms.Cast(Of Form).ToList
            If TypeOf d Is FrmDadosServer AndAlso d.Visible Then
                dialogos += 1
                CType(d, FrmDadosServer).TxtBancoDeDados.Text = banco
                ' The first FrmDadosServer gets the wrong password "errada"; every later one gets
                ' the real password.
                CType(d, FrmDadosServer).TxtPasswordMySQL.Text = If(dialogos = 1, "errada", senha)
                Chama(d, "BtSalvar_Click", Nothing, EventArgs.Empty)
            ElseIf d.GetType.Name.Contains("MessageBox") Then
                msgs += 1 : d.Close()
            End If
        Next
    End Sub

    ' A missing database, then a wrong password: the error and FrmDadosServer each time; once corrected there, it connects.
    <Fact>
    Public Sub ConexaoFalhaAbreDadosServerAteConectar()
        ' The database named here does not exist, so the first connection attempt in
        ' FrmIngresso_Load fails.
        Conexao("zv_inicio_nada")
        Dim certo = xBancoDeDados, senha = xPasswordMySQL
        ' A WinForms Timer ticks through the UI thread's message loop, so Usuario keeps running
        ' while FrmIngresso_Load waits in its message boxes and dialogs.
        Dim vigia As New Timer With {.Interval = 50}
        AddHandler vigia.Tick, Sub() Usuario(certo, senha)
        vigia.Start()
        Dim f As New FrmIngresso
        Chama(f, "FrmIngresso_Load", Nothing, EventArgs.Empty)
        vigia.Dispose() : f.Dispose()
        ' Missing database: one message, dialog 1 with the wrong password; wrong password: a
        ' second message, dialog 2 with the right one; then it connects. That gives two of each.
        Assert.Equal({2, 2}, {msgs, dialogos})
        Assert.Equal(certo, xBancoDeDados)
        ' The stored password is kept encrypted with Chave; decrypting it gives the password typed
        ' into the second dialog.
        Assert.Equal(senha, New Encryption64().Decrypt(LeggeStr("Conexoes", "PasswordMySQL"), Chave))
    End Sub

    ' Settings, a finished order archived, one ribbon button per OpcoesForm row of the terminal, a click opens its station once.
    <Fact>
    Public Sub IngressoArquivaMontaRibbonEAbreEstacao()
        ' Order 7101 is finished (status 3) and 7102 is not; of 7101's labels, INI1 has no pallet,
        ' INI2 is on closed pallet 7101 and INI3 is on open pallet 7102. Rejection INIR1 is two
        ' days old and INIR2 is from now.
        Conexao()
        Sql("insert into OpcoesForm (idOpcoesForm,Texto,Nome,Terminal,IdLinhaProd) values (7101,'Inicio A','BtA','TermInicio',71),(7102,'Inicio B','BtB','TermInicio',71),(7103,'Outro','BtC','TermOutro',71)",
            "insert into OrdemProd (idOrdemProd,idStatusOP) values (7101,3),(7102,2)",
            "insert into Pallet (idPallet,Fechado) values (7101,1),(7102,0)",
            "insert into Producao (idProducao,Etiqueta,IdOrdemProd,IdPallet) values (71001,'INI1',7101,0),(71002,'INI2',7101,7101),(71003,'INI3',7101,7102),(71004,'INI4',7102,0)",
            "insert into producaotempzpl values (71001,'Z1'),(71002,'Z2'),(71003,'Z3'),(71004,'Z4')",
            "insert into Rejeitadas (DataHora,CodigoPequeno) values (now() - interval 2 day,'INIR1'),(now(),'INIR2')")
        Dim f As New FrmIngresso
        Chama(f, "FrmIngresso_Load", Nothing, EventArgs.Empty)
        Assert.Equal("TermInicio", vTerminalNome)
        Assert.True(xEntradas(1) And xEntradas(2))
        ' Only the finished order's labels with no pallet or on a closed pallet are archived,
        ' together with their ZPL; INI3 and order 7102's INI4 stay in Producao and keep their
        ' producaotempzpl rows.
        Assert.Equal("INI1,INI2", Le("select Etiqueta from ProducaoArc where Etiqueta like 'INI%' order by 1"))
        Assert.Equal("INI1Z1,INI2Z2", Le("select concat(Etiqueta,CodZPL) from ProducaoZPL where Etiqueta like 'INI%' order by 1"))
        Assert.Equal("INI3,INI4", Le("select Etiqueta from Producao where Etiqueta like 'INI%' order by 1"))
        Assert.Equal("71003,71004", Le("select idproducao from producaotempzpl where idproducao > 71000 order by 1"))
        ' Only the rejection dated two days back moves to RejeitadasArc; today's stays.
        Assert.Equal("INIR1", Le("select CodigoPequeno from RejeitadasArc where CodigoPequeno like 'INIR%'"))
        Assert.Equal("INIR2", Le("select CodigoPequeno from Rejeitadas where CodigoPequeno like 'INIR%'"))
        ' Only buttons with a Tag are counted; the Tag holds idOpcoesForm. Row 7103 belongs to
        ' terminal TermOutro and gets no button.
        Dim botoes = f.C1Ribbon1.Tabs(0).Groups.SelectMany(Function(g) g.Items).Where(Function(b) b.Tag IsNot Nothing).ToList
        ' Each entry is Text, Tag and Name joined, e.g. 'Inicio A' + 7101 + 'BtA'.
        Assert.Equal({"Inicio A7101BtA", "Inicio B7102BtB"}, botoes.Select(Function(b) b.Text & b.Tag & b.Name))
        Chama(f, "RibbonButton1_Click", botoes(0), EventArgs.Empty)
        ' The second click on the same button must not open a second station, so exactly one
        ' FrmMain with Tag 7101 is expected.
        Chama(f, "RibbonButton1_Click", botoes(0), EventArgs.Empty)
        Dim abertas = Application.OpenForms.OfType(Of FrmMain).Where(Function(m) m.Tag = 7101).ToList
        Assert.Single(abertas)
        Assert.Equal("Inicio A", abertas(0).Text)
        Fecha(abertas(0)) : f.Dispose()
    End Sub

    ''' <summary>
    ''' Keeps the peer's side of the connection so the test can close it and make the controller see
    ''' a dropped link.
    ''' </summary>
    Private clpPar As TcpClient

    ' Modbus TCP peer: FC16 writes are kept and their echo goes out in one send with the next read's reply;
    ' FC4 reads answer 05 00 at register 8000, 00 03 elsewhere.
    Private Sub PlcModbus(l As TcpListener, escritas As Concurrent.ConcurrentQueue(Of Byte()))
        Try
            clpPar = l.AcceptTcpClient()
            Using c = clpPar, s = c.GetStream(), r As New IO.BinaryReader(s)
                Dim eco As Byte() = {}
                Do
                    ' The 6-byte Modbus TCP header ends with the length, whose low byte h(5)
                    ' counts the unit id plus PDU bytes that follow; p(0) is the unit id and p(1)
                    ' the function code.
                    Dim h = r.ReadBytes(6), p = r.ReadBytes(h(5))
                    If p(1) = 16 Then
                        escritas.Enqueue(p)
                        ' An FC16 reply is the request's first six PDU bytes (unit, function,
                        ' start address, quantity) under the same transaction and protocol ids
                        ' with length 6. It is held back, not sent yet.
                        eco = h.Take(4).Concat(New Byte() {0, 6}).Concat(p.Take(6)).ToArray
                    Else
                        ' The start address is p(2) * 256 + p(3); 8000 is 0x1F40.
                        Dim v = If(p(2) * 256 + p(3) = 8000, New Byte() {5, 0}, New Byte() {0, 3})
                        ' Any pending write echo is sent in front of this reply, so the controller
                        ' receives two frames in one read. The reply has length 5: unit, function
                        ' 4, byte count 2, two data bytes.
                        Dim resposta = eco.Concat(h.Take(4)).Concat(New Byte() {0, 5, p(0), 4, 2}).Concat(v).ToArray
                        s.Write(resposta, 0, resposta.Length) : eco = {}
                    End If
                Loop
            End Using
        Catch
        End Try
    End Sub

    ' Modbus TCP registers; the peer answers register 8000 (inputs) and 9000 (outputs) and takes the FC16 writes.
    ' When the controller closes the connection, the reader thread ends and the next poll says "CLP Desconectado".
    <Fact>
    Public Sub ClpModbusEncheTxtInTxtOutEEntradas()
        ' Port 0 lets the system pick a free port, which is then written as PortaCLP.
        Dim clp As New TcpListener(IPAddress.Loopback, 0)
        clp.Start()
        Dim escritas As New Concurrent.ConcurrentQueue(Of Byte())
        Dim t As New Threading.Thread(Sub() PlcModbus(clp, escritas)) With {.IsBackground = True}
        t.Start()
        Conexao(, 2, CType(clp.LocalEndpoint, IPEndPoint).Port)
        ' Outputs 1 and 9 are set so the controller's FC16 write carries data bytes 01 01.
        Array.Clear(xSaidas, 0, xSaidas.Length) : xSaidas(1) = True : xSaidas(9) = True
        Dim f As New FrmIngresso
        ' Reading Handle creates the window handle although the form is never shown.
        Dim alca = f.Handle
        Chama(f, "FrmIngresso_Load", Nothing, EventArgs.Empty)
        ' Waits for the first polls: both text boxes filled and input 2 off, because bit 2 of 05
        ' is 0.
        Espera(Function() f.TxtOut.Text <> "" AndAlso f.TxtIn.Text <> "" AndAlso Not xEntradas(2))
        Dim leitor As Threading.Thread = Campo(f, "telnetThread")
        Dim vigia As New Timer With {.Interval = 50}
        AddHandler vigia.Tick, Sub() Usuario(Nothing, Nothing)
        vigia.Start()
        ' Closing the peer's socket is the disconnect; the reader thread then ends and the next
        ' poll shows the "CLP Desconectado" message that Usuario closes.
        clpPar.Close()
        Assert.True(Espera(Function() Not leitor.IsAlive AndAlso Not f.Timer1.Enabled))
        vigia.Dispose()
        Assert.Equal(1, msgs)
        clp.Stop() : t.Join(2000) : f.Dispose()
        xSaidas(1) = False : xSaidas(9) = False
        ' Register 8000's 05 00 reads as 1010000000000000: the first byte comes first, lowest bit
        ' leftmost, then the second byte. Register 9000's 00 03 gives ones at positions 9 and 10
        ' of TxtOut.
        Assert.Equal("1010000000000000", f.TxtIn.Text)
        Assert.Equal("0000000011000000", f.TxtOut.Text)
        Assert.Equal({True, False, True, False}, xEntradas.Skip(1).Take(4))
        Dim w As Byte() = Nothing
        Assert.True(escritas.TryPeek(w))
        ' After unit id and function 16: address 0x2328 = 9000, quantity 1, byte count 2, then 01
        ' 01 for outputs 1 and 9.
        Assert.Equal(New Byte() {&H23, &H28, 0, 1, 2, 1, 1}, w.Skip(2))
    End Sub

    ' The station's OpcoesForm row, printers, scale and readers (devices on a listener here) and its lists.
    <Fact>
    Public Sub EstacaoCarregaConfiguracaoEListas()
        ' One listener stands in for printer 7201, the scale and reader 7201, all on port p.
        Dim dev As New TcpListener(IPAddress.Loopback, 0)
        dev.Start()
        Dim p = CType(dev.LocalEndpoint, IPEndPoint).Port
        Sql("insert into OpcoesForm (idOpcoesForm,Texto,IdLinhaProd,IdPrinter1,IdPrinter2,IdPrinterPallet,IdBalanca,IdLeitor1,IdLeitor2,SaidaRejeito,SinalTrigger,conferir_peso) values (7201,'Estacao Inicio',72,7201,7202,7203,7201,7201,7202,12,'Balanca',1)",
            "insert into printers (idPrinter,TipoPrinter,IP,Porta,PrinterWindows) values (7201,'Rede','127.0.0.1'," & p & ",null),(7202,'Windows',null,null,'ZebraTest'),(7203,'Rede','127.0.0.1',null,null)",
            "insert into balancas (idBalanca,tipoSocket,TipoCom,TipoBalanca,IP,Porta) values (7201,'Server','Rede','Dinamica','127.0.0.1'," & p & ")",
            "insert into Leitores (idLeitor,TipoCom,IP,Porta,PortaSerial) values (7201,'Rede','127.0.0.1'," & p & ",null),(7202,'Serial',null,null,'COM9')",
            "insert into OrdemProd (idOrdemProd,DataOP,IdLinhaProd,idStatusOP) values (7201,now(),72,1),(7202,now() + interval 2 day,72,1),(7203,now(),72,3),(7204,now(),73,1)",
            "insert into etiquetas (idEtiquetas,nome,TipoEtiqueta) values (7201,'Layout 7201',0),(7202,'Pallet 7202',1)",
            "insert into Produtos (idProduto,Descricao3) values (7201,'Produto 7201')")
        Dim f = Estacao(7201)
        ' The scale connects in the background, so the values are read only after its status label
        ' changes.
        Espera(Function() f.LblErrorBalanca.Text = "Balanca Conectada")
        ' Printer 7203 has no port and comes back as 9100; SaidaRejeito 12 comes back as "L".
        Assert.Equal({"Estacao Inicio", "1", "127.0.0.1", CStr(p), "ZebraTest", "9100", "127.0.0.1", CStr(p), "Gramas", "127.0.0.1", CStr(p), "L", "1"},
                     {f.Text, f.vPrinterDireta, f.vIpZebra1, f.vPortaZebra1, f.vPrinterZebra2, f.vPortaZebraPallet, vIpBalanca, vPortaBalanca, f.vTipoPeso, f.vIPBarcode, f.vPortaIPBarcode, f.vSaidaRejeito, f.vIsProducaoBalanca}.Select(Function(o) CStr(o)))
        Assert.True(f.gbFIFOPeso.Visible)
        Assert.Equal("Leitor Conectado", f.LblStatusSerialBarcode.Text)
        Dim itens = Function(cb As ComboBox) cb.Items.Cast(Of CaricaCombo).Select(Function(c) CLng(c.Valor)).ToList
        Assert.Equal({0L, 7201L}, itens(f.CbOrdemProd))
        Assert.Contains(7201L, itens(f.CbEtiqueta))
        Assert.DoesNotContain(7202L, itens(f.CbEtiqueta))
        Assert.Contains(7201L, itens(f.CbProduto))
        Fecha(f) : dev.Stop()
    End Sub

    ' A null conferir_peso is weight checking off; the rest of the row still loads.
    <Fact>
    Public Sub EstacaoComConferirPesoNuloCarrega()
        ' No printer, scale or reader ids are set; SaidaRejeito 2 is expected back as "B".
        Sql("insert into OpcoesForm (idOpcoesForm,Texto,IdLinhaProd,SaidaRejeito,conferir_peso) values (7202,'Sem Peso',72,2,null)")
        Dim f = Estacao(7202)
        Assert.Equal({"Sem Peso", "B"}, {f.Text, f.vSaidaRejeito})
        Assert.False(f.gbFIFOPeso.Visible)
        Fecha(f)
    End Sub

    ' With IsConverteZPL=1, the order brings its layout and product, locks both and fills C1F2 and the decoded template.
    <Fact>
    Public Sub OrdemSelecionadaTrazLayoutProdutoECampos()
        Const zpl = "^XA^FD@D@^FS^FD@T@^FS^XZ"
        ' The template is stored in Conversor.StringToBinary form, which the station decodes back
        ' to the plain ZPL because vIsConvertZPL is 1.
        Sql("insert into OpcoesForm (idOpcoesForm,IdLinhaProd) values (7301,73)",
            "insert into etiquetas (idEtiquetas,nome,CodZPL) values (7301,'Layout 7301','" & Conversor.StringToBinary(zpl, " ") & "')",
            "insert into etiquetasMov (idEtiquetas,campo,campoTipo,origem,campoInterno,campoZPL) values (7301,'Produto','String','produtos','Descricao3','@D@'),(7301,'Turno','String','producao','turno','@T@')",
            "insert into Produtos (idProduto,Descricao3,idEtiquetas) values (7301,'Queijo Teste',7301)",
            "insert into dadosadd values (7301,'String','turno','Turno')", "insert into OrdemProddadosadd (idOrdemProd,iddadosadd,valortext) values (7301,7301,'B')",
            "insert into OrdemProd (idOrdemProd,DataOP,IdLinhaProd,IdEtiquetas,IdProduto) values (7301,now(),73,7301,7301)")
        vIsConvertZPL = 1
        Dim f = Estacao(7301)
        Escolhe(f.CbOrdemProd, 7301)
        ' The flag is reset before the asserts so it does not carry into other tests.
        vIsConvertZPL = 0
        Assert.Equal({7301L, 7301L}, {CType(f.CbEtiqueta.SelectedItem, CaricaCombo).Valor, CType(f.CbProduto.SelectedItem, CaricaCombo).Valor}.Select(Function(v) CLng(v)))
        ' Both combos are locked because the order fixes the layout and the product.
        Assert.False(f.CbEtiqueta.Enabled Or f.CbProduto.Enabled)
        Assert.Equal({"Queijo Teste", "B"}, {f.C1F2(1, "dados"), f.C1F2(2, "dados")})
        Assert.Equal(zpl, f.xCodigoZPLBruto.ToString)
        Assert.True(f.BtFinOP.Visible)
        Fecha(f)
    End Sub

    ' An order without a date, listed by "see all orders" (Button5, read on the next reload), still fills every field.
    <Fact>
    Public Sub OrdemSemDataPreencheOsCampos()
        Sql("insert into OpcoesForm (idOpcoesForm,IdLinhaProd) values (7501,75)",
            "insert into etiquetas (idEtiquetas,nome,CodZPL) values (7501,'Layout 7501','^XA^XZ')",
            "insert into etiquetasMov (idEtiquetas,campo,campoTipo,formato,origem,campoInterno,campoZPL) values (7501,'Data','DateTime','','producao','datahoraop','@D@')," &
            "(7501,'Validade','DateTime','yyyyMMdd','producao','validade_op','@V@'),(7501,'Produto','String','','produtos','Descricao3','@P@')",
            "insert into Produtos (idProduto,Descricao3,validade,tipovalidade,idEtiquetas) values (7501,'Leite Teste',3,'dias',7501)",
            "insert into OrdemProd (idOrdemProd,DataOP,IdLinhaProd,IdEtiquetas,IdProduto) values (7501,null,75,7501,7501)")
        Dim f = Estacao(7501)
        ' The order has a null DataOP, so it reaches CbOrdemProd only through Button5.
        Chama(f, "Button5_Click", Nothing, EventArgs.Empty) : Chama(f, "Button5_Click", Nothing, EventArgs.Empty)
        Escolhe(f.CbOrdemProd, 7501)
        ' The DateTime field that reads the order date stays empty for a null date; the other
        ' fields still fill.
        Assert.Equal({"", "Leite Teste"}, {CStr(f.C1F2(1, "dados")), CStr(f.C1F2(3, "dados"))})
        Fecha(f)
    End Sub

    ' A layout chosen by hand loads its fields in order and its template; a product without its own label fills them.
    <Fact>
    Public Sub LayoutEProdutoEscolhidosEnchemC1F2()
        ' Stored as plain text with vIsConvertZPL at 0, so the template is taken as it is.
        Const zpl = "^XA^FD@N@^FS^FD@M@^FS^FD@V@^FS^XZ"
        Sql("insert into OpcoesForm (idOpcoesForm,IdLinhaProd) values (7401,74)",
            "insert into etiquetas (idEtiquetas,nome,CodZPL) values (7401,'Layout 7401','" & zpl & "')",
            "insert into etiquetasMov (idEtiquetas,campo,campoTipo,formato,origem,campoInterno,campoZPL) values (7401,'Nome','String','','produtos','Descricao3','@N@'),(7401,'Marca','String','','produtos','marca','@M@')," &
            "(7401,'Validade','DateTime','yyyyMMdd','produtos','validade','@V@'),(7401,'Cor','String','','produtos','cor','@C@')",
            "insert into Produtos (idProduto,Descricao3,validade,tipovalidade) values (7401,'Manteiga Teste',2,'dias')",
            "insert into dadosadd values (7401,'String','marca','Marca')", "insert into produtosdadosadd (idProduto,iddadosadd,valortext) values (7401,7401,'Dalnovio')")
        Dim f = Estacao(7401)
        Escolhe(f.CbEtiqueta, 7401)
        ' Row 0 is the header, so fields start at row 1, in the order their etiquetasMov rows were
        ' inserted.
        Assert.Equal({"Nome", "Marca", "Validade", "Cor"}, Enumerable.Range(1, f.C1F2.Rows.Count - 1).Select(Function(i) CStr(f.C1F2(i, "Campo"))))
        Assert.Equal(zpl, f.xCodigoZPLBruto.ToString)
        Escolhe(f.CbProduto, 7401)
        ' Validade is today plus the product's 2 'dias', formatted yyyyMMdd. The Cor field has no
        ' value on the product, so the field shows its campoInterno, "cor".
        Assert.Equal({"Manteiga Teste", "Dalnovio", Format(Now.AddDays(2), "yyyyMMdd"), "cor"}, Enumerable.Range(1, 4).Select(Function(i) CStr(f.C1F2(i, "dados"))))
        Fecha(f)
    End Sub

    ' With IsConverteZPL=1, a template stored as plain text cannot be decoded: the station shows the error.
    <Fact>
    Public Sub LayoutQueNaoDecodificaMostraOErro()
        Sql("insert into OpcoesForm (idOpcoesForm,IdLinhaProd) values (7601,76)", "insert into etiquetas (idEtiquetas,nome,CodZPL) values (7601,'Layout 7601','^XA^XZ')")
        Dim f = Estacao(7601)
        ' Set only after the station loads, so the failed decoding happens on the selection below.
        vIsConvertZPL = 1
        Escolhe(f.CbEtiqueta, 7601)
        vIsConvertZPL = 0
        Assert.Equal("", f.xCodigoZPLBruto.ToString)
        Assert.NotEqual("", f.LblError.Text)
        Fecha(f)
    End Sub
End Class
