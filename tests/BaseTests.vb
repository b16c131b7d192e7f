Imports System.Net
Imports System.Net.Sockets
Imports ZenveVan

''' <summary>
''' Several tests change module-level flags that every other test sees; tests run one at a time, so
''' each sets its flags back before ending.
''' </summary>
Public Class BaseTests
    <Fact>
    Public Sub AcentosViramEscapesZPL()
        ' At 0 a doubled backslash stays doubled and accented letters become backslash-hex
        ' escapes; at 1 the doubled backslash collapses to one.
        vISCarlValentin = 0
        Assert.Equal("^FD\80\C6o \82 a\\b \A1 \E0^FS", AlteraZPLAcentos("^FDÇão é a\\b í Ó^FS"))
        vISCarlValentin = 1
        Assert.Equal("^FD\80\C6o a\b^FS", AlteraZPLAcentos("^FDÇão a\\b^FS"))
        vISCarlValentin = 0
    End Sub

    <Fact>
    Public Sub ZPL300ViraZPL203()
        ' The expected numbers match scaling by 203/300 and rounding to nearest: ^PW812 gives 550,
        ' ^FT100,200 gives 68,135, font 28 gives 19, and bar height 80 gives 54.
        Dim zpl = String.Join(vbNewLine, "^XA", "^PW812", "^FT100,200^A0N,28,28^FH\^FDTexto^FS", "^FO30,60^GB300,3,3^FS", "^BY3,3,80^FT40,300^BCB,,N,N^FD123^FS", "^XZ")
        ' Line ends become |, and the trailing one shows a line end after ^XZ too.
        Assert.Equal("^XA|^PW550|^FT68,135^A0N,19,19^FH\^FDTexto^FS|^FO20,41^GB203,2,2^FS|^BY2,2,54^FT27,203^BCB,,N,N^FD123^FS|^XZ|",
                     ConvertZPL300To202(zpl).Replace(vbCr, "").Replace(vbLf, "|"))
    End Sub

    <Fact>
    Public Sub LogGravaNoArquivoDoDiaConformeONivel()
        Dim pasta = IO.Path.Combine(IO.Path.GetTempPath, "zvlog" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(pasta)
        Dim arq = pasta & "\log_" & Now.ToString("ddMMyyyy") & ".log"
        Dim s As New Serv
        ' With no settings file yet, this call creates LogDalnovio.xml and writes no line; the
        ' TRACE call after it is written.
        s.Logging(Serv.LogNivel.INFO, "primeira", pasta)
        Assert.True(IO.File.Exists(pasta & "\LogDalnovio.xml"))
        Assert.False(IO.File.Exists(arq))
        s.Logging(Serv.LogNivel.TRACE, "segunda", pasta)
        ' At Nivel INFO the DEBUG entry is dropped and the ERRO one kept, giving two lines.
        IO.File.WriteAllText(pasta & "\LogDalnovio.xml", "<LogDalnovio><Ativo>True</Ativo><Nivel>INFO</Nivel></LogDalnovio>")
        s.Logging(Serv.LogNivel.DEBUG, "terceira", pasta)
        s.Logging(Serv.LogNivel.ERRO, "quarta", pasta)
        Dim linhas = IO.File.ReadAllLines(arq)
        Assert.Equal(2, linhas.Length)
        Assert.EndsWith(" - TRACE{segunda}", linhas(0))
        Assert.EndsWith(" - ERRO{quarta}", linhas(1))
        IO.Directory.Delete(pasta, True)
    End Sub

    <Fact>
    Public Sub TextosDoServ()
        Dim s As New Serv, x = "<R><A>1</A><A>2</A></R>"
        ' False gives the first <A> and True the later one; a missing tag gives an empty string.
        Assert.Equal("1", s.TratamentoXML(x, "A", False))
        Assert.Equal("2", s.TratamentoXML(x, "A", True))
        Assert.Equal("", s.TratamentoXML(x, "B", False))
        Assert.Equal("d''agua", DoubleApice("d'agua"))
        Assert.Equal("", DoubleApice(DBNull.Value))
        ' Serv's version escapes as underscore plus lowercase hex, unlike the module's backslash
        ' form; TrataDecimal writes a comma and two decimals.
        Assert.Equal("_80_c6o _a1 _e0 _f8", s.AlteraZPLAcentos("Ção í Ó °"))
        Assert.Equal("12,50", s.TrataDecimal("12.5", 2))
    End Sub

    ' ResizeImageH bounds a wide image by its height and a tall one by its width, keeping the proportions.
    <Fact>
    Public Sub ResizeImageHMantemAProporcao()
        ' Each case is width, height, maximum width, maximum height: 1000x500 within 2000x250 is
        ' held by the height, halving to 500x250; 500x1000 within 250x2000 is held by the width.
        For Each caso In {({1000, 500, 2000, 250}, "500x250"), ({500, 1000, 250, 2000}, "250x500")}
            Using b As New Bitmap(caso.Item1(0), caso.Item1(1)), ms As New IO.MemoryStream
                b.Save(ms, Imaging.ImageFormat.Png)
                ms.Position = 0
                Dim r = ResizeImageH(ms, caso.Item1(2), caso.Item1(3))
                Assert.Equal(caso.Item2, r.Width & "x" & r.Height)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub SelecionaPalletAbreComAsColunasDoResx()
        Using f As New FrmSelecionaPallet
            Assert.Equal({"idPallet", "RGPallet", "qtCaixas"}, {f.C1F2(0, 1), f.C1F2(0, 2), f.C1F2(0, 3)})
        End Using
    End Sub

    <Fact>
    Public Sub ProducaoManualConfirmaOPesoComEnter()
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' pt-BR makes "12,5" read as 12.5; the culture is restored before the asserts so a failure
        ' cannot leave it set.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
        vQuantMaxManual = 5
        Dim f As New FrmProducaoManual With {.xxIsBalancaPresente = 1, .xxIsCOntrolaPeso = 1, .xxPrinterDireta = 1, .xxIpZebra1 = "127.0.0.1", .xxPortaZebra1 = 9101}
        f.Show()
        f.C1Peso.Text = "12,5"
        ' OnKeyPress is protected, so Enter is sent by reflection; confirming disposes the form
        ' and fills the globals checked below.
        Chama(f.C1Peso, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Threading.Thread.CurrentThread.CurrentCulture = cultura
        Assert.True(f.IsDisposed)
        Assert.Equal(12.5, vPesoManual)
        Assert.Equal({1, 1, 9101}, {vQuantManual, vIsPrinterManual, vPrinterManualPorta})
        Assert.Equal({"_IP", "127.0.0.1"}, {vPrinterManual, vPrinterManualIP})
        f = New FrmProducaoManual
        f.Show()
        ' A fresh form's Button1 resets the weight and the printer flag to 0, after the 12.5 and 1
        ' set above.
        f.Button1.PerformClick()
        Assert.Equal({0, 0}, {vPesoManual, vIsPrinterManual})
    End Sub

    Private Shared Function Roda(cmd As String, args As String) As String
        ' LC_ALL=C keeps lpstat's text in English for the "is running" match; reading starts
        ' before the wait so a full pipe cannot stall the child.
        Dim i As New ProcessStartInfo(cmd, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        i.EnvironmentVariables("LC_ALL") = "C"
        Dim p = Process.Start(i)
        Dim saida = p.StandardOutput.ReadToEndAsync()
        p.WaitForExit(10000)
        Return If(saida.Wait(1000), saida.Result, "")
    End Function

    <Fact>
    Public Sub ImprimeZPLEntregaAEtiquetaPelaFilaCups()
        ' Without CUPS installed the test returns and counts as passed.
        If Not IO.File.Exists("/usr/sbin/lpadmin") OrElse Not IO.File.Exists("/usr/sbin/cupsd") Then Return
        If Not Roda("lpstat", "-r").Contains("is running") Then
            Process.Start(New ProcessStartInfo("/usr/sbin/cupsd") With {.UseShellExecute = False}).WaitForExit(10000)
            Assert.True(Espera(Function() Roda("lpstat", "-r").Contains("is running"), 10))
        End If
        ' Port 0 takes a free port; the queue made next sends its jobs to this listener through
        ' CUPS's socket backend.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Roda("/usr/sbin/lpadmin", "-p ZvTeste -E -v socket://127.0.0.1:" & CType(l.LocalEndpoint, IPEndPoint).Port)
        Try
            ' Mono reads the printer list again only here, as FrmProducaoManual_Load does.
            Assert.True(Espera(Function() Printing.PrinterSettings.InstalledPrinters.Cast(Of String).Contains("ZvTeste"), 10))
            vIsAlteraZplAcentos = 1
            Assert.True(ImprimeZPL("^XA^FO20,20^A0N,30,30^FH\^FDLote 42 Açúcar^FS^XZ", "ZvTeste"))
            ' The connection is accepted only after ImprimeZPL returns, since CUPS delivers the
            ' job itself; the read loop ends when CUPS closes the socket.
            Dim t = l.AcceptTcpClientAsync()
            Assert.True(t.Wait(30000))
            Dim ns = t.Result.GetStream, recebido As New IO.MemoryStream, buf(4095) As Byte, n As Integer
            ns.ReadTimeout = 10000
            Do
                n = ns.Read(buf, 0, buf.Length)
                recebido.Write(buf, 0, n)
            Loop While n > 0
            t.Result.Close()
            ' Only the accented letters may change; every other byte must pass through the queue
            ' unchanged.
            Assert.Equal(Text.Encoding.ASCII.GetBytes("^XA^FO20,20^A0N,30,30^FH\^FDLote 42 A\87\A3car^FS^XZ"), recebido.ToArray)
        Finally
            vIsAlteraZplAcentos = 0
            l.Stop()
            Roda("/usr/sbin/lpadmin", "-x ZvTeste")
        End Try
    End Sub

    Private Shared Sub Grava(usuario As String, senha As String)
        ' Writes the connection keys FrmDadosServer reads, with the password given already
        ' encrypted.
        Dim kv = {"DatabaseTipo", "MySQL", "IpServidor", "127.0.0.1", "UserServidor", usuario, "BancoDeDados", xBancoDeDados, "PortaMySQL", "3306", "DriverMySQL", "{mysql odbc 5.1 driver}", "PasswordMySQL", senha}
        For i = 0 To kv.Length - 1 Step 2
            If LeggeStr("Conexoes", kv(i)) = "?!?" Then ScriveStr("Conexoes", kv(i), kv(i + 1)) Else SalvaImp("Conexoes", kv(i), kv(i + 1))
        Next
    End Sub

    <Fact>
    Public Sub DadosServerMostraEGravaAsConexoes()
        Dim c As New Encryption64, chave = "<ENCRYPTION_KEY>"
        ' Builds the test database first and sets xBancoDeDados, which Grava stores.
        Banco().Close()
        Grava("root", c.Encrypt("<DB_PASSWORD>", chave))
        Dim f As New FrmDadosServer
        f.Show()
        ' The form shows the password decrypted, so Grava must store it encrypted.
        Assert.Equal({"MySQL", "127.0.0.1", "root", "3306", "<DB_PASSWORD>"}, {f.CbDatabaseTipo.Text, f.TxtIpServidor.Text, f.TxtUserServidor.Text, f.TxtPortaMySQL.Text, f.TxtPasswordMySQL.Text})
        f.TxtUserServidor.Text = "operador"
        f.TxtPasswordMySQL.Text = "nova"
        f.BtSalvar.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal("operador", LeggeStr("Conexoes", "UserServidor"))
        Assert.NotEqual("nova", LeggeStr("Conexoes", "PasswordMySQL"))
        Assert.Equal("nova", c.Decrypt(LeggeStr("Conexoes", "PasswordMySQL"), chave))
        ' Puts the root login back for later tests that read these settings.
        Grava("root", c.Encrypt("<DB_PASSWORD>", chave))
    End Sub
End Class
