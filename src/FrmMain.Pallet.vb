' Undoes the check of single labels (RGs), lists a pallet's units, reprints stored ZPL labels,
' closes pallets, listens for a UDP scale and pulses output D. Both reversal paths (Button6 on
' C1F3, the column-0 image on C1F6) confirm, call EstornoRG, then reload with CarregaDadosReport
' and log. Selecting a pallet row in C1F4 fills C1F6 through CarregaRgPallets. FinalizarPallet
' stores the ZPL that ReimprimeEtiqueta later reads back. BtStart.Text acts as shared run state:
' reversal and pallet loading only proceed while it reads "Start".
Imports System.ServiceProcess

Imports ADODB
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data.OleDb
Imports ZenveVan.ModuloSupervisorio
Imports System.Net
Imports System.Net.Sockets
Imports C1.Win.C1FlexGrid

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns nothing and reports every outcome by message box, so callers cannot tell success
    ''' from failure. When vIsEstocar is 1, the label must exist in Estoque, and both tables are
    ''' reset only if Conferido there is 1. A Conferido of 0 or null writes nothing and shows no
    ''' message. In any other mode only producao is reset, with no existence check, so an unknown
    ''' label updates zero rows silently.
    ''' </summary>
    Private Sub EstornoRG(ByVal eptCodigoLido As String)
        Dim vQuery As String = ""
        Dim cn As New ADODB.Connection
        Dim rec As ADODB.Recordset
        Try
            cn = ConectarDB()
            If vIsEstocar = 1 Then
                rec = New ADODB.Recordset
                vQuery = "select Etiqueta,Conferido from Estoque where Etiqueta = '" & DoubleApice(eptCodigoLido) & "'"
                rec.Open(vQuery, cn, CursorTypeEnum.adOpenKeyset)
                ' The keyset cursor is what makes RecordCount a real row count here; a
                ' forward-only cursor would not give one.
                If rec.RecordCount = 0 Then
                    rec.Close()
                    rec = Nothing
                    rec = New ADODB.Recordset
                    ' EstoqueVendido is consulted only to choose between the two error messages;
                    ' the label is never changed in either case.
                    vQuery = "select  Etiqueta from EstoqueVendido where Etiqueta = '" & DoubleApice(eptCodigoLido) & "'"
                    rec.Open(vQuery, cn, CursorTypeEnum.adOpenKeyset)
                    If rec.RecordCount > 0 Then
                        cn.Close()
                        cn = Nothing
                        MsgBox("RG ja vendido", MsgBoxStyle.Critical)
                        Exit Sub
                    End If
                    cn.Close()
                    cn = Nothing
                    MsgBox("RG nao existe", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                ' A null Conferido is read as 0, so only an explicit 1 leads to the reset.
                If IIf(IsDBNull(rec.Fields("Conferido").Value), 0, rec.Fields("conferido").Value) = 1 Then
                    Try
                        ' Both updates run in one transaction, so Estoque and producao cannot
                        ' disagree; a failure rolls back both, logs and exits.
                        cn.BeginTrans()
                        vQuery = "update Estoque set Conferido = 0 where Etiqueta = '" & DoubleApice(eptCodigoLido) & "'"
                        cn.Execute(vQuery)
                        ' leituraBarcode is cleared to an empty string together with Conferido,
                        ' not set to null.
                        vQuery = "update producao set leituraBarcode = '',Conferido = 0 where Etiqueta = '" & DoubleApice(eptCodigoLido) & "'"
                        cn.Execute(vQuery)
                        cn.CommitTrans()
                    Catch ex As Exception
                        cn.RollbackTrans()
                        rec.Close()
                        rec = Nothing
                        If Not IsNothing(cn) Then
                            cn.Close()
                            cn = Nothing
                        End If
                        ' Only a failed update is written through RegistraLog; errors caught by
                        ' the outer handler are only shown.
                        RegistraLog("", "Estorno RG " & eptCodigoLido, ex.Message, vUtente)
                        MsgBox(ex.Message, MsgBoxStyle.Critical)
                        Exit Sub
                    End Try
                End If
                rec.Close()
                rec = Nothing
            Else
                Try
                    cn.BeginTrans()
                    vQuery = "update producao set leituraBarcode = '',Conferido = 0 where Etiqueta = '" & DoubleApice(eptCodigoLido) & "'"
                    cn.Execute(vQuery)
                    cn.CommitTrans()
                Catch ex As Exception
                    cn.RollbackTrans()
                    If Not IsNothing(cn) Then
                        cn.Close()
                        cn = Nothing
                    End If
                    RegistraLog("", "Estorno RG " & eptCodigoLido, ex.Message, vUtente)
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit Sub
                End Try
            End If
            cn.Close()
            cn = Nothing

        Catch ex As Exception
            If Not IsNothing(cn) Then
                cn.Close()
                cn = Nothing
            End If
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' A minimum vNivel of 4 is enforced only while LiberarBotaoEstorno is 0; any other value lets
    ''' every user reverse. The selected C1F3 row's column 3 supplies the label.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        If LiberarBotaoEstorno = 0 Then
            If vNivel < 4 Then
                MsgBox("Usuario nao habilitado", MsgBoxStyle.Critical)
                Exit Sub
            End If
        End If
        If BtStart.Text = "Stop" Then
            MsgBox("E necessario parar a producao para o estorno", MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' Row 0 is the header, so a count of 1 means no data row exists.
        If C1F3.Rows.Count <= 1 Then
            MsgBox("Selecionar um RG", MsgBoxStyle.Critical)
            Exit Sub
        End If
        Dim vCodigoEstorno As String
        Dim vResposta As Integer

        vCodigoEstorno = C1F3(C1F3.RowSel, 3)
        vResposta = MsgBox("Tem certeza que voce quer estornar o RG: " & vCodigoEstorno, MsgBoxStyle.Critical + MsgBoxStyle.YesNo)

        If vResposta <> vbYes Then
            Exit Sub
        End If

        EstornoRG(vCodigoEstorno)
        ' Reload and log run even when EstornoRG ended on an error message, because it gives no
        ' result back.
        Call CarregaDadosReport()

        RegistraLog("Estorno", "", "Estorno do RG: " & vCodigoEstorno, vUtente)

    End Sub

    ''' <summary>
    ''' Resolves RGPallet to idPallet, then lists that pallet's Producao rows for the order selected
    ''' in CbOrdemProd, oldest DataHora first. An unknown RGPallet returns before C1F6 is touched,
    ''' so the rows of the previous pallet stay visible. A null idPallet becomes 0 and lists rows
    ''' stored with idPallet 0.
    ''' </summary>
    Private Sub CarregaRgPallets(ByVal RGPallet As String)
        Dim rsPallet As ADODB.Recordset
        Dim cn As ADODB.Connection
        Dim idPallet As Long
        Dim vQuery As String

        cn = ConectarDB()

        rsPallet = New ADODB.Recordset
        vQuery = "select idPallet from Pallet where RGPallet = '" & DoubleApice(RGPallet) & "'"
        rsPallet.Open(vQuery, cn, CursorTypeEnum.adOpenKeyset)
        If rsPallet.RecordCount > 0 Then
            idPallet = IIf(IsDBNull(rsPallet.Fields("idPallet").Value), 0, rsPallet.Fields("idPallet").Value)
        Else
            rsPallet.Close()
            rsPallet = Nothing
            cn.Close()
            cn = Nothing
            Exit Sub
        End If
        rsPallet.Close()
        rsPallet = Nothing

        rsPallet = New ADODB.Recordset
        ' Expects CbOrdemProd to hold a CaricaCombo item; its Valor is pasted directly into the
        ' SQL as the order id.
        vQuery = "Select idProducao,DataHora,Etiqueta,Conferido FROM Producao where idPallet = " & Str(idPallet) & " and idOrdemProd = " & CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor & " order by DataHora"
        rsPallet.Open(vQuery, cn, CursorTypeEnum.adOpenKeyset)

        C1F6.BeginUpdate()
        ' Clearing content and setting Rows.Count to 1 keeps only the header row before the
        ' refill.
        C1F6.Clear(ClearFlags.Content)
        C1F6.Rows.Count = 1
        If rsPallet.RecordCount > 0 Then

            Do While Not rsPallet.EOF
                C1F6.Rows.Add()
                C1F6(C1F6.Rows.Count - 1, "Id") = IIf(IsDBNull(rsPallet.Fields("idProducao").Value), 0, rsPallet.Fields("idProducao").Value)
                C1F6(C1F6.Rows.Count - 1, "RG") = IIf(IsDBNull(rsPallet.Fields("Etiqueta").Value), "", rsPallet.Fields("Etiqueta").Value)
                C1F6(C1F6.Rows.Count - 1, "DataHora") = IIf(IsDBNull(rsPallet.Fields("DataHora").Value), Nothing, rsPallet.Fields("DataHora").Value)
                ' Conferido equal to 1 shows as a checked box in column 4; null or any other value
                ' shows unchecked.
                If IIf(IsDBNull(rsPallet.Fields("Conferido").Value), 0, rsPallet.Fields("Conferido").Value) = 1 Then
                    C1F6.SetCellCheck(C1F6.Rows.Count - 1, 4, CheckEnum.Checked)
                Else
                    C1F6.SetCellCheck(C1F6.Rows.Count - 1, 4, CheckEnum.Unchecked)
                End If
                ' The column-0 image is the target that C1F6_Click reacts to for a reversal.
                C1F6.SetCellImage(C1F6.Rows.Count - 1, 0, BtDelImage.Image)
                rsPallet.MoveNext()
            Loop


        End If
        rsPallet.Close()
        rsPallet = Nothing
        cn.Close()
        cn = Nothing

        C1F6.EndUpdate()
    End Sub


    ''' <summary>
    ''' Moving the C1F4 selection reloads C1F6 only while stopped; column 3 of the selected row is
    ''' the RGPallet key.
    ''' </summary>
    Private Sub C1F4_RowColChange(sender As Object, e As EventArgs) Handles C1F4.RowColChange
        If BtStart.Text = "Start" Then
            If C1F4.Rows.Count > 1 Then
                Dim vCodigoEstorno As String
                vCodigoEstorno = C1F4(C1F4.RowSel, 3)
                CarregaRgPallets(vCodigoEstorno)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking the column-0 image of a C1F6 data row reverses that unit. Unlike Button6, level 4
    ''' is always required here. The label is read from RowSel, the selection a click sets, and
    ''' afterwards C1F6 is reloaded from the current C1F4 pallet so its check boxes show the change.
    ''' </summary>
    Private Sub C1F6_Click(sender As Object, e As EventArgs) Handles C1F6.Click
        Dim vCodigoEstorno As String
        Dim vResposta As Integer

        If C1F6.MouseCol = 0 Then
            If C1F6.MouseRow > 0 Then

                If vNivel < 4 Then
                    MsgBox("Usuario nao habilitado", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                If BtStart.Text = "Stop" Then
                    MsgBox("E necessario parar a producao para o estorno", MsgBoxStyle.Critical)
                    Exit Sub
                End If

                vCodigoEstorno = C1F6(C1F6.RowSel, 3)
                vResposta = MsgBox("Tem certeza que voce quer estornar o RG: " & vCodigoEstorno, MsgBoxStyle.Critical + MsgBoxStyle.YesNo)

                If vResposta <> vbYes Then
                    Exit Sub
                End If

                EstornoRG(vCodigoEstorno)


                ' Reloading before CarregaDadosReport refreshes the pallet detail grid as well as
                ' the report grids.
                If BtStart.Text = "Start" Then
                    If C1F4.Rows.Count > 1 Then
                        Dim vCodigoEstornoPallet As String

                        vCodigoEstornoPallet = C1F4(C1F4.RowSel, 3)
                        CarregaRgPallets(vCodigoEstornoPallet)

                    End If
                End If

                Call CarregaDadosReport()
                RegistraLog("Estorno", "", "Estorno do RG: " & vCodigoEstorno, vUtente)

            End If
        End If
    End Sub
    ''' <summary>
    ''' The printer image in column 0 of a data row reprints that unit's (C1F3) or pallet's (C1F4)
    ''' label; BtPrinter reprints the last unit label.
    ''' </summary>
    Private Sub C1F3_Click(sender As Object, e As EventArgs) Handles C1F3.Click
        If C1F3.MouseCol = 0 And C1F3.MouseRow > 0 Then ReimprimeEtiqueta(C1F3(C1F3.RowSel, "RG"), False)
    End Sub
    Private Sub C1F4_Click(sender As Object, e As EventArgs) Handles C1F4.Click
        If C1F4.MouseCol = 0 And C1F4.MouseRow > 0 Then ReimprimeEtiqueta(C1F4(C1F4.RowSel, "Id"), True)
    End Sub
    Private Sub BtPrinter_Click(sender As Object, e As EventArgs) Handles BtPrinter.Click
        ReimprimeEtiqueta(xUltimoRGImpresso, False)
    End Sub
    ''' <summary>
    ''' Sends the stored ZPL of a label (Producao.Etiqueta) or pallet (idPallet) to the printer
    ''' that printed it first; nothing is sent when none is stored.
    ''' </summary>
    Private Sub ReimprimeEtiqueta(ByVal eptChave As Object, ByVal eptPallet As Boolean)
        Dim xZPL As String = ""
        Dim con As ADODB.Connection = ConectarDB()
        ' The key is bound to the ? placeholder by Consulta: idPallet for pallets, the
        ' Producao.Etiqueta joined to producaotempzpl for units.
        Dim rs As ADODB.Recordset = Consulta(con, IIf(eptPallet, "select scriptZPL from Pallet where idPallet = ?",
            "select z.CodZPL from producaotempzpl z inner join Producao p on p.idProducao = z.idproducao where p.Etiqueta = ?"), eptChave)
        ' Only the first column of the first row is used; a null value becomes empty and ends the
        ' method without printing.
        If Not rs.EOF Then xZPL = IIf(IsDBNull(rs.Fields(0).Value), "", rs.Fields(0).Value)
        con.Close()
        If xZPL = "" Then Exit Sub
        ' Stored as binary digits when IsConverteZPL=1, decoded as CarregaCodZPL does.
        If vIsConvertZPL = 1 Then xZPL = String.Concat(Conversor.BinaryToArray(xZPL).Select(Function(b) ChrW(b)))
        ' Pallet labels go to the pallet printer and unit labels to printer 1. The direct flag
        ' chooses sending to an IP and port over printing by printer name.
        If eptPallet Then
            If vPrinterDiretaPallet = 1 Then
                EnviaZebra(xZPL, vIpZebraPallet, vPortaZebraPallet)
            Else
                ImprimeZPL(xZPL, vPrinterZebraPallet)
            End If
        ElseIf vPrinterDireta = 1 Then
            EnviaZebra(xZPL, vIpZebra1, vPortaZebra1)
        Else
            ImprimeZPL(xZPL, vPrinterZebra1)
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking a data cell in column 3 copies the current cell text to the clipboard; the
    ''' header row is excluded by the MouseRow test.
    ''' </summary>
    Private Sub C1F4_DoubleClick(sender As Object, e As EventArgs) Handles C1F4.DoubleClick
        If C1F4.Rows.Count <= 0 Then
            Exit Sub
        End If
        If C1F4.MouseCol = 3 Then
            If C1F4.MouseRow > 0 Then
                Clipboard.SetText(C1F4(C1F4.Row, C1F4.Col))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same clipboard copy as C1F4_DoubleClick, for column 3 of C1F3.
    ''' </summary>
    Private Sub C1F3_DoubleClick(sender As Object, e As EventArgs) Handles C1F3.DoubleClick
        If C1F3.Rows.Count <= 0 Then
            Exit Sub
        End If
        If C1F3.MouseCol = 3 Then
            If C1F3.MouseRow > 0 Then
                Clipboard.SetText(C1F3(C1F3.Row, C1F3.Col))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same clipboard copy as C1F4_DoubleClick, for column 3 of C1F6.
    ''' </summary>
    Private Sub C1F6_DoubleClick(sender As Object, e As EventArgs) Handles C1F6.DoubleClick
        If C1F6.Rows.Count <= 0 Then
            Exit Sub
        End If
        If C1F6.MouseCol = 3 Then
            If C1F6.MouseRow > 0 Then
                Clipboard.SetText(C1F6(C1F6.Row, C1F6.Col))
            End If
        End If
    End Sub

    Private Sub TabPage1_Click(sender As Object, e As EventArgs) Handles TabPage1.Click

    End Sub
    ''' <summary>
    ''' The Producao update and the scriptZPL store use the parameters. The Pallet update and
    ''' CriaZPLPallet use the form fields xIdPalletSel and xIdOrdemProdSel, so callers keep those
    ''' equal to eptPallet and eptIdOP. eptQt is stored as QtCaixas.
    ''' </summary>
    Private Sub FinalizarPallet(ByVal eptPallet As Long, ByVal eptIdOP As Long, ByVal eptQt As Long)
        Dim xQuery As String
        Dim cn As ADODB.Connection
        Dim vConverteZPL As StringBuilder

        cn = ConectarDB()

        ' Only checked units (conferido = 1) are marked PalletFechado; unchecked units of the same
        ' pallet stay open.
        xQuery = "update Producao set PalletFechado = 1 where conferido = 1 and idPallet = " & Str(eptPallet) & " and idOrdemProd = " & Str(eptIdOP)
        cn.Execute(xQuery)

        ' DataHoraPrint is written as text in yyyy-MM-dd HH:mm:ss form, with a 24-hour clock, so
        ' 2:05:09 pm gives a time part of 14:05:09.
        xQuery = "update Pallet set Fechado = 1,DataHoraPrint = '" & Strings.Format(Now, "yyyy-MM-dd HH:mm:ss") & "',QtCaixas = " & Str(eptQt) & " where idPallet = " & Str(xIdPalletSel)
        cn.Execute(xQuery)

        vConverteZPL = CriaZPLPallet(xIdOrdemProdSel, xIdPalletSel, C1F2)

        ' Errors while storing the ZPL are swallowed so printing still happens, but
        ' ReimprimeEtiqueta will then find nothing to reprint.
        Try
            If vIsConvertZPL = 1 Then
                ' With conversion on, the ZPL is stored as space-separated binary text, which
                ' ReimprimeEtiqueta decodes with Conversor.BinaryToArray.
                xQuery = "update pallet set scriptZPL = '" & DoubleApice(Conversor.StringToBinary(vConverteZPL.ToString, " ")) & "' where idPallet = " & Str(eptPallet)
            Else
                xQuery = "update pallet set scriptZPL = '" & DoubleApice(vConverteZPL.ToString) & "' where idPallet = " & Str(eptPallet)
            End If
            cn.Execute(xQuery)
        Catch ex As Exception

        End Try
        cn.Close()
        ' The manual printer setting overrides the pallet printer: "_IP" sends to the manual IP
        ' and port, and "_NOPRINT" skips printing while the ZPL stays stored. Any other value is
        ' taken as a printer name.
        If vIsPrinterManual = 1 Then
            If vPrinterManual = "_IP" Then
                EnviaZebra(vConverteZPL.ToString, vPrinterManualIP, vPrinterManualPorta)
            ElseIf vPrinterManual = "_NOPRINT" Then
                'nao faz nada
            Else
                ImprimeZPL(vConverteZPL.ToString, vPrinterManual)
            End If
        Else
            If vPrinterDiretaPallet = 1 Then
                EnviaZebra(vConverteZPL.ToString, vIpZebraPallet, vPortaZebraPallet)
            Else
                ImprimeZPL(vConverteZPL.ToString, vPrinterZebraPallet)
            End If
        End If

    End Sub
    Private Sub LblALLARIA_Click(sender As Object, e As EventArgs) Handles LblALLARIA.Click

    End Sub

    Private Sub CbOrdemProd_Validated(sender As Object, e As EventArgs) Handles CbOrdemProd.Validated

    End Sub

    ''' <summary>
    ''' Blocks on receivingUdpClient for one datagram, then starts a new thread through
    ''' NewInitialize for the next one, so each thread handles exactly one datagram. Controls are
    ''' updated through Invoke because this runs off the UI thread. Any exception, including the one
    ''' raised when StartUDP closes the client, ends the chain without starting a new thread.
    ''' </summary>
    Public Sub ReceiveMessages()
        Try
            Dim receiveBytes As Byte() = receivingUdpClient.Receive(RemoteIpEndPoint)
            Me.Invoke(Sub() txtIP.Text = RemoteIpEndPoint.Address.ToString)

            Dim binaryVal As System.Collections.BitArray = New System.Collections.BitArray(receiveBytes)
            Dim returnData As String = System.Text.Encoding.Unicode.GetString(receiveBytes)

            ' Bytes are decoded as ASCII and appended, so a reading split across datagrams builds
            ' up in TextBox1 until TextBox1_TextChanged sees the line end.
            Me.Invoke(Sub() TextBox1.Text = TextBox1.Text + Encoding.ASCII.GetChars(receiveBytes))

            NewInitialize()

        Catch e As Exception

            Console.WriteLine(e.Message)

        End Try
    End Sub 'ReceiveMessages
    ''' <summary>
    ''' The two-argument UdpClient.Send uses the client's default remote host, so it needs a prior
    ''' Connect on receivingUdpClient; otherwise it throws.
    ''' </summary>
    Public Sub SendUDP(ByVal eptString As String)

        Dim sendBytes As Byte() = Encoding.ASCII.GetBytes(eptString)
        Dim bytesSent As Integer = receivingUdpClient.Send(sendBytes, sendBytes.Length)

    End Sub
    ''' <summary>
    ''' Overwrites ThreadReceive, so the Abort in StartUDP always targets the latest receiving
    ''' thread.
    ''' </summary>
    Public Sub NewInitialize()
        ' Create a new thread with threadstart
        ' the subroutine that will receive the data
        ThreadReceive = New Threading.Thread(New Threading.ThreadStart(AddressOf ReceiveMessages))
        ThreadReceive.Start()
    End Sub
    ''' <summary>
    ''' On "START", binds a UdpClient to vPortaBalanca and starts the first receiving thread. Any
    ''' other value aborts that thread and closes the client. Bind errors, such as a port already in
    ''' use, are shown in LblErrorBalanca.
    ''' </summary>
    Private Sub StartUDP(eptStart As String)

        If eptStart = "START" Then
            Try
                SocketNO = vPortaBalanca
                receivingUdpClient = New UdpClient(SocketNO)
                ThreadReceive = New Threading.Thread(New Threading.ThreadStart(AddressOf ReceiveMessages))
                ThreadReceive.Start()
                TextBox1.Enabled = True
                LblErrorBalanca.Text = "Balanca UDP Conectada"

            Catch ex As Exception
                LblErrorBalanca.Text = "Balanca ERRO: " & ex.Message
            End Try
        Else
            Try
                ThreadReceive.Abort()
                receivingUdpClient.Close()
                TextBox1.Enabled = False
            Catch ex As Exception
                LblErrorBalanca.Text = "Balanca ERRO: " & ex.Message
            End Try
        End If


    End Sub

    ''' <summary>
    ''' On start the caption switches to STOP even when StartUDP failed to bind, so the next click
    ''' runs the stop path.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        If Button7.Text = "START" Then
            StartUDP("START")
            Button7.Text = "STOP"
        Else
            Button7.Text = "START"
            StartUDP("STOP")
        End If
    End Sub

    ''' <summary>
    ''' Once the buffered text contains a CR LF pair, the whole buffer, terminator included, moves
    ''' to TxtSerialBalanca. For example "12.5" followed by "0" plus CR LF gives "12.50" plus CR LF.
    ''' Clear raises TextChanged again, but with empty text that does nothing.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        If TextBox1.Text.Contains(vbCrLf) Then
            TxtSerialBalanca.Text = TextBox1.Text
            TextBox1.Clear()
        End If

    End Sub
    ''' <summary>
    ''' Output D is pulsed when Ck02 is cleared in mode 0 or set in mode 1, and only while BtRejeito
    ''' is checked. A trigger that arrives while the previous pulse is still running is dropped.
    ''' </summary>
    Private Sub Ck02_CheckedChanged(sender As Object, e As EventArgs) Handles Ck02.CheckedChanged
        If Ck02.Checked = False Then
            If vTipoSaidaAplicador = 0 Then 'Saidas normais ou nulo
                If BtRejeito.Checked = True Then
                    If Not BackSaida04.IsBusy Then
                        BackSaida04.RunWorkerAsync()
                    End If
                End If
            End If
        Else
            If vTipoSaidaAplicador = 1 Then 'Saidas Auxiliar
                If BtRejeito.Checked = True Then
                    If Not BackSaida04.IsBusy Then
                        BackSaida04.RunWorkerAsync()
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Waits NumAtrasoS4 milliseconds, turns D on, holds it for NumTempoS4 milliseconds, then turns
    ''' it off. Mode 1 writes "D"/"d" to serialPort3 and mode 2 sets the xSaidas entry chosen by
    ''' TransformaSaida. Any other mode only waits. Convert.ToInt32 rounds the decimal spinner
    ''' values.
    ''' </summary>
    Private Sub BackSaida04_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackSaida04.DoWork
        Threading.Thread.Sleep(Convert.ToInt32(NumAtrasoS4.Value))
        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("D")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(TransformaSaida("D")) = True
        End If
        Threading.Thread.Sleep(Convert.ToInt32(NumTempoS4.Value))
        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("d")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(TransformaSaida("D")) = False
        End If
    End Sub

    ''' <summary>
    ''' A fixed one-second D pulse over serialPort3, sent whatever vIsPortaSerialPlaca holds;
    ''' nothing is written while the port is closed.
    ''' </summary>
    Private Sub BackResetNew_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackResetNew.DoWork
        If serialPort3.IsOpen Then serialPort3.Write("D")
        Threading.Thread.Sleep(1000)
        If serialPort3.IsOpen Then serialPort3.Write("d")
    End Sub
End Class
