' Handles the form's talk with the line controllers and the scale-driven production triggers. A
' worker loop polls a Modbus controller for the two line sensors, starts Producao1 on a background
' thread for the selected line and pulses that line's reset coil. A Siemens S7 connection through
' S7.Net is read either by timerS71200 or by the S71200 loop for the print sensor bit, and is
' written to pulse the FIFO reject, not-reject and clear bits. A 50 ms UI timer turns the line
' combo box into LinhaSelecionnada, which the Modbus loop reads, and consumes one-shot flags set
' elsewhere. Controller status is shared through fields such as StatusCLp, t2 and
' cntreconectarS71200.
Imports System.ComponentModel
Imports System.Threading
Imports ADODB
Imports LeituraBalanca
Imports S7.Net
Imports System.Net
Imports System.Net.Sockets
Imports EasyModbus

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'Definição variáveis

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is disposed even if disposing the component container
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer

    Private Sub Ck08_CheckedChanged(sender As Object, e As EventArgs) Handles Ck08.CheckedChanged
        ' Acts only on the check, not the uncheck, and only when the extra scale is enabled.
        If Ck08.Checked = True Then
            If vIsBalancaExtra = 1 Then
                ' Stable readings outside 49.8 to 50.8 are replaced by fixed values before
                ' scaling: 49.0 becomes 50.02 and then 50020, 51.0 becomes 50.01 and then 50010,
                ' while 50.3 stays and gives 50300.
                Dim pesoConvertido = TextBoxBalanca01.ValorPesoEstavel
                If TextBoxBalanca01.ValorPesoEstavel < 49.8 Then
                    pesoConvertido = 50.02
                End If
                If TextBoxBalanca01.ValorPesoEstavel > 50.8 Then
                    pesoConvertido = 50.01
                End If
                ' Producao1 runs on the calling thread here, not on the t2 background thread used
                ' by the Modbus loop.
                C1Peso.Value = pesoConvertido * 1000
                Producao1()
            End If
        End If
    End Sub

    Private Sub Ck09_CheckedChanged(sender As Object, e As EventArgs) Handles Ck09.CheckedChanged
        ' Same clamping and scaling as Ck08, but it reads the second scale control.
        If Ck09.Checked = True Then
            If vIsBalancaExtra = 1 Then
                Dim pesoConvertido = TextBoxBalanca02.ValorPesoEstavel
                If TextBoxBalanca02.ValorPesoEstavel < 49.8 Then
                    pesoConvertido = 50.02
                End If
                If TextBoxBalanca02.ValorPesoEstavel > 50.8 Then
                    pesoConvertido = 50.01
                End If
                C1Peso.Value = pesoConvertido * 1000
                Producao1()
            End If
        End If
    End Sub

    Private Sub TextBoxBalanca02_Load(sender As Object, e As EventArgs)

    End Sub

    Private Sub TextBoxBalanca02_LeitorTextChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub TextBox4_TextChanged(sender As Object, e As EventArgs) Handles TextBox4.TextChanged

    End Sub

    Private Sub TextBoxBalanca01_Load_1(sender As Object, e As EventArgs) Handles TextBoxBalanca01.Load

    End Sub

    Private Sub Ck07_CheckedChanged(sender As Object, e As EventArgs) Handles Ck07.CheckedChanged
        If Ck07.Checked = True Then
            ' The button showing "Start" means production is stopped, so the big-bag timer is left
            ' off.
            If BtStart.Text = "Start" Then
                Exit Sub
            End If
            TimerBigBag.Enabled = True
        End If


    End Sub

    Private Sub Ck10_CheckedChanged(sender As Object, e As EventArgs) Handles Ck10.CheckedChanged
        If Ck10.Checked = True Then
            ' Only enables TimerBigBag while production is running. Unchecking never disables it
            ' here.
            If BtStart.Text = "Start" Then
                Exit Sub
            End If

            TimerBigBag.Enabled = True
        End If

    End Sub


    Private Sub RecieveModBus()
        ' Meant to run on a worker thread. Every UI change below goes through Me.Invoke to reach
        ' the form's thread.
        TimerStatusCLPBool = True
        Dim start As Boolean = True
        serv.Logging(Serv.LogNivel.TRACE, "Conectando ao CLP", "")
        EMB = New ModbusClient
        EMB.IPAddress = ModuloSupervisorio.IPCLP
        EMB.Port = PortaCLP
        ' start is never set to False, so the loop only ends with its thread. Exceptions are
        ' caught inside, so polling continues after errors.
        Do While start = True
            Try


                ' The 200 ms pause also paces retries after a failed connect.
                Thread.Sleep(200)

                'Abrir a Connection
                If Not EMB.Connected Then
                    ' A connect pass reads nothing. Since each successful read ends with
                    ' Disconnect, passes alternate between connecting and reading.
                    EMB.Connect()

                Else
                    If EMB.Connected Then

                        Dim DadosCoil As Boolean() = EMB.ReadCoils(0, 4)
                        serv.Logging(Serv.LogNivel.TRACE, "Leitura recebida do CLP", "")

                        If DadosCoil(0) = True Then
                            Sensor1Aacionado = True
                            Me.Invoke(Sub() chkSensorLinha1.Checked = True)
                            If LinhaSelecionnada = "Linha 1" Then
                                ' A new production thread starts only when the previous one has
                                ' ended, so a sensor held on does not stack runs. t2 must already
                                ' hold a Thread object, or IsAlive cannot be called.
                                If t2.IsAlive() = False Then

                                    t2 = New Thread(AddressOf Producao1)
                                    t2.IsBackground = True
                                    t2.Start()
                                End If
                                ' The reset coil is held on for 300 ms and then cleared, and the
                                ' checkbox mirrors the pulse.
                                EMB.WriteSingleCoil(1, True)
                                Me.Invoke(Sub() chkResetLinha1.Checked = True)
                                Thread.Sleep(300)
                                EMB.WriteSingleCoil(1, False)
                                Me.Invoke(Sub() chkResetLinha1.Checked = False)
                            End If
                        Else
                            Sensor1Aacionado = False
                            Me.Invoke(Sub() chkSensorLinha1.Checked = False)
                        End If

                        If DadosCoil(2) = True Then
                            Sensor2Aacionado = True
                            Me.Invoke(Sub() chkSensorLinha2.Checked = True)
                            ' Coils 2 and 3 are handled like coils 0 and 1, but only while "Linha
                            ' 2" is selected.
                            If LinhaSelecionnada = "Linha 2" Then
                                If t2.IsAlive() = False Then

                                    t2 = New Thread(AddressOf Producao1)
                                    t2.IsBackground = True
                                    t2.Start()
                                End If
                                EMB.WriteSingleCoil(3, True)
                                Me.Invoke(Sub() chkResetLinha2.Checked = True)
                                Thread.Sleep(300)
                                EMB.WriteSingleCoil(3, False)
                                Me.Invoke(Sub() chkResetLinha2.Checked = False)
                            End If
                        Else
                            Sensor2Aacionado = False
                            Me.Invoke(Sub() chkSensorLinha2.Checked = False)

                        End If

                        StatusCLp = "Conectado"
                        Me.Invoke(Sub() chkCLPConectado.BackColor = Color.Green)
                        ' The connection is dropped after each read, so the next pass reconnects.
                        EMB.Disconnect()

                    Else
                        StatusCLp = "Desconectado"
                        Me.Invoke(Sub() chkCLPConectado.BackColor = Color.Red)
                    End If
                End If
            Catch ex As Exception
                ' A timeout shows in yellow, every other error as "Desconectado" in red. The loop
                ' then keeps retrying.
                If ex.Message = "connection timed out" Then
                    ' Only the exact text "connection timed out" counts as a timeout. Any other
                    ' wording gets the red branch.
                    StatusCLp = "Falha conexão CLP."
                    Me.Invoke(Sub() chkCLPConectado.BackColor = Color.Yellow)
                End If
                serv.Logging(Serv.LogNivel.ERRO, "Erro ao comunicar por ModBus " & ex.StackTrace, "")
                If ex.Message <> "connection timed out" Then
                    StatusCLp = "Desconectado"
                    Me.Invoke(Sub() chkCLPConectado.BackColor = Color.Red)
                End If
            End Try
        Loop

    End Sub

    Private Sub ProducaoModBus()

        ' Sends the label only while production runs, that is, while the button shows "Stop".
        If BtStart.Text = "Stop" Then

            Dim xyCodigoZPL As New System.Text.StringBuilder
            ' The field is converted with CObj and appended to a fresh builder, and its text is
            ' then sent to vIpZebra1 on vPortaZebra1.
            xyCodigoZPL.Append(CObj(Me.xyCodigoZPL))
            EnviaZebra(xyCodigoZPL.ToString, vIpZebra1, vPortaZebra1)


        End If
    End Sub

    Private Sub StartThreads()

        ' A 50 ms tick makes the flags checked below react almost at once.
        TimerAtualizaTela.Interval = 50
        TimerAtualizaTela.Start()

    End Sub

    Private Sub TimerAtualizaTela_Tick(sender As Object, e As EventArgs) Handles TimerAtualizaTela.Tick
        Try


            Dim servico As New Serv
            If xxTrigger = "Balanca Dados Fixos" Then
                ' The flag is cleared before the thread starts, so each time the flag is set
                ' Producao1 runs once in the background.
                If vBoolBalancaDadosFixos = True Then
                    vBoolBalancaDadosFixos = False
                    thrBalancaDadosFixos = New Thread(AddressOf Producao1)
                    thrBalancaDadosFixos.IsBackground = True
                    thrBalancaDadosFixos.Start()
                End If
            End If

            ' Maps the selection to the value RecieveModBus compares against. With no selection,
            ' LinhaSelecionnada keeps its last value.
            If ComboBoxLinha.SelectedItem IsNot Nothing AndAlso ComboBoxLinha.SelectedItem.ToString <> Nothing Then
                If ComboBoxLinha.SelectedItem.ToString = "Linha 1" Then
                    LinhaSelecionnada = "Linha 1"
                ElseIf ComboBoxLinha.SelectedItem.ToString = "Linha 2" Then
                    LinhaSelecionnada = "Linha 2"
                Else
                    LinhaSelecionnada = ""
                    ' Runs on every tick while an unknown item stays selected.
                    MessageBox.Show("Linha não existente.")
                End If
            End If

            If CbEtiquetaBool = True Then
                ' Also a one-shot flag: it is cleared first, so CarregaEtiquetas runs once for
                ' each time it is set.
                CbEtiquetaBool = False
                CarregaEtiquetas()
            End If

        Catch ex As Exception
            serv.Logging(Serv.LogNivel.ERRO, "Erro ao atualizar tela. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "")
        End Try
    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub FIFORejeitar()
        Dim servico As New Serv
        Try
            ' GetAwaiter().GetResult() blocks until each write is done, so the bit stays on for
            ' TempoPulsoCLP milliseconds between the two writes.
            PLCEscrita.WriteAsync("M20.1", True).GetAwaiter().GetResult()
            servico.Logging(Serv.LogNivel.DEBUG, "Enviado para bit FIFORejeitar (M22.1) = True", "")
            Thread.Sleep(TempoPulsoCLP)
            PLCEscrita.WriteAsync("M20.1", False).GetAwaiter().GetResult()
            servico.Logging(Serv.LogNivel.DEBUG, "Enviado para bit FIFORejeitar (M22.1) = False ", "")
        Catch ex As Exception
            MsgBox("Erro no envio da mensagem de Fifo para Rejeitar: " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)

        End Try
    End Sub

    Private Sub FIFONaoRejeitar()
        Dim servico As New Serv
        ' The reject count is cleared before pulsing, and it stays cleared even if the write below
        ' fails.
        cntRejeitos = 0
        Try
            PLCEscrita.WriteAsync("M20.2", True).GetAwaiter().GetResult()
            servico.Logging(Serv.LogNivel.DEBUG, "Enviado para bit FIFONaoRejeitar (M22.2) = True", "")
            Thread.Sleep(TempoPulsoCLP)
            PLCEscrita.WriteAsync("M20.2", False).GetAwaiter().GetResult()
            servico.Logging(Serv.LogNivel.DEBUG, "Enviado para bit FIFONaoRejeitar (M22.2) = False ", "")
        Catch ex As Exception
            MsgBox("Erro no envio da mensagem de Fifo para Não Rejeitar: " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Pushes only changes to the print sensor bit to the UI: Ck03 and the log are touched only
    ''' when the new value differs from vMemoriaSinalImpressao.
    ''' </summary>
    Private Sub timerS71200_Tick(sender As Object, e As EventArgs) Handles timerS71200.Tick
        Dim servico As New Serv
        Try


            If PLCLeitura.IsConnected Then
                ' Reads 2 bits from data block 10 starting at byte 0. Bit 0 is taken as the
                ' print sensor.
                vCoilsPLC = PLCLeitura.Read(DataType.DataBlock, 10, 0, S7.Net.VarType.Bit, 2, 0)
                vSinalSensorImpressao = vCoilsPLC(0)
                If vMemoriaSinalImpressao <> vSinalSensorImpressao Then
                    vMemoriaSinalImpressao = vSinalSensorImpressao
                    If vSinalSensorImpressao = True Then
                        ' xTimeInicio marks the rising edge of the sensor. A falling edge only
                        ' updates the memory and the checkbox.
                        xTimeInicio = Now
                        servico.Logging(Serv.LogNivel.DEBUG, "Sinal do Sensor de Impressão Recebido", "")
                    End If
                    Ck03.Checked = vSinalSensorImpressao
                End If
            Else
                ' When disconnected, this tick only tries to open. Reading waits for the next
                ' tick.
                PLCLeitura.Open()
                If PLCLeitura.IsConnected Then
                    servico.Logging(Serv.LogNivel.DEBUG, "S71200 Conectado. " & Me.Tag & " " & Me.CbEtiqueta.Text, "") 'Inclui-se o nome da etiqueta para poder mapear qual linha está fazendo o erro de comunicação
                End If
            End If

        Catch ex As System.Exception
            ' The error label is set unless the exception message is empty.
            If ex.Message = "" And 1 = 1 Then
            Else
                LblError.Text = "CLP não conectado."
            End If

            ' The counter is not cleared on a good read, so the timer stops at the fifth caught
            ' error counted across ticks. Nothing here starts it again.
            cntreconectarS71200 += 1
            If cntreconectarS71200 >= 5 Then
                cntreconectarS71200 = 0
                timerS71200.Stop()
                Exit Sub
            End If
            servico.Logging(Serv.LogNivel.DEBUG, "Erro ao fazer leitura do CLP.  " & ex.Message & vbCrLf & ex.StackTrace, "")
            ' The 500 ms pause runs inside the tick handler before it returns.
            Thread.Sleep(500)
        End Try

    End Sub

    Private Sub S71200()
        Dim servico As New Serv
        Try


            ' Reads continuously with no pause for as long as state is True. It only updates
            ' vSinalSensorImpressao and does none of the edge handling done by the timer.
            While state 'Sempre que True.
                If PLCLeitura.IsConnected Then
                    vCoilsPLC = PLCLeitura.Read(DataType.DataBlock, 10, 0, S7.Net.VarType.Bit, 2, 0)
                    vSinalSensorImpressao = vCoilsPLC(0)
                Else
                    PLCLeitura.Open()

                    If PLCLeitura.IsConnected Then
                        servico.Logging(Serv.LogNivel.DEBUG, "S71200 Conectado. " & Me.Tag & " " & Me.CbEtiqueta.Text, "") 'Inclui-se o nome da etiqueta para poder mapear qual linha está fazendo o erro de comunicação
                    End If
                End If
            End While

        Catch ex As System.Exception
            ' Any exception ends the loop. The catch counts it, and the method then returns in
            ' every case, so it does not retry by itself.
            If ex.Message = "" And 1 = 1 Then
            Else
                LblError.Text = "CLP não conectado."
            End If

            cntreconectarS71200 += 1
            If cntreconectarS71200 >= 5 Then
                cntreconectarS71200 = 0
                Exit Sub
            End If
            servico.Logging(Serv.LogNivel.DEBUG, "Erro ao fazer leitura do CLP.  " & ex.Message & vbCrLf & ex.StackTrace, "")
            Thread.Sleep(500)
        End Try

    End Sub

    Private Sub FrmMain_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Dim servico As New Serv
        ' Each connection is closed when it is still open.
        If isCLPS71200 = 1 Then
            If PLCEscrita.IsConnected = True Then
                PLCEscrita.Close()
                LblError.Text = "S71200 Desconectado"
                servico.Logging(Serv.LogNivel.DEBUG, "SOFTWARE FECHADO: CLP SIEMENS S71200 desconectado", "")
            End If
            If PLCLeitura.IsConnected = True Then PLCLeitura.Close()
        End If
    End Sub

    Private Sub LimparFila()
        ' Clears the weight queue shown in the grid and resets the counters and flags tied to it,
        ' so the next production starts from an empty state.
        dgFIFOPeso.Rows.Clear()
        cntIdentificaPesoNoCodigo = 0
        cntRejeitos = 0
        strOutrosCampos = ""
        ctrlProducao1 = False
        ZPLTriggerEntradaCLP = ""
    End Sub

    Private Sub btnLimparFila_Click(sender As Object, e As EventArgs) Handles btnLimparFila.Click
        Dim servico As New Serv
        LimparFila()
        ' The local queue is cleared even when the controller is offline. The M20.3 pulse is sent
        ' only if connected, and its writes are not awaited, so the 100 ms gap is timed from when
        ' each write is started.
        If PLCEscrita.IsConnected Then
            PLCEscrita.WriteAsync("M20.3", True)
            Thread.Sleep(100)
            PLCEscrita.WriteAsync("M20.3", False)
        End If
        servico.Logging(Serv.LogNivel.DEBUG, "FIFO de peso zerado", "")

    End Sub


End Class
