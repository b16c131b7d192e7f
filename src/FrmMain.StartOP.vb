' Handles a production order from product selection to start, stop, finishing and pallet creation,
' and keeps its state in fields shared across the form. SelecionaProduto loads the selected
' product's weight limits, prefix and label data. BtStart_Click is a toggle driven by the button
' text. On start it checks the selections, claims the order through its semaforo column and sends
' the label header. On stop it clears the claim and restores the controls. BtFinOP_Click closes
' the open pallet and marks the order finished. It then reloads the combos with xLoad set, so
' SelecionaProduto does nothing during the reload. CriaPallet inserts a new open pallet and
' returns its generated id.
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports EasyModbus

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only when xLoad is False and the selected product has a positive value. It fills
    ''' xPesoMax, xPesoMin and xPrefixoGS1 for the selected product, and then loads that product's
    ''' label fields.
    ''' </summary>
    Private Sub SelecionaProduto()


        If xLoad = False Then

            If CType(CbProduto.SelectedItem, CaricaCombo).Valor > 0 Then

                Dim mydbAdmin As ADODB.Connection
                mydbAdmin = ConectarDB()

                Dim mySQL As String
                Dim myrs As New ADODB.Recordset
                mySQL = "select idEtiquetas,PesoTolMin,PesoTolMax,prefixogs1,FormatoBalanca from produtos where idProduto = " & CLng(CType(CbProduto.SelectedItem, CaricaCombo).Valor)

                myrs.Open(mySQL, mydbAdmin, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)

                Dim vEtiq As Integer
                Dim vFormatoBalanca As String

                ' A missing product row and a NULL column both give the same defaults: 0 for
                ' numbers and an empty string for text.
                If myrs.RecordCount > 0 Then

                    vEtiq = IIf(IsDBNull(myrs.Fields("idEtiquetas").Value), 0, myrs.Fields("idEtiquetas").Value)
                    xPesoMax = IIf(IsDBNull(myrs.Fields("PesoTolMax").Value), 0, myrs.Fields("PesoTolMax").Value)
                    xPesoMin = IIf(IsDBNull(myrs.Fields("PesoTolMin").Value), 0, myrs.Fields("PesoTolMin").Value)
                    xPrefixoGS1 = IIf(IsDBNull(myrs.Fields("prefixogs1").Value), "", myrs.Fields("prefixogs1").Value)
                    vFormatoBalanca = IIf(IsDBNull(myrs.Fields("FormatoBalanca").Value), "", myrs.Fields("FormatoBalanca").Value)

                Else

                    vEtiq = 0
                    xPesoMax = 0
                    xPesoMin = 0
                    xPrefixoGS1 = ""
                    vFormatoBalanca = ""

                End If

                ' The recordset and connection are closed before any UI or worker call, so each
                ' selection opens and releases its own connection.
                myrs.Close()
                myrs = Nothing

                mydbAdmin.Close()
                mydbAdmin = Nothing

                ' The scale format is passed through the field xxxDadosBalanca, not as a worker
                ' argument. If the worker is still busy, the field is overwritten but no second
                ' run is started.
                If vIsEnviarDadosBalancaUDP = 1 Then

                    If vFormatoBalanca <> "" Then

                        xxxDadosBalanca = vFormatoBalanca

                        If BackEnviaBalanca.IsBusy = False Then
                            BackEnviaBalanca.RunWorkerAsync()
                        End If

                    End If

                End If

                ' A product with no label of its own needs a layout chosen in CbEtiqueta.
                ' Otherwise the product combo goes back to index 0 and the label data is not
                ' loaded.
                If vEtiq <= 0 Then

                    If CType(CbEtiqueta.SelectedItem, CaricaCombo).Valor <= 0 Then

                        CbProduto.SelectedIndex = 0
                        MsgBox("Selecionar um layout de etiqueta", MsgBoxStyle.Critical)
                        Exit Sub

                    End If

                End If

                CarregaDadosEtiqueta(CType(CbProduto.SelectedItem, CaricaCombo).Valor, CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)

                ' IdentificarCamposNoCodigo is called only when vIDEtiqueta is non-zero after the
                ' label data has been loaded.
                If vIDEtiqueta <> 0 Then
                    IdentificarCamposNoCodigo(vIDEtiqueta)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' The same button starts and stops. The branch is chosen by its text, "Start" or "Stop", which
    ''' each branch sets for the next click.
    ''' </summary>
    Private Sub BtStart_Click(sender As Object, e As EventArgs) Handles BtStart.Click

        Dim Loggg As New Serv
        ' These two are cleared on every click, for both start and stop.
        ctrlProducao1 = False
        ZPLTriggerEntradaCLP = ""
        If BtStart.Text = "Start" Then

            If vNivel <= 0 Then

                MsgBox("Fazer login no sistema para iniciar uma producao", MsgBoxStyle.Critical)
                Exit Sub

            End If

            If CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor <= 0 Then

                MsgBox("Selecionar uma OP", MsgBoxStyle.Critical)
                Exit Sub

            End If

            If CType(CbEtiqueta.SelectedItem, CaricaCombo).Valor <= 0 Then

                MsgBox("Selecionar um layout", MsgBoxStyle.Critical)
                Exit Sub

            End If

            ' A product is required only when a row of grid C1F2 has "produtos" in column 6. The
            ' loop starts at row 1, so row 0 is never checked.
            If CType(CbProduto.SelectedItem, CaricaCombo).Valor <= 0 Then

                Dim i As Integer

                For i = 1 To C1F2.Rows.Count - 1

                    If C1F2(i, 6) = "produtos" Then
                        MsgBox("Selecionar um produto", MsgBoxStyle.Critical)
                        Exit Sub

                    End If

                Next

            End If


            ' The ping is done only when both flags are 1, that is, only for printing straight to
            ' the network address vIpZebra1.
            If vIsPingPrinter = 1 Then

                If vPrinterDireta = 1 Then
                    If Not My.Computer.Network.Ping(vIpZebra1) Then
                        MsgBox("Impressora não conectada, controla o IP:  " & vIpZebra1)
                        Exit Sub
                    End If
                End If

            End If

            '**************************************
            'Controle de inicio

            Dim mydbAdmin As New ADODB.Connection
            Dim mySQL As String

            mydbAdmin = ConectarDB()

            Dim myrss As New ADODB.Recordset
            Dim vTag As Integer
            mySQL = "select semaforo from OrdemProd where idOrdemProd = " & CLng(CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)

            myrss.Open(mySQL, mydbAdmin, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)

            ' The semaforo column holds the tag of the terminal running the order. A missing row
            ' or NULL reads as 0, which means free.
            If myrss.RecordCount > 0 Then

                vTag = IIf(IsDBNull(myrss.Fields("Semaforo").Value), 0, myrss.Fields("Semaforo").Value)

            Else

                vTag = 0

            End If

            myrss.Close()
            myrss = Nothing

            'Verificar se o programador ja colocou tag e estiver zerada
            If vTag > 0 Then
                ' Example: semaforo 7 and xxTag "7" means this terminal already holds the order,
                ' so start goes on. Semaforo 5 and xxTag "7" means another terminal holds it. Only
                ' the user ADMIN is offered a takeover; on Yes the column is left at 5.
                If vTag <> Convert.ToInt32(xxTag) Then
                    If vUtente.ToUpper = "ADMIN" Then
                        Dim ret As Integer = MsgBox("Ordem de Producao aberta por outro terminal, Resgatar?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo)
                        If ret = vbYes Then
                            'Faz nada e mantem como esta resgatando
                            mydbAdmin.Close()
                            mydbAdmin = Nothing
                        Else
                            mydbAdmin.Close()
                            mydbAdmin = Nothing
                            Exit Sub
                        End If
                    Else

                        MsgBox("Ordem de Producao aberta por outro terminal", MsgBoxStyle.Critical)
                        mydbAdmin.Close()
                        mydbAdmin = Nothing
                        Exit Sub
                    End If
                Else
                    mydbAdmin.Close()
                    mydbAdmin = Nothing
                End If
            Else
                'Manda atualizar o startProdução transferir para o terminal
                mySQL = "update ordemProd set semaforo = " & CLng(xxTag) & " where idOrdemProd = " & CLng(CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)
                ' A free order (semaforo 0) is claimed with this terminal's tag. The stop branch
                ' writes 0 back.
                mydbAdmin.Execute(mySQL)
                mydbAdmin.Close()
                mydbAdmin = Nothing

            End If


            'Final controle de inicio
            '************************


            BtStart.Text = "Stop"
            LblStart.Text = "Serviço em execução"

            BtStart.BackColor = Color.Green

            RegistraLog("LogStart", "ProducaoI", "Iniciou produção|" & CbOrdemProd.Text, vUtente)

            ' The order, label, product and line controls stay locked while running, so the
            ' selection that was checked cannot change. The stop branch unlocks them.
            ComboBoxLinha.Enabled = False
            CbOrdemProd.Enabled = False
            CbEtiqueta.Enabled = False
            CbProduto.Enabled = False

            C1F2.Enabled = False
            BtFinOP.Visible = False

            C1F6.Visible = False

            TimerAtualizaTela.Start()

            ' The Modbus receive thread is started only when isCLPS71200 is 0. It is a background
            ' thread, so it does not keep the process alive at exit.
            If isCLPS71200 = 0 Then

                t1 = New Threading.Thread(AddressOf RecieveModBus)
                t1.IsBackground = True
                t1.Start()

            End If

            '***********************************************
            'Imprime ZPL na carga
            Loggg.Logging(Serv.LogNivel.DEBUG, String.Format("ZPL BRUTO: {0}", xCodigoZPLBruto.ToString), "")

            ' When the label text contains "^XG", everything before the first "^XA" is a header
            ' sent once here. Only the part from "^XA" onward is kept in xyCodigoZPL for the
            ' labels that follow.
            If xCodigoZPLBruto.ToString.Contains("^XG") Then

                vCabecalhoZPL = xCodigoZPLBruto.ToString.Substring(0, xCodigoZPLBruto.ToString.IndexOf("^XA"))
                Loggg.Logging(Serv.LogNivel.DEBUG, "GRF: " & vCabecalhoZPL, "")
                Loggg.Logging(Serv.LogNivel.DEBUG, "vPrinterDireta: " & vPrinterDireta.ToString, "")

                If vPrinterDireta = 1 Then
                    EnviaZebra(vCabecalhoZPL, vIpZebra1, vPortaZebra1)
                    Loggg.Logging(Serv.LogNivel.DEBUG, "vIPZebra1: " & vIpZebra1 & " || vPortaZebra1" & vPortaZebra1, "")
                Else
                    ImprimeZPL(vCabecalhoZPL, vPrinterZebra1)
                    Loggg.Logging(Serv.LogNivel.DEBUG, "vPrinterZebra1: " & vPrinterZebra1, "")
                End If


                xyCodigoZPL.Clear()

                ' The body ends just before "^XA^ID". Example: "^XA" at index 10, "^XA^ID" at 50,
                ' length 70. Then tamanhoAtual is 20 and the substring length is 70 - 10 - 20 =
                ' 40, so it covers characters 10 to 49.
                If xCodigoZPLBruto.ToString.Contains("^XA^ID") Then
                    Dim tamanhovar As Integer
                    Dim tamanhoAtual As Integer
                    tamanhovar = xCodigoZPLBruto.ToString.IndexOf("^XA^ID")
                    tamanhoAtual = xCodigoZPLBruto.ToString.Length - tamanhovar

                    xyCodigoZPL.Append(xCodigoZPLBruto.ToString.Substring(xCodigoZPLBruto.ToString.IndexOf("^XA"), xCodigoZPLBruto.ToString.Length - (xCodigoZPLBruto.ToString.IndexOf("^XA")) - tamanhoAtual))
                Else
                    xyCodigoZPL.Append(xCodigoZPLBruto.ToString.Substring(xCodigoZPLBruto.ToString.IndexOf("^XA"), xCodigoZPLBruto.ToString.Length - (xCodigoZPLBruto.ToString.IndexOf("^XA"))))
                End If

                Loggg.Logging(Serv.LogNivel.DEBUG, String.Format("ZPL LIMPO: {0}", xyCodigoZPL.ToString), "")

            End If
            '***********************************************
            If xxTrigger = "Entrada CLP" Or xxTrigger = "Balanca Dados Fixos" Then
                Dim i As Integer = vBufferOnStart
                For i = 1 To vBufferOnStart
                    Producao1()
                Next
            End If

        Else

            ' Stopping also needs a logged-in user. Without one, the order stays claimed and
            ' running.
            If vNivel <= 0 Then

                MsgBox("Fazer login no sistema para iniciar uma producao", MsgBoxStyle.Critical)
                Exit Sub

            End If

            Dim mydbAdmin As New ADODB.Connection
            mydbAdmin = ConectarDB()
            Dim mySQL As String
            ' Setting semaforo to 0 releases the order, so any terminal can start it next.
            mySQL = "update OrdemProd set Semaforo = 0 where idOrdemProd = " & CLng(CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)
            mydbAdmin.Execute(mySQL)
            mydbAdmin.Close()
            mydbAdmin = Nothing


            BtStart.Text = "Start"
            LblStart.Text = "Serviço parado"

            BtStart.BackColor = Color.Red

            RegistraLog("LogStart", "ProducaoF", "Finalizou produção|" & CbOrdemProd.Text, vUtente)


            ComboBoxLinha.Enabled = True
            CbOrdemProd.Enabled = True
            ' Label and product are editable again only when no order is selected (index 0). For a
            ' selected order, they stay fixed.
            If CbOrdemProd.SelectedIndex = 0 Then
                CbEtiqueta.Enabled = True
                CbProduto.Enabled = True
            End If


            C1F2.Enabled = True

            C1F6.Visible = True


            xProd = 0

            ' The finish button is shown only when an order is selected.
            If CbOrdemProd.SelectedIndex > 0 Then
                BtFinOP.Visible = True
            Else
                BtFinOP.Visible = False
            End If

            ' The active output xSaidaLigada is switched off. Board mode 1 writes its lowercased
            ' name to serialPort3 if that port is open. Mode 2 clears its entry in xSaidas.
            If xSaidaLigada <> "" Then
                If vIsPortaSerialPlaca = 1 Then
                    If serialPort3.IsOpen Then serialPort3.Write(xSaidaLigada.ToLower)
                ElseIf vIsPortaSerialPlaca = 2 Then
                    xSaidas(TransformaSaida(xSaidaLigada)) = False
                End If
            End If

            'Envia Zebra como cabecalho
            If vEnviarZPLStart = 1 Then
                ' Despite the flag's name, this fixed command is sent on stop, not on start. It
                ' goes to the network printer or to the named printer, the same way the header is
                ' sent.
                If vPrinterDireta = 1 Then
                    EnviaZebra("^XA~JA^XZ", vIpZebra1, vPortaZebra1)
                Else
                    ImprimeZPL("^XA~JA^XZ", vPrinterZebra1)
                End If

            End If

            'Enviar giro de imagem 180 graus - SBPL Toledo
            If vIsEnviarGiro180SBPL = 1 Then
                If vPrinterDireta = 1 Then
                    EnviaZebra(Chr(27) & "%2", vIpZebra1, vPortaZebra1)
                Else
                    ImprimeZPL((Chr(27) & "%2"), vPrinterZebra1)
                End If

            End If

            ' The screen timer stops and state is cleared. Then 50 ms pass before t1 is aborted.
            TimerAtualizaTela.Stop()

            state = False

            Threading.Thread.Sleep(50)

            t1.Abort()

            'Resetando as variaveis que identificar peso no codigo de barras - etiquetas
            cntIdentificaPesoNoCodigo = 0
            vTamanhoPesoNoCodigo = 0
            vPosicaoPesoNoCodigo = 0
            strOutrosCampos = ""

        End If

    End Sub

    ''' <summary>
    ''' Finishing needs user level 1 or more and a selected order. In automatic mode (vProducaoAuto
    ''' = 1) the confirmation is skipped.
    ''' </summary>
    Private Sub BtFinOP_Click(sender As Object, e As EventArgs) Handles BtFinOP.Click

        If vNivel < 1 Then
            MsgBox("Usuario nao Habilitado", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If CbOrdemProd.SelectedIndex = 0 Then
            MsgBox("Selecionar uma ordem de producao valida", MsgBoxStyle.Critical)
            Exit Sub

        End If

        Dim vIdOp As Long
        vIdOp = CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor

        Dim ret As Integer

        If vProducaoAuto = 1 Then
            ret = vbYes
        Else
            ret = MsgBox("Tem certeza?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical)
        End If

        If ret <> vbYes Then
            Exit Sub
        End If

        Dim mydbAdmin As ADODB.Connection

        Dim mySQL As String

        Dim myrs As ADODB.Recordset

        Dim vQuantPallet As Long
        vQuantPallet = 0

        mydbAdmin = ConectarDB()

        ' With ImpedirExclusaoOP = 1, an order whose checked quantity (conferido = 1) sums to 0 or
        ' NULL cannot be finished. The query uses xIdOrdemProdSel, not the combo value.
        If ImpedirExclusaoOP = 1 Then

            myrs = New ADODB.Recordset
            mySQL = "SELECT sum(quant) as Tot FROM Producao where conferido = 1 and IdOrdemProd = " & Str(xIdOrdemProdSel)
            myrs.Open(mySQL, mydbAdmin, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)

            If IIf(IsDBNull(myrs.Fields("tot").Value), 0, myrs.Fields("tot").Value) = 0 Then

                myrs.Close()
                myrs = Nothing

                MsgBox("Producao sem produtos, impossivel finalizar", MsgBoxStyle.Critical)

                mydbAdmin.Close()
                mydbAdmin = Nothing

                Exit Sub
            End If

            myrs.Close()
            myrs = Nothing

        End If

        ' The pallet count is the checked quantity on pallet xIdPalletSel plus vQtPalletUsado.
        ' Example: xQtPerPallet 40, sum 25 and used 0 give 25, which is partial, so the user is
        ' asked. A count of 0, or of 40 or more, finishes the pallet without asking.
        If xIsPaletizar = 1 Then


            myrs = New ADODB.Recordset
            mySQL = "SELECT sum(quant) as Tot FROM Producao where conferido = 1 and IdOrdemProd = " & Str(xIdOrdemProdSel) & " and IdPallet = " & Str(xIdPalletSel)
            myrs.Open(mySQL, mydbAdmin, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)

            vQuantPallet = IIf(IsDBNull(myrs.Fields("tot").Value), 0, myrs.Fields("tot").Value) + vQtPalletUsado

            myrs.Close()
            myrs = Nothing

            If vQuantPallet < xQtPerPallet And (vQuantPallet + xQtPerPallet) > 0 And vQuantPallet > 0 Then

                Dim ret2 As Integer

                ret2 = MsgBox("Finalizar o Pallet?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical)
                If ret2 = vbYes Then
                    FinalizarPallet(xIdPalletSel, xIdOrdemProdSel, vQuantPallet)
                Else
                    ' On No, the pallet only gets its current count stored in QtCaixas and is not
                    ' finalized.
                    mySQL = "update pallet set QtCaixas = " & Str(vQuantPallet) & " where idPallet = " & Str(xIdPalletSel)
                    mydbAdmin.Execute(mySQL)
                End If

            Else

                FinalizarPallet(xIdPalletSel, xIdOrdemProdSel, vQuantPallet)

            End If


        End If

        ' Status 3 is written on every path that reaches here, whatever happened to the pallet.
        mySQL = "update OrdemProd set idStatusOp = 3 where idOrdemProd = " & CLng(CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)
        mydbAdmin.Execute(mySQL)

        'Deletar ordem ja finalizada da tabela StartProducao
        If vProducaoAuto = 1 Then
            mySQL = "delete from startproducao where idOrdemProd = " & CLng(CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)
            mydbAdmin.Execute(mySQL)
        End If

        mydbAdmin.Close()
        mydbAdmin = Nothing

        RegistraLog("", "", "Finalizou ordem de producao: " & CbOrdemProd.Text, vUtente)

        ' xLoad stays True while the three combos reload, so SelecionaProduto does nothing until
        ' it is set back to False.
        xLoad = True
        CarregaOrdemProd()
        CarregaEtiquetas()
        CarregaProdutos()
        xLoad = False

        CbOrdemProd.SelectedIndex = 0


        If vProducaoAuto = 1 Then
            TimerStartProd.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Creates an open pallet for the order, with zero weights, a box count of 0 and Fechado set to
    ''' 0. It shows the pallet's RG in LblPalletRG and returns the new id, or 0 when the read-back
    ''' finds no row.
    ''' </summary>
    Private Function CriaPallet(ByVal eptIdOrdemProd As Long) As Long

        '--------------------------------------------------
        '***********Criar pallet******************


        Dim mydb As ADODB.Connection
        mydb = ConectarDB()

        Dim mySQL As String

        Dim myrs As New ADODB.Recordset
        Dim mSerial As String

        ' The serial source depends on two flags. With vIsNewSerial = 1, vSerialNumerico picks the
        ' _09 or _12 generator. Otherwise the serial comes from the date and vLinhaDefault.
        If vIsNewSerial = 1 Then

            If vSerialNumerico = 1 Then

                mSerial = GetProgressivoPallet_09(Now.Date)

            Else

                mSerial = GetProgressivoPallet_12(Now.Date)

            End If

        Else

            mSerial = GetProgressivoPallet(Now.Date, vLinhaDefault)

        End If

        ' The timestamp is written as "yyyy-MM-dd HH:mm:ss", and the serial goes through
        ' DoubleApice before being quoted.
        mySQL = "insert into Pallet (DataHora,RGPallet,IdOrdemProd,PesoTotal,PesoLiq,QtCaixas,Fechado) " &
                 "values (" &
                    "'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "'," &
                    "'" & DoubleApice(mSerial) & "'," &
                    Str(eptIdOrdemProd) & "," &
                    "0," &
                    "0," &
                    "0," &
                    "0)"

        mydb.Execute(mySQL)


        Dim vIdPallet As Long


        ' The pallet just inserted is read back by the id that this connection's insert generated,
        ' so a pallet inserted meanwhile by another terminal is not taken. Any database type that
        ' is not SQLServer uses LAST_INSERT_ID().
        If vDataBaseTipo = "MySQL" Then

            mySQL = "select idPallet,RgPallet from Pallet where idPallet = LAST_INSERT_ID()"

        ElseIf vDataBaseTipo = "SQLServer" Then

            mySQL = "select idPallet,RgPallet from Pallet where idPallet = @@IDENTITY"

        Else

            mySQL = "select idPallet,RgPallet from Pallet where idPallet = LAST_INSERT_ID()"

        End If

        myrs.Open(mySQL, mydb, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)

        ' If no row comes back, the id is 0 and the RG label is blanked, so callers receive 0
        ' instead of an error.
        If myrs.RecordCount > 0 Then

            vIdPallet = IIf(IsDBNull(myrs.Fields("idPallet").Value), 0, myrs.Fields("idPallet").Value)
            LblPalletRG.Text = IIf(IsDBNull(myrs.Fields("RGPallet").Value), "", myrs.Fields("RGPallet").Value)

        Else

            vIdPallet = 0
            LblPalletRG.Text = ""

        End If


        myrs.Close()
        myrs = Nothing

        mydb.Close()
        mydb = Nothing

        '***********Final criar pallet******************
        '--------------------------------------------------
        Return vIdPallet

    End Function

End Class
