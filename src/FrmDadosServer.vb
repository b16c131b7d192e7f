''' <summary>
''' Edits the connection settings kept under the Conexoes section. Load fills each field from
''' LeggeStr, and Salvar writes the same seven keys back through SalvaImp, then closes the form. The
''' password is the one value stored encrypted with Encryption64, so it is decrypted on load and
''' encrypted on save. Cancelar closes without writing anything, so the stored settings stay as they
''' were.
''' </summary>
Public Class FrmDadosServer

    Private Sub FrmDadosServer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cripto64 As New Encryption64
        CbDatabaseTipo.Text = CStr(LeggeStr("Conexoes", "DatabaseTipo"))
        TxtIpServidor.Text = CStr(LeggeStr("Conexoes", "IpServidor"))
        TxtUserServidor.Text = CStr(LeggeStr("Conexoes", "UserServidor"))
        TxtBancoDeDados.Text = CStr(LeggeStr("Conexoes", "BancoDeDados"))
        TxtPortaMySQL.Text = CStr(LeggeStr("Conexoes", "PortaMySQL"))
        TxtDriverMySQL.Text = CStr(LeggeStr("Conexoes", "DriverMySQL"))
        ' Decrypt uses the same key string as the Encrypt call in BtSalvar_Click; if the two keys
        ' differ, a saved password cannot be read back.
        TxtPasswordMySQL.Text = cripto64.Decrypt(CStr(LeggeStr("Conexoes", "PasswordMySQL")), "<ENCRYPTION_KEY>")
    End Sub

    ''' <summary>
    ''' FrmIngresso_Load has written every key before this opens, so SalvaImp changes them in place.
    ''' vDataBaseTipo is read once before its loop, so it is set here too.
    ''' </summary>
    Private Sub BtSalvar_Click(sender As Object, e As EventArgs) Handles BtSalvar.Click
        Dim cripto64 As New Encryption64
        SalvaImp("Conexoes", "DatabaseTipo", CbDatabaseTipo.Text)
        SalvaImp("Conexoes", "IpServidor", TxtIpServidor.Text)
        SalvaImp("Conexoes", "UserServidor", TxtUserServidor.Text)
        SalvaImp("Conexoes", "BancoDeDados", TxtBancoDeDados.Text)
        SalvaImp("Conexoes", "PortaMySQL", TxtPortaMySQL.Text)
        SalvaImp("Conexoes", "DriverMySQL", TxtDriverMySQL.Text)
        SalvaImp("Conexoes", "PasswordMySQL", cripto64.Encrypt(TxtPasswordMySQL.Text, "<ENCRYPTION_KEY>"))
        vDataBaseTipo = CbDatabaseTipo.Text
        Me.Close()
    End Sub

    Private Sub BtCancelar_Click(sender As Object, e As EventArgs) Handles BtCancelar.Click
        Me.Close()
    End Sub

End Class
