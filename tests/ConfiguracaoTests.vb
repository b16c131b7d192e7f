Imports ZenveVan

Public Class ConfiguracaoTests
    <Fact>
    Public Sub SenhaCifradaVoltaComAMesmaChave()
        Dim c As New Encryption64
        Dim cifrada = c.Encrypt("segredo", "<ENCRYPTION_KEY>")
        Assert.NotEqual("segredo", cifrada)
        Assert.Equal("segredo", c.Decrypt(cifrada, "<ENCRYPTION_KEY>"))
        ' A wrong key does not throw: Decrypt gives back the marker "?!?", and Encrypt gives the
        ' same marker for the short key "curta".
        Assert.Equal("?!?", c.Decrypt(cifrada, "outrachave"))
        Assert.Equal("?!?", c.Encrypt("segredo", "curta"))
    End Sub

    <Fact>
    Public Sub ChaveGravadaELida()
        Dim arquivo = Application.StartupPath & "\Configuracao.xml"
        ' Deleting Configuracao.xml first means the key has never been written, so the first
        ' LeggeStr returns "?!?" and the writes below start from an empty file.
        If IO.File.Exists(arquivo) Then IO.File.Delete(arquivo)
        Assert.Equal("?!?", LeggeStr("Teste", "Chave"))
        Assert.True(ScriveStr("Teste", "Chave", "valor", "System.String"))
        Assert.Equal("valor", LeggeStr("Teste", "Chave"))
        Assert.True(SalvaImp("Teste", "Chave", "novo"))
        Assert.Equal("novo", LeggeStr("Teste", "Chave"))
        ' SalvaImp only changes a key that already exists: "Ausente" was never written, so it
        ' returns False.
        Assert.False(SalvaImp("Teste", "Ausente", "x"))
    End Sub
End Class

Public Class BancoTests
    <Fact>
    Public Sub ConectarDBAbreOBancoConfigurado()
        Sql("delete from usuarios", "insert into usuarios (usuario, nivel) values ('ana', 4)")
        Dim c = Banco()
        Dim rs As New ADODB.Recordset
        rs.Open("select * from usuarios", c, 1, -1)
        Assert.Equal(1, rs.RecordCount)
        Assert.Equal(4, CInt(rs("NIVEL").Value))
        rs.Close()
        c.Close()
    End Sub
End Class
