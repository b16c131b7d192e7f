Imports System.Net
Imports System.Net.Sockets
Imports ZenveVan

Public Class JuntarTests
    <Fact>
    Public Sub LoginAbreOsGruposELogoutVoltaAoSistema()
        ' Two users: level 4 and level 1.
        Sql("delete from usuarios", "insert into usuarios (usuario, nivel) values ('chefe', 4), ('op', 1)")
        Using f As New FrmMain
            Assert.False(f.GroupBox1.Enabled Or f.GroupBox2.Enabled)
            Chama(f, "LoginUsuario", "op")
            Assert.Equal(1, vNivel)
            ' Level 1 logs in but does not unlock GroupBox1.
            Assert.False(f.GroupBox1.Enabled)
            Chama(f, "LoginUsuario", "chefe")
            Assert.Equal("chefe", vUtente)
            Assert.Equal(4, vNivel)
            Assert.Equal("Logout", f.BtLogin.Text)
            Assert.True(f.GroupBox1.Enabled And f.GroupBox2.Enabled)
            ' With a user logged in, BtLogin's click logs out: the user becomes "Sistema" with
            ' level 0.
            Chama(f.BtLogin, "OnClick", EventArgs.Empty)
            Assert.Equal("Sistema", vUtente)
            Assert.Equal(0, vNivel)
            Assert.Equal("Login", f.BtLogin.Text)
            Assert.False(f.GroupBox1.Enabled Or f.GroupBox2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CliqueNaImpressoraDoC1F3ReimprimeAEtiquetaGuardada()
        Const zpl = "^XA^FDRG7^FS^XZ"
        Sql("delete from producao", "delete from producaotempzpl",
            "insert into producao (idProducao, Etiqueta) values (7, 'RG7')",
            "insert into producaotempzpl (idproducao, CodZPL) values (7, '" & Conversor.StringToBinary(zpl, " ") & "')")
        ' The stored template is encoded, so the flag makes the station decode it before sending;
        ' it is reset in Finally.
        vIsConvertZPL = 1
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Try
            Using f As New FrmMain
                f.vPrinterDireta = 1 : f.vIpZebra1 = "127.0.0.1" : f.vPortaZebra1 = CType(l.LocalEndpoint, IPEndPoint).Port
                ' Two rows: the header and one data row holding RG7.
                f.C1F3.Rows.Count = 2
                f.C1F3(1, "RG") = "RG7"
                Chama(f.C1F3, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 25, 0))
                Chama(f.C1F3, "OnClick", EventArgs.Empty)
            End Using
            ' The station has already connected to the printer listener; ReadToEnd gets the whole
            ' template once the sender closes.
            Assert.True(l.Pending)
            Using c = l.AcceptTcpClient(), r As New IO.StreamReader(c.GetStream)
                c.ReceiveTimeout = 2000
                Assert.Equal(zpl, r.ReadToEnd)
            End Using
        Finally
            l.Stop()
            vIsConvertZPL = 0
        End Try
    End Sub

    <Fact>
    Public Sub QuadrosDaBalancaBigBagChegamAoTextBox3()
        Using f As New FrmMain
            ' Frames sit between Chr(2) and Chr(3). "+12.5kg" comes out as "125", digits only, and
            ' a frame split across two appends ("00" then "7") is still joined into "007".
            f.TxtSerialBag.AppendText(Chr(2) & "+12.5kg" & Chr(3) & Chr(2) & "00")
            f.TxtSerialBag.AppendText("7" & Chr(3))
            Assert.Equal({"125", "007", ""}, f.TextBox3.Lines)
        End Using
    End Sub
End Class
