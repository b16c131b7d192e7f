' Turns scale readings, I/O-board inputs, buttons and menu keys into calls to Producao1, and also
' covers manual production, closing a pallet early and output pulses. Readings arrive in shared
' strings (xStringaBag, xStringa50KG, xStringaPlaca), which timers copy into text boxes or
' checkboxes. The change handlers of those controls then parse them into weights (C1Peso2, C1Peso)
' or input states (Ck01 to Ck16). Most triggers end in Producao1 on the UI thread, reached through
' a timer tick or a worker's completion event. Several paths first check BtStart.Text, which reads
' "Start" while production is stopped.
Imports System.Threading
Imports System.IO.Ports
Imports ADODB
Imports EasyModbus
Imports System.Text


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Splits the text of TxtSerialBag into frames: Chr(2) starts a new frame, and Chr(3) closes it
    ''' and appends only its digits as one line to TextBox3. Characters before the first Chr(2) are
    ''' collected too, and a frame with no closing Chr(3) is never written. Example: Chr(2) &amp; "W
    ''' 25.30kg" &amp; Chr(3) gives the line "2530", because the point and the letters are dropped.
    ''' </summary>
    Private Sub GetBalancaBag()
        Dim i As Integer, B As Integer, S1 As String = "", s2 As String = ""
        For i = 1 To Me.TxtSerialBag.Text.Length
            If Mid(Me.TxtSerialBag.Text, i, 1) = Chr(2) Then
                S1 = ""
            ElseIf Mid(Me.TxtSerialBag.Text, i, 1) = Chr(3) Then
                s2 = ""
                For B = 1 To S1.Length
                    If Mid(S1, B, 1) = "0" Then
                        s2 = s2 + "0"
                    ElseIf Mid(S1, B, 1) = "1" Then
                        s2 = s2 + "1"
                    ElseIf Mid(S1, B, 1) = "2" Then
                        s2 = s2 + "2"
                    ElseIf Mid(S1, B, 1) = "3" Then
                        s2 = s2 + "3"
                    ElseIf Mid(S1, B, 1) = "4" Then
                        s2 = s2 + "4"
                    ElseIf Mid(S1, B, 1) = "5" Then
                        s2 = s2 + "5"
                    ElseIf Mid(S1, B, 1) = "6" Then
                        s2 = s2 + "6"
                    ElseIf Mid(S1, B, 1) = "7" Then
                        s2 = s2 + "7"
                    ElseIf Mid(S1, B, 1) = "8" Then
                        s2 = s2 + "8"
                    ElseIf Mid(S1, B, 1) = "9" Then
                        s2 = s2 + "9"
                    End If
                Next
                Me.TextBox3.AppendText(s2 + Chr(13) + Chr(10))
                S1 = ""

            Else
                S1 = S1 + Mid(Me.TxtSerialBag.Text, i, 1)
            End If

        Next

    End Sub
    ''' <summary>
    ''' GetBalancaBag reads every frame in TxtSerialBag, so TextBox3 is rebuilt, one line per frame.
    ''' </summary>
    Private Sub TxtSerialBag_TextChanged(sender As Object, e As EventArgs) Handles TxtSerialBag.TextChanged
        TextBox3.Clear()
        GetBalancaBag()
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub

    ''' <summary>
    ''' Runs for every line GetBalancaBag appends, so during a rebuild C1Peso passes through each
    ''' frame's value and ends on the last one. Clear also raises it, and with fewer than two lines
    ''' C1Peso stays unchanged.
    ''' </summary>
    Private Sub TextBox3_TextChanged(sender As Object, e As EventArgs) Handles TextBox3.TextChanged
        If TextBox3.Lines.Count > 10 Then
        End If
        ' Each frame ends its line, so the last complete reading is the line before the empty last
        ' one. Num1 is the bag scale's divisor, e.g. 25300 / 1000 = 25.3 kg, the unit that
        ' Producao1 compares with the product's limits.
        If TextBox3.Lines.Count > 1 Then
            C1Peso.Value = Val(TextBox3.Lines(TextBox3.Lines.Count - 2)) / Convert.ToDouble(Num1.Value)
        End If
    End Sub

    Private Sub C1F2_Click(sender As Object, e As EventArgs) Handles C1F2.Click


    End Sub

    ''' <summary>
    ''' A stopped line only gets a warning. Otherwise BackProducao is started; its DoWork is empty,
    ''' so RunWorkerCompleted calls Producao1 at once on the UI thread. The IsBusy check drops
    ''' clicks that arrive while that round is still pending.
    ''' </summary>
    Private Sub BtProduzir_Click(sender As Object, e As EventArgs) Handles BtProduzir.Click
        If BtStart.Text = "Start" Then
            MsgBox("Startar a producao", MsgBoxStyle.Critical)
        Else
            If BackProducao.IsBusy <> True Then
                ' start the asynchronous operation
                BackProducao.RunWorkerAsync()
            End If
        End If
    End Sub

    Private Sub BackProducao_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackProducao.DoWork

    End Sub

    Private Sub BackProducao_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackProducao.RunWorkerCompleted
        Producao1()
    End Sub

    ''' <summary>
    ''' Input 4, mirrored by TimerPlaca, acts only when it turns on and only while production runs.
    ''' In big-bag mode it defers Producao1 to the next TimerBigBag tick; otherwise it starts
    ''' BackRejeito to pulse the reject output, unless a pulse is already under way.
    ''' </summary>
    Private Sub Ck04_CheckedChanged(sender As Object, e As EventArgs) Handles Ck04.CheckedChanged
        If Ck04.Checked = True Then
            If BtStart.Text = "Start" Then
                Exit Sub
            End If
            If vIsBigBag = 1 Then
                TimerBigBag.Enabled = True
            Else
                If BackRejeito.IsBusy <> True Then
                    ' start the asynchronous operation
                    BackRejeito.RunWorkerAsync()
                End If
            End If


        Else

        End If
    End Sub


    ''' <summary>
    ''' Copies the shared xStringa50KG into the text box, so that its TextChanged handler parses it
    ''' on the UI thread.
    ''' </summary>
    Private Sub TimerBalanca50KG_Tick(sender As Object, e As EventArgs) Handles TimerBalanca50KG.Tick
        Me.TxtSerialBalanca50KG.Text = xStringa50KG
    End Sub

    ''' <summary>
    ''' Accepts a reading only when the text is longer than 12 characters, contains "4p" or "=p",
    ''' and is numeric once Chr(2) and those markers are removed. Example: Chr(2) &amp;
    ''' "4p0000253000" has 13 characters and leaves "0000253000", which is 253000; with Num2 at
    ''' 10000, C1Peso2 becomes 25.3.
    ''' </summary>
    Private Sub TxtSerialBalanca50KG_TextChanged(sender As Object, e As EventArgs) Handles TxtSerialBalanca50KG.TextChanged

        If Me.TxtSerialBalanca50KG.Text.Length > 12 Then
            Dim strtmp As String = TxtSerialBalanca50KG.Text.Replace(Chr(2), "")
            If strtmp.Contains("4p") Or strtmp.Contains("=p") Then
                If IsNumeric(strtmp.Replace("4p", "").Replace("=p", "")) Then
                    Dim vperso As Double = Convert.ToDouble(strtmp.Replace("4p", "").Replace("=p", ""))
                    Dim vpesol As Double = vperso / Convert.ToDouble(Num2.Value)
                    C1Peso2.Value = vpesol
                    ' A weight under xPesoMin clears xJaFiz, which re-arms the automatic cycle for
                    ' the next bag.
                    If vpesol < xPesoMin Then xJaFiz = False

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' With the 50 kg scale on a serial port, C1Peso mirrors the reading times 1000. A reading
    ''' under 20 re-enables BotaoProducao after a manual press has disabled it.
    ''' </summary>
    Private Sub C1Peso2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1Peso2.ValueChanged
        If vIsPortaSerialBalanca50KG = 1 Then
            C1Peso.Value = C1Peso2.Value * 1000
            If C1Peso2.Value < 20 Then
                BotaoProducao.Enabled = True
            End If
        End If
        ' With vIsBotaoProd at 0, readings above vTolPesoVar are tracked. From xPesoMin - 2
        ' upward, while xJaFiz is False, xTimePeso is restamped and BackBalanca50KG is started;
        ' e.g. xPesoMin 25 arms from 23.0. Each qualifying reading restamps xTimePeso, even while
        ' the worker runs, so Producao1 waits until no such reading has arrived for about a
        ' second.
        If vIsBotaoProd = 0 Then
            If C1Peso2.Value > vTolPesoVar Then
                xPesoMedido = C1Peso2.Value
                If C1Peso2.Value < xPesoMin Then xJaFiz = False
                If C1Peso2.Value >= xPesoMin - 2 Then
                    If xJaFiz = False Then
                        xTimePeso = Now
                        If BackBalanca50KG.IsBusy <> True Then
                            ' start the asynchronous operation
                            BackBalanca50KG.RunWorkerAsync()
                        End If

                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Busy-waits until DateDiff reports at least one second since xTimePeso, then sets xJaFiz.
    ''' Further readings of the same bag then cannot start another cycle until the weight falls
    ''' below xPesoMin.
    ''' </summary>
    Private Sub BackBalanca50KG_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackBalanca50KG.DoWork
Next0:
        If DateDiff(DateInterval.Second, xTimePeso, DateAndTime.Now) < 1 Then GoTo Next0
        xJaFiz = True
    End Sub
    ''' <summary>
    ''' The caption names the next action, so "Stop" means the port is open. Pending input is
    ''' discarded before closing, and AprePortaComBalanca50KG opens the port again.
    ''' </summary>
    Private Sub BtOpenPort_Click(sender As Object, e As EventArgs) Handles BtOpenPort.Click

        If BtOpenPort.Text = "Stop" Then
            serialPort50KG.DiscardInBuffer()
            serialPort50KG.Close()
            BtOpenPort.Text = "Start"
        Else
            AprePortaComBalanca50KG()
            BtOpenPort.Text = "Stop"
        End If
    End Sub
    ''' <summary>
    ''' Keeps only the digits 0 to 9 of xStringaBag, dropping every other character including Chr(2)
    ''' and Chr(3), and shows them in TxtSerialBag. It also passes the latest I/O-board string,
    ''' stripped of carriage returns and trimmed, to CarregaPlaca.
    ''' </summary>
    Private Sub TimerBalancaBag_Tick(sender As Object, e As EventArgs) Handles TimerBalancaBag.Tick


        Dim B As Integer
        Dim s1 As String = xStringaBag
        Dim s2 As String = ""
        For B = 1 To s1.Length
            If Mid(s1, B, 1) = "0" Then
                s2 = s2 + "0"
            ElseIf Mid(s1, B, 1) = "1" Then
                s2 = s2 + "1"
            ElseIf Mid(s1, B, 1) = "2" Then
                s2 = s2 + "2"
            ElseIf Mid(s1, B, 1) = "3" Then
                s2 = s2 + "3"
            ElseIf Mid(s1, B, 1) = "4" Then
                s2 = s2 + "4"
            ElseIf Mid(s1, B, 1) = "5" Then
                s2 = s2 + "5"
            ElseIf Mid(s1, B, 1) = "6" Then
                s2 = s2 + "6"
            ElseIf Mid(s1, B, 1) = "7" Then
                s2 = s2 + "7"
            ElseIf Mid(s1, B, 1) = "8" Then
                s2 = s2 + "8"
            ElseIf Mid(s1, B, 1) = "9" Then
                s2 = s2 + "9"
            End If
        Next
        TxtSerialBag.Text = s2

        s2 = xStringaPlaca
        s2 = s2.Replace(Chr(13), "").Trim
        CarregaPlaca(s2)
    End Sub
    ''' <summary>
    ''' Runs on the UI thread after the one-second wait. C1Peso takes the 50 kg reading times 1000
    ''' (25.3 becomes 25300) before Producao1 runs.
    ''' </summary>
    Private Sub BackBalanca50KG_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackBalanca50KG.RunWorkerCompleted
        C1Peso.Value = C1Peso2.Value * 1000
        Producao1()
    End Sub

    ''' <summary>
    ''' Needs user level 4 or higher and a running line. The dialog gets the printer and
    ''' weight-control settings and reports back through vPesoManual and vQuantManual. Both are
    ''' zeroed first, so closing the dialog without a quantity ends here.
    ''' </summary>
    Private Sub BtProducaoManual_Click(sender As Object, e As EventArgs) Handles BtProducaoManual.Click
        If vNivel < 4 Then
            MsgBox("Usuario nao habilitado", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If BtStart.Text = "Start" Then


            MsgBox("Startar producao para gerar producao manual", MsgBoxStyle.Critical)
            Exit Sub
        End If

        vIsPrinterManual = 0
        Dim _PesoLiquidoManual As New FrmProducaoManual
        _PesoLiquidoManual.xxPrinterDireta = vPrinterDireta
        _PesoLiquidoManual.xxIpZebra1 = vIpZebra1
        _PesoLiquidoManual.xxPortaZebra1 = vPortaZebra1
        _PesoLiquidoManual.xxZebra1 = vPrinterZebra1
        _PesoLiquidoManual.xxIsCOntrolaPeso = vIsControlaPeso
        _PesoLiquidoManual.xxIsBalancaPresente = IsBalancaPresente
        ' With the "Manual" trigger, the quantity defaults to the planned xQtPrevista and cannot
        ' exceed it. Otherwise the quantity is editable only when vIsImprimirQuantidade is 1.
        If xxTrigger = "Manual" Then
            _PesoLiquidoManual.NumQt.Maximum = CDec(xQtPrevista)
            _PesoLiquidoManual.NumQt.Value = CDec(xQtPrevista)
            _PesoLiquidoManual.NumQt.Enabled = True
        Else
            If vIsImprimirQuantidade = 1 Then
                _PesoLiquidoManual.NumQt.Enabled = True
            Else
                _PesoLiquidoManual.NumQt.Enabled = False
            End If

        End If

        vPesoManual = 0
        vQuantManual = 0
        _PesoLiquidoManual.C1Peso.Value = 0
        _PesoLiquidoManual.ShowDialog()
        If vQuantManual = 0 Then
            Exit Sub
        End If
        ' A positive weight is demanded only when a scale is present; otherwise C1Peso keeps its
        ' value until the loop below.
        If IsBalancaPresente = 1 Then
            If vPesoManual <= 0 Then
                MsgBox("Obrigatorio digitar um peso valido", MsgBoxStyle.Critical)
                Exit Sub
            End If
            C1Peso.Value = vPesoManual
        End If
        If vQuantManual > 100 Then
            MsgBox("Esperar a finalizacao do processo de impressao" & vbCrLf & "Clica OK para continuar", MsgBoxStyle.Information)
        End If
        ' Nothing is run unless input 1 is on. With 150 units, the wait message is shown first,
        ' then Producao1 runs 150 times while P1 advances from 1 to 150.
        If Ck01.Checked = True Then
            Dim i As Integer
            Cursor = Cursors.WaitCursor
            P1.Visible = True
            P1.Maximum = vQuantManual
            P1.Minimum = 0
            P1.BringToFront()
            Dim _xMsg As String
            ' The log names the printer: "_IP" uses the address and port, "_NOPRINT" means no
            ' labels, and any other value is the printer name itself.
            If vPrinterManual = "_IP" Then
                _xMsg = vPrinterManualIP & "/" & vPrinterManualPorta.ToString
            ElseIf vPrinterManual = "_NOPRINT" Then
                _xMsg = "SEM IMPRESSAO DE ETIQUETAS"
            Else
                _xMsg = vPrinterManual
            End If
            RegistraLog("Producao Manual", "", "Producao manual da Ordem de Producao: " & CbOrdemProd.Text &
                        vbCrLf & "Produto: " & CbProduto.Text & vbCrLf & "Quantidade: " & vQuantManual.ToString &
                        vbCrLf & "Peso: " & LblUltimoPeso.Text & vbCrLf & "Impressora: " & _xMsg, vUtente)
            ' DoEvents lets the wait cursor and progress bar appear before the loop. The loop then
            ' holds the UI thread until every unit is done.
            System.Windows.Forms.Application.DoEvents()
            For i = 1 To vQuantManual
                C1Peso.Value = vPesoManual
                Producao1()
                P1.Value = i
            Next
            Cursor = Cursors.Default
            P1.Visible = False
            P1.Value = 0
            P1.SendToBack()
            vIsPrinterManual = 0
        End If

    End Sub

    ''' <summary>
    ''' Closes the selected pallet before it is full. User level 4 is needed unless
    ''' LiberarBotaoPallet is non-zero.
    ''' </summary>
    Private Sub Button3_Click_1(sender As Object, e As EventArgs) Handles Button3.Click
        If LiberarBotaoPallet = 0 Then
            If vNivel < 4 Then
                MsgBox("Usuario nao habilitado", MsgBoxStyle.Critical)
                Exit Sub
            End If
        End If
        Dim i As Integer = MsgBox("Tem certeza?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical)
        ' Any answer other than Yes cancels.
        If i <> vbYes Then
            Exit Sub
        End If
        Dim _sql As String
        Dim con As ADODB.Connection = ConectarDB()
        ' Only production rows already marked conferido are flagged as closed. The pallet row gets
        ' the print timestamp and xQtPerPallet as its box count.
        _sql = "update Producao set PalletFechado = 1 where conferido = 1 and idPallet = " & Str(xIdPalletSel) &
            " and idOrdemProd = " & Str(xIdOrdemProdSel)
        con.Execute(_sql)

        _sql = "update Pallet set Fechado = 1,DataHoraPrint = '" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "',QtCaixas = " & Str(xQtPerPallet) &
            " where idPallet = " & Str(xIdPalletSel)

        con.Execute(_sql)

        Dim strZPL As New StringBuilder

        ' The label script is built once and used both for storing and for printing.
        strZPL = CriaZPLPallet(xIdOrdemProdSel, xIdPalletSel, C1F2)
        ' A failure while storing the script is swallowed, so the label is still printed and a new
        ' pallet still created. When vIsConvertZPL is 1, the stored script is first passed through
        ' Conversor.StringToBinary.
        Try
            If vIsConvertZPL = 1 Then
                _sql = "update pallet set scriptZPL = '" & DoubleApice(Conversor.StringToBinary(strZPL.ToString, " ")) &
                    "' where idPallet = " & Str(xIdPalletSel)
            Else
                _sql = "update pallet set scriptZPL = '" & DoubleApice(strZPL.ToString) & "' where idPallet = " & Str(xIdPalletSel)
            End If
            con.Execute(_sql)
        Catch ex As Exception

        End Try
        If vPrinterDiretaPallet = 1 Then
            EnviaZebra(strZPL.ToString, vIpZebraPallet, vPortaZebraPallet)
        Else
            ImprimeZPL(strZPL.ToString, vPrinterZebraPallet)
        End If

        RegistraLog("", "Pallet", "Finalizou pallet incompleto: " & LblPalletRG.Text, vUtente)
        ' A new pallet for the same order becomes the selection. The order is then reloaded,
        ' unless xLoad is set, and the report data is refreshed.
        xIdPalletSel = CriaPallet(xIdOrdemProdSel)
        con.Close()
        con = Nothing

        xIdOrdemProd = CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor
        If xLoad = False Then

            vRespostaBalnacaOK = False
            SelecionaOrdem(xIdOrdemProd)


        End If

        CarregaDadosReport()

    End Sub


    ''' <summary>
    ''' Runs Producao1 each time input 5 turns on, since TimerPlaca changes Checked only when the
    ''' input changes. It does so only when vIsProducaoBalanca is 0, and there is no BtStart check.
    ''' </summary>
    Private Sub Ck05_CheckedChanged(sender As Object, e As EventArgs) Handles Ck05.CheckedChanged
        If Ck05.Checked = True Then
            If vIsProducaoBalanca = 0 Then
                Producao1()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The button stays disabled until C1Peso2_ValueChanged sees a 50 kg reading under 20.
    ''' </summary>
    Private Sub BotaoProducao_Click(sender As Object, e As EventArgs) Handles BotaoProducao.Click
        Producao1()
        BotaoProducao.Enabled = False
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' One-shot: the big-bag triggers only enable this timer. Producao1 therefore runs once on the
    ''' next tick, on the UI thread, and the timer then switches itself off.
    ''' </summary>
    Private Sub TimerBigBag_Tick(sender As Object, e As EventArgs) Handles TimerBigBag.Tick
        Producao1()
        BtProduzirBigBag.Enabled = True
        TimerBigBag.Enabled = False
    End Sub
    ''' <summary>
    ''' Mirrors xEntradas(1) to xEntradas(16) onto Ck01 to Ck16; index 0 is not read here. Changes
    ''' on Ck04, Ck05 and Ck06 start their handlers' actions.
    ''' </summary>
    Private Sub TimerPlaca_Tick(sender As Object, e As EventArgs) Handles TimerPlaca.Tick

        Ck01.Checked = xEntradas(1)
        Ck02.Checked = xEntradas(2)
        Ck03.Checked = xEntradas(3)
        Ck04.Checked = xEntradas(4)
        Ck05.Checked = xEntradas(5)
        Ck06.Checked = xEntradas(6)
        Ck07.Checked = xEntradas(7)
        Ck08.Checked = xEntradas(8)
        Ck09.Checked = xEntradas(9)
        Ck10.Checked = xEntradas(10)
        Ck11.Checked = xEntradas(11)
        Ck12.Checked = xEntradas(12)
        Ck13.Checked = xEntradas(13)
        Ck14.Checked = xEntradas(14)
        Ck15.Checked = xEntradas(15)
        Ck16.Checked = xEntradas(16)
    End Sub 'TimerPlaca_Tick
    ''' <summary>
    ''' Never returns: it parses the latest xStringaPlaca with CarregaPlaca in a loop without pause.
    ''' BackPlaca therefore stays busy, and its completion event never fires.
    ''' </summary>
    Private Sub BackPlaca_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackPlaca.DoWork

FAI:
        Dim s2 As String = xStringaPlaca
        s2 = s2.Replace(Chr(13), "").Trim
        CarregaPlaca(s2)

        GoTo FAI

    End Sub

    ''' <summary>
    ''' When input 6 turns on while the line runs, a big-bag Producao1 is queued.
    ''' </summary>
    Private Sub Ck06_CheckedChanged(sender As Object, e As EventArgs) Handles Ck06.CheckedChanged

        If Ck06.Checked = True Then

            If BtStart.Text = "Start" Then
                Exit Sub
            End If
            TimerBigBag.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' The button stays disabled until TimerBigBag has run Producao1, which blocks repeated presses
    ''' in between.
    ''' </summary>
    Private Sub BtProduzirBigBag_Click(sender As Object, e As EventArgs) Handles BtProduzirBigBag.Click

        If BtStart.Text = "Start" Then
            Exit Sub
        End If
        BtProduzirBigBag.Enabled = False
        TimerBigBag.Enabled = True
    End Sub

    Private Sub Produzirf7ToolStripMenuItem_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Produzirf8ToolStripMenuItem_Click(sender As Object, e As EventArgs)


    End Sub

    ''' <summary>
    ''' F7 reaches BtProduzir_Click only when vIsBotaoProd is 1; with 0, the 50 kg scale drives
    ''' Producao1 through C1Peso2_ValueChanged.
    ''' </summary>
    Private Sub F7ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F7ToolStripMenuItem.Click

        If vIsBotaoProd = 1 Then
            Call BtProduzir_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' F8 repeats the big-bag button's action, but only when vIsBotaoBigBag is 1.
    ''' </summary>
    Private Sub F8ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F8ToolStripMenuItem.Click
        If vIsBotaoBigBag = 1 Then
            If BtStart.Text = "Start" Then
                Exit Sub
            End If
            BtProduzirBigBag.Enabled = False
            TimerBigBag.Enabled = True
        End If
    End Sub

    Private Sub Panel9_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel9.Paint

    End Sub
    ''' <summary>
    ''' For the user ADMIN, in any letter case, a double click opens a command prompt. The "runas"
    ''' verb asks Windows for elevation, and the verb is honoured only with UseShellExecute set to
    ''' True.
    ''' </summary>
    Private Sub Panel9_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Panel9.DoubleClick
        If vUtente.ToUpper = "ADMIN" Then
            Dim p As New Process
            p.StartInfo.FileName = "cmd.exe "
            p.StartInfo.Verb = "runas"
            p.StartInfo.UseShellExecute = True
            p.Start()
        End If
    End Sub

    ''' <summary>
    ''' Pulses the reject output: wait vAtrasoRejeito ms, switch on, wait vTempoRejeito ms, switch
    ''' off. For example, 500 and 200 give a 200 ms pulse that starts half a second after the
    ''' trigger. In mode 1 the code is written as configured to switch on and in lower case to
    ''' switch off. In mode 2 the xSaidas flag at TransformaSaida's index is set and then cleared.
    ''' </summary>
    Private Sub BackRejeito_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackRejeito.DoWork
        If vSaidaRejeito <> "" Then
            Thread.Sleep(vAtrasoRejeito)
            If vIsPortaSerialPlaca = 1 Then
                If serialPort3.IsOpen Then
                    serialPort3.Write(vSaidaRejeito)
                End If
            ElseIf vIsPortaSerialPlaca = 2 Then
                xSaidas(TransformaSaida(vSaidaRejeito)) = True
            End If
            Thread.Sleep(vTempoRejeito)
            If vIsPortaSerialPlaca = 1 Then
                If serialPort3.IsOpen Then
                    serialPort3.Write(vSaidaRejeito.ToLower)
                End If
            ElseIf vIsPortaSerialPlaca = 2 Then
                xSaidas(TransformaSaida(vSaidaRejeito)) = False
            End If
            ' With isCLPS71200 at 1, FIFORejeitar starts on a background thread whether or not a
            ' reject output is configured. A background thread does not keep the application
            ' running.
            If isCLPS71200 = 1 Then
                ThreadFIFORejeitar = New Thread(New ThreadStart(AddressOf FIFORejeitar))
                ThreadFIFORejeitar.IsBackground = True
                ThreadFIFORejeitar.Start()
            End If
        Else
            If isCLPS71200 = 1 Then
                ThreadFIFORejeitar = New Thread(New ThreadStart(AddressOf FIFORejeitar))
                ThreadFIFORejeitar.IsBackground = True
                ThreadFIFORejeitar.Start()
            End If
        End If

    End Sub

    Private Sub C1F5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1F5.Click

    End Sub

    ''' <summary>
    ''' Sends the text of TxtInput3 to the given IP and port. CInt raises an exception if TextBox2
    ''' does not hold a number.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        EnviaZebra(TxtInput3.Text, txtIP.Text, CInt(TextBox2.Text))
    End Sub
    ''' <summary>
    ''' Adds printer columns to LinhaProd when IsCampo reports them missing. The second check looks
    ''' only at PortaImpressora and adds IPImpressora in the same statement.
    ''' </summary>
    Private Sub AggiornaDataBase()
        Dim _sql As String = ""
        Dim con As ADODB.Connection = ConectarDB()
        If IsCampo("Impressora", "LinhaProd") = False Then
            _sql = "alter table LinhaProd add column Impressora varchar(50)"
            con.Execute(_sql)

        End If
        If IsCampo("PortaImpressora", "LinhaProd") = False Then
            _sql = "alter table LinhaProd add column PortaImpressora varchar(50),add column IPImpressora varchar(50)"
            con.Execute(_sql)

        End If


        con.Close()
        con = Nothing

    End Sub

    ''' <summary>
    ''' Works only while production is stopped: it reloads orders, labels and products, flips
    ''' xVerTodasOPs and starts TimerVerOP.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If BtStart.Text = "Start" Then
            CarregaOrdemProd()
            CarregaEtiquetas()
            CarregaProdutos()
            xVerTodasOPs = Not xVerTodasOPs
            TimerVerOP.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Makes the same on/off pulse as BackRejeito, using xSaidaSinalizador, vAtrasoSinalizador and
    ''' vTempoSinalizador, but starts no FIFO thread.
    ''' </summary>
    Private Sub BackSinalizador_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackSinalizador.DoWork
        If xSaidaSinalizador <> "" Then
            Thread.Sleep(vAtrasoSinalizador)
            If vIsPortaSerialPlaca = 1 Then
                If serialPort3.IsOpen Then
                    serialPort3.Write(xSaidaSinalizador)
                End If
            ElseIf vIsPortaSerialPlaca = 2 Then
                xSaidas(TransformaSaida(xSaidaSinalizador)) = True
            End If
            Thread.Sleep(vTempoSinalizador)
            If vIsPortaSerialPlaca = 1 Then
                If serialPort3.IsOpen Then
                    serialPort3.Write(xSaidaSinalizador.ToLower)
                End If
            ElseIf vIsPortaSerialPlaca = 2 Then
                xSaidas(TransformaSaida(xSaidaSinalizador)) = False
            End If

        End If
    End Sub
End Class
