' Prepares and prints pallet labels for the Mecalux flow, checks scanned labels against the
' selected order, and takes pending production-start requests from the database.
' CarregaDadosParaMecalux reads a production row and its product and marks the row as seen by
' Mecalux. It then has CriaArquivoXML_Mecalux build the pallet XML, writes that XML to
' vPastaMecalux, and sends a ZPL label to BackPrinter_DoWork. The product texts reach the label
' through the form-level fields vEtiquetaPLM, vCodigoPLM, vDesc1PLM and vDesc2PLM, so they must be
' set before the label is built. TimerStartProd drives GetStartProducao, which claims a request,
' loads the lists, logs its user in through EntraUsuario and presses Start.
Partial Public Class FrmMain
#Region "Mecalux"
  ''' <summary>
  ''' Returns False only when the label or clean-up block throws. A failed XML build or file write
  ''' shows in LblError, and the function still prints and returns True.
  ''' </summary>
  Private Function CarregaDadosParaMecalux(eptIdProducao As Long, eptQuant As Integer, eptTipo As String) As Boolean
    Dim xsql As String = ""
    Dim xcon As ADODB.Connection

    Dim Xcodigo As String = ""
    Dim xLote As String = ""
    Dim xVenc As String = ""
    Dim xSerialeGerado As String = "000000000000000000"
    Dim xserialePallet As String = ""
    Dim idProduto As Long
    xcon = New ADODB.Connection
    xcon = ConectarDB()
    Dim rst As New ADODB.Recordset
    Dim xCodigoLetto As String = ""
    rst = New ADODB.Recordset
    xsql = "select LoteProd,VencProd,Xcodigo,xLinhaMecalux,idProduto,Etiqueta from producao where idproducao = " & Str(eptIdProducao)
    rst.Open(xsql, xcon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
    If rst.RecordCount > 0 Then
      ' The line is "xCodigo|LoteProd|VencProd|xLinhaMecalux" plus CRLF. For example P1, L5, V9
      ' and 3 give "P1|L5|V9|3" and a line break, and a null column gives an empty field.
      xCodigoLetto = xCodigoLetto & IIf(IsDBNull(rst.Fields("xCodigo").Value), "", rst.Fields("xCodigo").Value) & "|"
      xCodigoLetto = xCodigoLetto & IIf(IsDBNull(rst.Fields("LoteProd").Value), "", rst.Fields("LoteProd").Value) & "|"
      xCodigoLetto = xCodigoLetto & IIf(IsDBNull(rst.Fields("VencProd").Value), "", rst.Fields("VencProd").Value) & "|"
      xCodigoLetto = xCodigoLetto & IIf(IsDBNull(rst.Fields("xLinhaMecalux").Value), "", rst.Fields("xLinhaMecalux").Value) & vbCrLf
      idProduto = IIf(IsDBNull(rst.Fields("idProduto").Value), 0, rst.Fields("idProduto").Value)
      vEtiquetaPLM = IIf(IsDBNull(rst.Fields("Etiqueta").Value), "", rst.Fields("Etiqueta").Value)


    Else
      ' This text contains no "|", so the check further down skips the XML step when the
      ' production row is missing.
      xCodigoLetto = "NO READ" & vbCrLf
      idProduto = 0
      vEtiquetaPLM = ""
    End If
    rst.Close()
    rst = Nothing
    ' The row is flagged as seen before the XML is built, so a failed build still leaves
    ' vistomecalux = 1.
    xsql = "update producao set vistomecalux = 1 where idproducao = " & Str(eptIdProducao)
    xcon.Execute(xsql)
    rst = New ADODB.Recordset
    ' With no production row idProduto is 0, and when no product row matches, the three label
    ' texts are cleared.
    xsql = "select Descricao,Descricao2,Codigo from produtos where idProduto = " & Str(idProduto)
    rst.Open(xsql, xcon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
    If rst.RecordCount > 0 Then
      vCodigoPLM = IIf(IsDBNull(rst.Fields("Codigo").Value), "", rst.Fields("Codigo").Value)
      vDesc1PLM = IIf(IsDBNull(rst.Fields("Descricao").Value), "", rst.Fields("Descricao").Value)
      vDesc2PLM = IIf(IsDBNull(rst.Fields("Descricao2").Value), "", rst.Fields("Descricao2").Value)
    Else
      vDesc2PLM = ""
      vDesc1PLM = ""
      vCodigoPLM = ""
    End If
    rst.Close()
    rst = Nothing
    If xCodigoLetto <> "NO READ" Then

      Dim xcodiceSev As String = ""
      Dim xidtab_In As String = ""
      Dim xidreg_In As String = ""
      Dim xvalore_In As String = ""
      If xCodigoLetto.Contains("|") Then
        Dim Codigos As String() = Split(xCodigoLetto, "|")
        ' Split gives four parts for a complete line. With fewer, the four values stay empty and
        ' the XML is still built from them.
        If Codigos.Length > 3 Then
          xcodiceSev = Codigos(0)
          xidtab_In = Codigos(1)
          xidreg_In = Codigos(2)
          xserialePallet = Codigos(3)
        End If
        ' LoteProd goes in as the lot and VencProd as the date. The unit is always "CX", and
        ' eptTipo becomes the status.
        Dim xarq As ArquivoMecaLux = CriaArquivoXML_Mecalux(xcodiceSev, eptQuant, "CX", xidtab_In, xidreg_In, eptTipo)
        If xarq.xError = "" Then
          ' The serial exists once the XML is built, so the label carries it even when the file
          ' cannot be written. A failed build or write is shown in LblError; after a failed
          ' build the serial stays at eighteen zeros.
          xSerialeGerado = xarq.xSerial
          Try
            ' The file is named ASN01, then the current time as yyyyMMddHHmmss, then "000.xml".
            ' For example, 14:05:09 on a given day ends in "140509000.xml".
            Dim sw As New System.IO.StreamWriter(vPastaMecalux & "\ASN01" & Format(Now.Year, "0000") & Format(Now.Month, "00") & Format(Now.Day, "00") & Format(Now.Hour, "00") & Format(Now.Minute, "00") & Format(Now.Second, "00") & "000.xml")
            sw.Write(xarq.xXML)
            sw.Close()
          Catch ex As Exception
            LblError.Text = ex.Message
          End Try
        Else
          LblError.Text = xarq.xError
        End If

      End If

    End If
    Try
      Dim xdatHoraini As DateTime = Now
      ' The worker gets its own copy of the label. While it is still busy with the previous
      ' one, this label prints here, after that one.
      xSerialePalletMecalux = xSerialeGerado
      ' The eighteen-nines mark in the template takes the serial, and the @...@ tags take the
      ' label, code, descriptions and second description.
      Dim xZPLPallet As String = vZPLEtiquetaPallet.Replace("999999999999999999", xSerialePalletMecalux).Replace("@barcode@", vEtiquetaPLM).Replace("@produto@", vCodigoPLM & " - " & vDesc1PLM).Replace("@produto2@", vDesc2PLM)
      If Not BackPrinter.IsBusy Then
        BackPrinter.RunWorkerAsync(xZPLPallet)
      Else
        BackPrinter_DoWork(BackPrinter, New System.ComponentModel.DoWorkEventArgs(xZPLPallet))
      End If


      ' The connection opened at the start stays open through every step above and is closed only
      ' here or in the handler below.
      xcon.Close()
      xcon = Nothing
      Return True
    Catch ex As Exception
      ' Closes the connection if it still exists, and returns False either way.
      If Not IsNothing(xcon) Then
        xcon.Close()
        xcon = Nothing
        Return False
      End If
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Builds the pallet XML. The serial is the idMecaLux of the placeholder row that this
  ''' connection inserts, so the insert must come first. Callers treat an empty xError as success.
  ''' </summary>
  Private Function CriaArquivoXML_Mecalux(eptCodigo As String, eptQuant As Integer, eptUM As String, eptLote As String, eptdata As String, eptStatus As String) As ArquivoMecaLux
    ' xError is set to "" at the start, so callers can test it without a Nothing check. xSerial
    ' and xXML stay unset unless every step succeeds.
    Dim xArquivo As ArquivoMecaLux
    xArquivo.xError = ""
    Dim xcon As ADODB.Connection
    Dim xsql As String
    Try
      xcon = ConectarDB()
      ' The inserted row holds only the timestamp until the update below fills the remaining
      ' columns.
      xsql = "insert into mecalux (DataHora) VALUES ('" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "')"
      xcon.Execute(xsql)
      Dim rst As ADODB.Recordset
      rst = New ADODB.Recordset
      ' LAST_INSERT_ID is MySQL's per-connection value, so inserts from other terminals do not
      ' change the id read here.
      xsql = "select idMecaLux from MecaLux where idMecaLux = LAST_INSERT_ID()"
      rst.Open(xsql, xcon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
      Dim idMecalux As Long = rst.Fields("idMecaLux").Value
      rst.Close()
      rst = Nothing
      xsql = "update MecaLux set codigo = '" & DoubleApice(eptCodigo) & "',quant = " & Str(eptQuant) & ",um = '" & DoubleApice(eptUM) & "',lote = '" & DoubleApice(eptLote) & "',vencimento = '" & DoubleApice(eptdata) & "',StaStatus = '" & DoubleApice(eptStatus) & "' where idMecaLux = " & Str(idMecalux)
      xcon.Execute(xsql)
      Dim xXML As String = vXMLPalletIncompleto
      ' The id is left-padded to 18 digits. For example, 42 gives "000000000000000042", the same
      ' text later returned as xSerial.
      xXML = xXML.Replace("@serial@", Format(idMecalux, "000000000000000000"))
      xXML = xXML.Replace("@codigo@", eptCodigo)
      ' The quantity is padded to at least two digits: 5 gives "05" and 120 stays "120".
      xXML = xXML.Replace("@quant@", Format(eptQuant, "00"))
      xXML = xXML.Replace("@um@", eptUM)
      xXML = xXML.Replace("@lote@", eptLote)
      ' A fixed midnight UTC time is appended, so eptdata must already be a date in the form the
      ' XML expects.
      xXML = xXML.Replace("@data@", eptdata & "T00:00:00Z")
      xXML = xXML.Replace("@status@", eptStatus)
      ' A copy of the finished XML is kept in MecaluxXML under the same id as its serial.
      xsql = "insert into MecaluxXML (idMecaLux,CodXML) values (" & Str(idMecalux) & ",'" & DoubleApice(xXML) & "')"
      xcon.Execute(xsql)
      xcon.Close()
      xcon = Nothing
      xArquivo.xSerial = Format(idMecalux, "000000000000000000")

      xArquivo.xXML = xXML
      Return xArquivo
    Catch ex As Exception
      xArquivo.xError = ex.Message
      If Not IsNothing(xcon) Then xcon.Close()
      Return xArquivo
    End Try
  End Function

  ''' <summary>
  ''' Prints the label passed in e.Argument, one at a time. With vIsPrinterManual = 1, "_IP" sends
  ''' the label to the manual printer's IP, "_NOPRINT" prints nothing, and any other value is a
  ''' printer name.
  ''' </summary>
  Private Sub BackPrinter_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackPrinter.DoWork
    ' The lock serializes the worker and the direct call made when the worker is busy, so two
    ' labels never reach the printer at the same time.
    SyncLock BackPrinter
      If vIsPrinterManual = 1 Then
        If vPrinterManual = "_IP" Then
          EnviaZebra(e.Argument, vPrinterManualIP, vPrinterManualPorta)
        ElseIf vPrinterManual = "_NOPRINT" Then
          Return
        Else
          ImprimeZPL(e.Argument, vPrinterManual)
        End If
      Else
        ' In automatic mode vPrinterDireta = 1 sends the raw ZPL to vIpZebra1 on vPortaZebra1. Any
        ' other value prints through the printer named vPrinterZebra1.
        If vPrinterDireta = 1 Then
          EnviaZebra(e.Argument, vIpZebra1, vPortaZebra1)
        Else
          ImprimeZPL(e.Argument, vPrinterZebra1)
        End If
      End If
    End SyncLock
  End Sub

#Region "Conferencia Mecalux"
  ''' <summary>
  ''' Returns "PROD_DIF" when the label's product differs from the selected order's, "ERRO" on a
  ''' database error, and otherwise "OK".
  ''' </summary>
  Private Function ConfereRGMecalux(eptCodigoLido As String) As String
    Dim xsql As String = ""
    Dim xcon As New ADODB.Connection
    Try
      xcon = ConectarDB()
      Dim rst As ADODB.Recordset
      rst = New ADODB.Recordset
      ' The product of the order in vOrdemSel is 0 when the order is missing or has no product.
      xsql = "select idProduto from ordemprod where idordemprod = " & Str(vOrdemSel)
      rst.Open(xsql, xcon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
      Dim xidProdutoOP As Long
      If rst.RecordCount > 0 Then
        xidProdutoOP = IIf(IsDBNull(rst.Fields("idProduto").Value), 0, rst.Fields("idProduto").Value)
      Else
        xidProdutoOP = 0
      End If
      rst.Close()
      rst = Nothing
      rst = New ADODB.Recordset
      ' An unknown label also gives product 0. It therefore matches an order with no product, and
      ' the update then changes no row but still returns "OK".
      xsql = "select Etiqueta,IdProduto from Producao where Etiqueta = '" & DoubleApice(eptCodigoLido) & "'"
      rst.Open(xsql, xcon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
      Dim xidProdutoCodigoLido As Long
      If rst.RecordCount > 0 Then
        xidProdutoCodigoLido = IIf(IsDBNull(rst.Fields("idProduto").Value), 0, rst.Fields("idProduto").Value)
      Else
        xidProdutoCodigoLido = 0
      End If
      rst.Close()
      rst = Nothing
      If xidProdutoCodigoLido <> xidProdutoOP Then
        xcon.Close()
        xcon = Nothing
        Return "PROD_DIF"
      End If
      Try
        xcon.BeginTrans()
        ' Records the read code and time, sets Conferido = 1 and links the label to the pallet in
        ' xIdPalletSel.
        xsql = "update producao set leituraBarcode = '" & DoubleApice(eptCodigoLido) & "',DataHoraLeitura = '" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "',Conferido = 1,idPallet = " & Str(xIdPalletSel) & " where Etiqueta = '" & DoubleApice(eptCodigoLido) & "'"
        xcon.Execute(xsql)
        xcon.CommitTrans()
      Catch ex As Exception
        ' Undoes the update, shows the error and logs it under the current user before returning
        ' "ERRO".
        xcon.RollbackTrans()
        LblError.Text = ex.Message
        If Not IsNothing(xcon) Then
          xcon.Close()
          xcon = Nothing
          RegistraLog("", "Confere RG " & eptCodigoLido, ex.Message, vUtente)
          Return "ERRO"
        Else
          RegistraLog("", "Confere RG " & eptCodigoLido, ex.Message, vUtente)
          Return "ERRO"
        End If
      End Try
      xcon.Close()
      xcon = Nothing
      Return "OK"
    Catch ex As Exception
      LblError.Text = ex.Message
      If Not IsNothing(xcon) Then
        xcon.Close()
        xcon = Nothing
        Return "ERRO"
      End If
      Return "ERRO"
    End Try

  End Function
#End Region
#End Region
  Private Sub BtCarregaMov_Click(sender As Object, e As EventArgs) Handles BtCarregaMov.Click
    ' xxIsVerDados is True only while CarregaDadosReport runs from this button.
    xxIsVerDados = True
    CarregaDadosReport()
    xxIsVerDados = False
  End Sub

  Private Sub BtRejeito_CheckedChanged(sender As Object, e As EventArgs) Handles BtRejeito.CheckedChanged


  End Sub

  Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
    ' Saves output 4's delay and duration under keys suffixed with xxTag, then hides the button
    ' until one of the values changes again.
    SalvaImp("Conexoes", "AtrasoSaida04_" & xxTag.ToString, NumAtrasoS4.Value)
    SalvaImp("Conexoes", "TempoSaida04_" & xxTag.ToString, NumTempoS4.Value)
    Button8.Visible = False
  End Sub

  Private Sub NumTempoS4_ValueChanged(sender As Object, e As EventArgs) Handles NumTempoS4.ValueChanged
    Button8.Visible = True
  End Sub

  Private Sub NumAtrasoS4_ValueChanged(sender As Object, e As EventArgs) Handles NumAtrasoS4.ValueChanged
    Button8.Visible = True
  End Sub
#Region "varie"
  ''' <summary>
  ''' Sends the text plus a carriage return as one ASCII datagram to vIpBalanca on
  ''' vPortaEnvioBalancaUDP. Parse throws if vIpBalanca is not a valid address.
  ''' </summary>
  Private Sub EnviaDadosBalancaUDP(eptDados As String)
    Dim xIp As System.Net.IPAddress
    Dim xPorta As Integer
    Dim bytSend As Byte() = New Byte() {}
    Dim xUdp As New System.Net.Sockets.UdpClient
    xIp = System.Net.IPAddress.Parse(vIpBalanca)
    xPorta = vPortaEnvioBalancaUDP
    xUdp.Connect(xIp, xPorta)
    bytSend = System.Text.Encoding.ASCII.GetBytes(eptDados & vbCr)
    Dim xret As Integer = xUdp.Send(bytSend, bytSend.Length)
    xUdp.Close()
  End Sub
#End Region
  Private Sub BackEnviaBalanca_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackEnviaBalanca.DoWork
    ' A carriage return is appended here and another in EnviaDadosBalancaUDP, so the datagram ends
    ' with two.
    EnviaDadosBalancaUDP(xxxDadosBalanca & vbCr)
  End Sub

  Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
    ' Timer2 acts as a one-shot: it enables BotaoProducao again and then stops itself.
    BotaoProducao.Enabled = True
    Timer2.Enabled = False
  End Sub

  Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
    C1Peso2.Value = 5.576
  End Sub

  ''' <summary>
  ''' Pulses output C. It waits vAtrasoSaida03 ms, switches the output on, holds it for
  ''' vTempoSaida03 ms, then switches it off.
  ''' </summary>
  Private Sub BackSaida03_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackSaida03.DoWork
    Threading.Thread.Sleep(vAtrasoSaida03)
    If vIsPortaSerialPlaca = 1 Then
      ' Mode 1 sends "C" to switch on and "c" to switch off over the serial board. Nothing is sent
      ' while the port is closed.
      If serialPort3.IsOpen Then
        serialPort3.Write("C")
      End If
    ElseIf vIsPortaSerialPlaca = 2 Then
      ' Mode 2 sets xSaidas(3), the index of "C", for the output polling to pick up. Any other
      ' mode only waits.
      xSaidas(TransformaSaida("C")) = True
    End If
    Threading.Thread.Sleep(vTempoSaida03)
    If vIsPortaSerialPlaca = 1 Then
      If serialPort3.IsOpen Then
        serialPort3.Write("c")
      End If
    ElseIf vIsPortaSerialPlaca = 2 Then
      xSaidas(TransformaSaida("C")) = False
    End If

  End Sub

  Private Sub TimerVerOP_Tick(sender As Object, e As EventArgs) Handles TimerVerOP.Tick
    ' One-shot timer: it clears xVerTodasOPs and stops.
    xVerTodasOPs = False
    TimerVerOP.Enabled = False
  End Sub

  Private Sub GetStartProducao()
    Dim vconta As Integer
    Dim xsql As String
    Dim xcon As New ADODB.Connection
    Dim xidStartProducao As Long
    Try
      xcon = ConectarDB()
      Dim rst As New ADODB.Recordset
      ' Takes the oldest pending request (status 1) for this line. The request's order must have
      ' status 1 or 2 and an order date no later than today.
      xsql = "SELECT startproducao.idStartProducao,startproducao.IdOrdemProd,startproducao.Usuario FROM startproducao inner join OrdemProd on startproducao.idordemprod = ordemprod.idOrdemProd where statusExecucao = 1 and idLinhaProd = " & Str(vIdLinhaProd) & " and OrdemProd.idStatusOp >= 1 and OrdemProd.idStatusOP <=2 and OrdemProd.DataOP <= '" & Format(Now, "yyyy-MM-dd") & " 23:59:59' order by startproducao.datahora limit 1"
      rst.Open(xsql, xcon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
      Dim xIdOrdemProd As Long
      Dim xUser As String
      If rst.RecordCount > 0 Then
        xidStartProducao = IIf(IsDBNull(rst.Fields("idStartProducao").Value), 0, rst.Fields("idStartProducao").Value)
        xIdOrdemProd = IIf(IsDBNull(rst.Fields("IdOrdemProd").Value), 0, rst.Fields("IdOrdemProd").Value)
        xUser = IIf(IsDBNull(rst.Fields("usuario").Value), "", rst.Fields("usuario").Value)
      Else
        xidStartProducao = 0
        xIdOrdemProd = 0
        xUser = ""
      End If
      rst.Close()
      rst = Nothing
      If xidStartProducao > 0 Then
        ' Setting status 2 before loading keeps the next timer tick from picking the same
        ' request again. If a later step throws before the start, the request goes back to 1.
        xsql = "update startproducao set StatusExecucao = 2 where idStartProducao = " & Str(xidStartProducao)
        xcon.Execute(xsql)
        ' Polling stops here while the request is loaded and started.
        TimerStartProd.Enabled = False
        CarregaOrdemProd()
        CarregaEtiquetas()
        CarregaProdutos()
        rst = New ADODB.Recordset
        ' If the request's user has no row, the user already logged in stays.
        xsql = "select * from usuarios where usuario = '" & DoubleApice(xUser) & "'"
        rst.Open(xsql, xcon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
        If rst.RecordCount > 0 Then
          EntraUsuario(xUser, rst)
        End If
        rst.Close()
        rst = Nothing
        ' Each item is selected in turn until its Valor matches. If none matches, the last item
        ' remains selected and Start still runs.
        For vconta = 0 To CbOrdemProd.Items.Count - 1
          CbOrdemProd.SelectedIndex = vconta
          If CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor = xIdOrdemProd Then
            Exit For
          End If
        Next
        BtStart_Click(Nothing, Nothing)
      End If
      xcon.Close()
      xcon = Nothing
    Catch ex As Exception
      ' The error is shown. A request that did not start goes back to pending and polling
      ' resumes.
      LblError.Text = ex.Message
      Try
        If xidStartProducao > 0 And BtStart.Text = "Start" Then
          TimerStartProd.Enabled = True
          Consulta(xcon, "update startproducao set StatusExecucao = 1 where idStartProducao = ?", xidStartProducao)
        End If
        xcon.Close()
      Catch
        ' Only the clean-up failed here; the error above is already shown.
      End Try
    End Try
  End Sub
  ''' <summary>
  ''' Logs in xUser with the nivel of its usuarios row (rst).
  ''' </summary>
  Private Sub EntraUsuario(ByVal xUser As String, ByVal rst As ADODB.Recordset)
    ' Reads the nivel column, so rst must be positioned on a row. A null level counts as 0.
    vNivel = IIf(IsDBNull(rst.Fields("nivel").Value), 0, rst.Fields("nivel").Value)
    vUtente = xUser
    BtLogin.Text = "Logout"
    BtLogin.Image = My.Resources.lock_open
    LblUser.Text = vUtente
    ' Level 4 or higher enables both setting groups.
    If vNivel >= 4 Then
      GroupBox1.Enabled = True
      GroupBox2.Enabled = True
    Else
      GroupBox1.Enabled = False
      GroupBox2.Enabled = False
    End If
  End Sub
  Private Sub LoginUsuario(ByVal xUser As String)
    Dim con As ADODB.Connection = ConectarDB()
    ' The name is sent as a parameter. A cancelled InputBox gives "", which normally finds no
    ' user.
    Dim rst As ADODB.Recordset = Consulta(con, "select nivel from usuarios where usuario = ?", xUser)
    If rst.EOF Then
      MsgBox("Usuario nao cadastrado", MsgBoxStyle.Critical)
    Else
      EntraUsuario(xUser, rst)
    End If
    con.Close()
  End Sub
  ''' <summary>
  ''' Login asks for the user; Logout returns to the "Sistema" user at level 0 that FrmMain_Load sets.
  ''' </summary>
  Private Sub BtLogin_Click(sender As Object, e As EventArgs) Handles BtLogin.Click
    ' The button text records the state: "Logout" means a user is logged in.
    If BtLogin.Text = "Logout" Then
      vUtente = "Sistema"
      vNivel = 0
      LblUser.Text = vUtente
      BtLogin.Text = "Login"
      BtLogin.Image = My.Resources.lock
      GroupBox1.Enabled = False
      GroupBox2.Enabled = False
    Else
      LoginUsuario(InputBox("Usuario"))
    End If
  End Sub
  Private Sub TimerStartProd_Tick(sender As Object, e As EventArgs) Handles TimerStartProd.Tick
    ' Polls for start requests only while production is stopped, that is while BtStart still shows
    ' "Start".
    If BtStart.Text = "Start" Then
      GetStartProducao()
    End If
  End Sub

  Private Sub LblUltimoPeso_Click(sender As Object, e As EventArgs) Handles LblUltimoPeso.Click

  End Sub

  Private Sub TextBoxBalanca01_Load(sender As Object, e As EventArgs)

  End Sub


  Private Sub TextBoxBalanca01_LeitorTextChanged(sender As Object, e As EventArgs)

  End Sub

  ''' <summary>
  ''' Keeps only digit characters. For example, "A12B3" gives "123", and an empty string gives "".
  ''' </summary>
  Private Function GetNumberStringa(eptString As String) As String
    Dim vconta As Integer
    Dim xret As String = ""
    Dim xchr As String

    ' Mid is 1-based, so the loop runs from 1 to Length and tests one character at a time.
    For vconta = 1 To eptString.Length
      xchr = Mid(eptString, vconta, 1)
      If IsNumeric(xchr) Then
        xret = xret & xchr
      End If
    Next
    Return xret
  End Function

End Class
