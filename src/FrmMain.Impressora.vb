' Sends a print job string to a printer over raw TCP, runs a Telnet console on the same socket
' fields, and turns scale frames into a weight value. EnviaZebra and btnConnect_Click both open
' clientSocket3 and start RunClient3 on a background thread, which reads bytes, passes them to
' GetDispData3 to strip and answer Telnet negotiation, and hands the text to ShowText3 through the
' shared fields DispData3 and readData3. Scale text collects in TxtDisplay until a terminator,
' moves to TxtSerialBalanca, is parsed into C1Peso, and C1Peso_ValueChanged then updates the
' last-weight label. TimerClock polls the selected production order, and FormClosing refuses to
' close unless the user is logged in and production is stopped, then tears down sockets and
' threads.
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Telnet"

#End Region


    ''' <summary>
    ''' Returns a RetornoZebra whose xOk is True only when connect, write and close raised nothing
    ''' and xErro stayed empty. A connect failure returns at once with the exception text. The job
    ''' is encoded as ASCII after the optional AlteraZPLAcentos pass, and .NET's ASCII encoder turns
    ''' any character above 127 into '?'.
    ''' </summary>
    Private Function EnviaZebra(ByVal eptZPL As String, ByVal eptIP As String, ByVal eptPorta As Integer) As RetornoZebra
        Dim response3 As New RetornoZebra
        response3.xErro = ""
        response3.xOk = False

        If vIsAlteraZplAcentos = 1 Then
            eptZPL = AlteraZPLAcentos(eptZPL)
        End If

        Try
            clientSocket3 = New System.Net.Sockets.TcpClient()
            ' A send timeout of 0 means no limit, so the write below blocks until the printer
            ' accepts every byte.
            clientSocket3.SendTimeout = 0

            clientSocket3.Connect(eptIP, eptPorta)

            serverStream3 = clientSocket3.GetStream()

            ' The reader thread shows any printer reply in TxtDisplay3 while the job is open. It
            ' ends by itself once the socket closes (aborting it just after Start crashes Mono).
            telnetThread3 = New System.Threading.Thread(AddressOf RunClient3)
            telnetThread3.Start()

        Catch ex As Exception
            response3.xErro = ex.Message
            EnviaZebra = response3
            Exit Function
        End Try


        ' If the socket dropped after Connect, nothing is sent, and the "Desconectado" text keeps
        ' xOk False in the final block.
        If clientSocket3.Connected Then
            Dim outStream As Byte() = System.Text.Encoding.ASCII.GetBytes(eptZPL)
            serverStream3.Write(outStream, 0, outStream.Length)
        Else
            response3.xErro = "Desconectado"
            response3.xOk = False
        End If

        ' Closing the socket makes the reader thread's Read return 0 or throw, which ends
        ' RunClient3. The thread reference is only cleared here, not joined, so a reply arriving
        ' after the close is not shown.
        Try
            If Not IsNothing(clientSocket3) Then
                clientSocket3.Close()
            End If

            If Not IsNothing(telnetThread3) Then
                telnetThread3 = Nothing
            End If

            If response3.xErro = "" Then response3.xOk = True
            EnviaZebra = response3
        Catch ex As Exception
            response3.xErro = ex.Message
            response3.xOk = False
            EnviaZebra = response3
        End Try

    End Function

    ''' <summary>
    ''' Runs on the reader thread, so it re-enters itself on the UI thread through Invoke. Invoke
    ''' waits for the append to finish, so readData3 cannot be overwritten by the next read while it
    ''' is being shown.
    ''' </summary>
    Private Sub ShowText3()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ShowText3))
        Else
            TxtDisplay3.Text += readData3
            TxtDisplay3.SelectionStart = TxtDisplay3.TextLength
            TxtDisplay3.ScrollToCaret()
        End If
    End Sub

    ''' <summary>
    ''' The button caption doubles as the connection state. The port comes from TextBox2 through
    ''' CInt, so non-numeric text throws, the message box appears, and the caption stays "Conectar".
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click


        If btnConnect.Text = "Conectar" Then

            Try
                clientSocket3 = New System.Net.Sockets.TcpClient()
                clientSocket3.Connect(txtIP.Text, CInt(TextBox2.Text))

                serverStream3 = clientSocket3.GetStream()

                telnetThread3 = New System.Threading.Thread(AddressOf RunClient3)
                telnetThread3.Start()

            Catch ex As Exception
                MessageBox.Show("Client application closing" & vbCrLf & ex.Message)
                Exit Sub
            End Try
            btnConnect.Text = "Desconectar"
        Else
            Try
                If Not IsNothing(clientSocket3) Then
                    clientSocket3.Close()
                End If

                ' Abort comes after Close, so a reader blocked in Read is released by the closed
                ' socket as well as by the abort.
                If Not IsNothing(telnetThread3) Then
                    telnetThread3.Abort()
                    telnetThread3 = Nothing
                End If
                btnConnect.Text = "Conectar"
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reader loop shared by EnviaZebra and the manual console. Each pass reads one chunk, lets
    ''' GetDispData3 split it into display text and negotiation replies, then shows the text.
    ''' </summary>
    Private Sub RunClient3()
        Try

            ' The loop ends when the socket drops or the device closes it (Read returns 0). A failed
            ' Read or a thread abort lands in the empty Catch.
            While (clientSocket3.Connected)

                serverStream3 = clientSocket3.GetStream()

                ' VB array bounds are inclusive, so this holds ReceiveBufferSize + 1 bytes. It is
                ' cut to the count returned by Read.
                Dim RecData As Byte() = New [Byte](clientSocket3.ReceiveBufferSize) {}
                Dim lidos As Integer = serverStream3.Read(RecData, 0, clientSocket3.ReceiveBufferSize)
                If lidos = 0 Then Exit While
                ' If Read returns 5, the array is trimmed to indices 0 to 4, so GetDispData3 sees
                ' exactly the 5 received bytes.
                ReDim Preserve RecData(lidos - 1)

                ' Receive & Parse Telnet Command
                GetDispData3(RecData)

                ' Read Data
                readData3 = DispData3
                ' Cleared because GetDispData3 appends to DispData3 with +=; without this, each
                ' chunk would repeat all the earlier text.
                DispData3 = ""

                ShowText3()

            End While

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Telnet parser: copies plain bytes into DispBuf3, answers option requests, and returns how
    ''' many display bytes were kept. Replies are queued during the scan and written in one go at
    ''' the end.
    ''' </summary>
    Public Function GetDispData3(ByRef RecvData3() As Byte) As Long
        Dim SendData As String = ""
        Dim SendData2() As Byte

        Dim size As Long
        ' size is the last index, not the count. DispBuf3 gets the same bounds as the input, so
        ' display bytes can never overflow it.
        size = UBound(RecvData3)
        ReDim DispBuf3(size)
        Dim x As Long
        x = 0
        Dim b2s As String = ""
        Dim Opt As Byte
        Dim State As Integer ' 0=Normal / 1=CMD_IAC / 2=CMD_DONT / 3=CMD_DO / 4=CMD_WONT / 5=CMD_WILL / 6=CMD_SB

        State = MOD_INIT
        Dim i As Long
        Dim b As Byte
        For i = 0 To size
            b = RecvData3(i)
            ' NUL bytes are dropped from the display text only; after DO, WILL and the like, 0 is
            ' the binary option.
            If b = 0 And State = MOD_INIT Then Continue For
            Select Case State
                Case MOD_INIT
                    If b = CMD_IAC Then
                        State = MOD_IAC_START
                    Else
                        DispBuf3(x) = RecvData3(i)
                        x += 1
                    End If
                Case MOD_IAC_START
                    Select Case b
                        Case CMD_DONT
                            State = MOD_DONT
                        Case CMD_DO
                            State = MOD_DO
                        Case CMD_WONT
                            State = MOD_WONT
                        Case CMD_WILL
                            State = MOD_WILL
                        Case CMD_SB
                            State = MOD_SB
                        ' Any other command byte after IAC is consumed, and parsing returns to
                        ' plain text.
                        Case Else
                            State = MOD_INIT
                    End Select
                Case MOD_DO
                    ' To DO, the code agrees with WILL for binary, suppress-go-ahead, terminal
                    ' type and window size, and refuses every other option with WONT. Window size
                    ' also gets an immediate subnegotiation carrying fixed size bytes.
                    Select Case RecvData3(i)
                        Case OPT_BIN
                            ' Byte-and-string concatenation turns each value into decimal text, so
                            ' replies are kept as a comma list of numbers. The list is parsed back
                            ' with Val before sending.
                            SendData = CMD_IAC & "," & CMD_WILL & "," & RecvData3(i)
                        Case OPT_SUPP
                            SendData = CMD_IAC & "," & CMD_WILL & "," & RecvData3(i)
                        Case OPT_TERM
                            SendData = CMD_IAC & "," & CMD_WILL & "," & RecvData3(i)
                        Case OPT_NAWS
                            SendData = CMD_IAC & "," & CMD_WILL & "," & RecvData3(i) & "," & CMD_IAC & "," & CMD_SB & "," & OPT_NAWS & "," & 0 & "," & 132 & "," & 0 & "," & 0 & "," & CMD_IAC & "," & CMD_SE
                        Case Else
                            SendData = CMD_IAC & "," & CMD_WONT & "," & RecvData3(i)
                    End Select
                    State = MOD_INIT
                Case MOD_WILL
                    ' To WILL, the code accepts binary, echo and suppress-go-ahead with DO, and
                    ' refuses the rest with DONT.
                    Select Case RecvData3(i)
                        Case OPT_BIN
                            SendData = CMD_IAC & "," & CMD_DO & "," & RecvData3(i)
                        Case OPT_ECHO
                            SendData = CMD_IAC & "," & CMD_DO & "," & RecvData3(i)
                        Case OPT_SUPP
                            SendData = CMD_IAC & "," & CMD_DO & "," & RecvData3(i)
                        Case Else
                            SendData = CMD_IAC & "," & CMD_DONT & "," & RecvData3(i)
                    End Select

                    State = MOD_INIT
                Case MOD_WONT
                    ' WONT for echo or suppress-go-ahead is acknowledged with DONT. Any other
                    ' option gets no reply.
                    Select Case RecvData3(i)
                        Case OPT_ECHO
                            SendData = CMD_IAC & "," & CMD_DONT & "," & RecvData3(i)
                        Case OPT_SUPP
                            SendData = CMD_IAC & "," & CMD_DONT & "," & RecvData3(i)
                    End Select
                    State = MOD_INIT
                Case MOD_DONT
                    Select Case RecvData3(i)
                        Case OPT_ECHO
                            SendData = CMD_IAC & "," & CMD_WONT & "," & RecvData3(i)
                        Case OPT_NAWS
                            SendData = CMD_IAC & "," & CMD_WONT & "," & RecvData3(i)
                    End Select
                    State = MOD_INIT
                Case MOD_SB
                    ' Only terminal type and new-environ subnegotiations are followed up to SE;
                    ' any other option sends parsing straight back to text.
                    Select Case RecvData3(i)
                        Case OPT_TERM
                            Opt = OPT_TERM
                            State = MOD_WAITFOR_SE
                        Case OPT_NENVIR
                            Opt = OPT_NENVIR
                            State = MOD_WAITFOR_SE
                        Case Else
                            State = MOD_INIT
                    End Select
                Case MOD_WAITFOR_SE
                    ' Only a terminal-type subnegotiation gets an answer, a fixed byte sequence
                    ' closed by IAC SE. A new-environ subnegotiation is read up to SE and ignored.
                    If RecvData3(i) = CMD_SE Then
                        If Opt = OPT_TERM Then
                            SendData = CMD_IAC & "," & CMD_SB & "," & OPT_TERM & "," & 0 & "," & 86 & "," & 84 & "," & 49 & "," & 48 & "," & 48 & "," & CMD_IAC & "," & CMD_SE
                        End If
                        State = MOD_INIT
                    End If
            End Select
            ' Replies join b2s with a comma only between entries, so a DO for an unknown option
            ' followed by a WILL for echo gives one list of six numbers.
            If SendData <> "" Then
                Dim Coll As String
                If b2s = "" Then Coll = "" Else Coll = ","
                b2s += Coll & SendData
                SendData = ""
            End If
        Next
        ' Kept bytes become characters through Chr, and line endings are normalised: CRLF becomes
        ' LF, lone CRs are dropped, and LF becomes CRLF. For example, "A", CR, LF, "B", CR, "C",
        ' LF becomes "A", CRLF, "BC", CRLF.
        If x > 0 Then
            ReDim Preserve DispBuf3(x - 1)
            For Each b In DispBuf3
                DispData3 += Chr(b)
            Next
            Dim DataF As String = Replace(DispData3, vbCrLf, vbLf)
            DataF = Replace(DataF, vbCr, "")
            DataF = Replace(DataF, vbLf, vbCrLf)
            DispData3 = DataF
        Else
            DispData3 = ""
        End If

        ' The return value counts display bytes only. Queued replies are sent after it is set.
        GetDispData3 = x

        If b2s = "" Then Exit Function
        ' Splitting "1,2,3" gives an upper bound of 2, so SendData2 holds 3 bytes, one per number.
        ReDim SendData2((UBound(Split(b2s, ","))))
        For i = 0 To UBound(Split(b2s, ","))
            SendData2(i) = Val(Split(b2s, ",")(i))
        Next
        ' The write runs on the reader thread over the same stream the loop reads from.
        serverStream3.Write(SendData2, 0, SendData2.Length)

    End Function

    ''' <summary>
    ''' Updates the clock on every tick. While BtStart reads "Stop" and vProducaoAuto is 1, it also
    ''' reads the selected order's status. Status 3 calls the start-button handler and then the
    ''' finish-order handler, in that order.
    ''' </summary>
    Private Sub TimerClock_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerClock.Tick

        TxtClock.Text = Format(Now, "HH:mm:ss")

        Dim vAdoR As ADODB.Recordset
        Dim xConn As ADODB.Connection
        Dim vSql As String

        If BtStart.Text = "Stop" Then
            If vProducaoAuto = 1 Then
                Dim vStatusOrdem As Integer
                xConn = ConectarDB()
                vAdoR = New ADODB.Recordset
                vSql = "select idStatusOp from OrdemProd where idOrdemProd = " & CLng(CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)
                vAdoR.Open(vSql, xConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
                If vAdoR.RecordCount > 0 Then
                    ' A NULL status and a missing row both count as 0, so neither one triggers the
                    ' status-3 branch.
                    vStatusOrdem = IIf(IsDBNull(vAdoR.Fields("idStatusOP").Value), 0, vAdoR.Fields("idStatusOP").Value)
                Else
                    vStatusOrdem = 0
                End If
                vAdoR.Close()
                vAdoR = Nothing
                xConn.Close()
                xConn = Nothing
                If vStatusOrdem = 3 Then
                    Call BtStart_Click(Nothing, Nothing)
                    Call BtFinOP_Click(Nothing, Nothing)
                Else

                End If
            Else

            End If
        Else

        End If

    End Sub

    ''' <summary>
    ''' Closing is cancelled while nobody is logged in (vNivel of 0 or less) or while production
    ''' runs. Only then are threads and sockets torn down.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If vNivel <= 0 Then
            MsgBox("Fazer login no sistema para sair", MsgBoxStyle.Critical)
            e.Cancel = True
        Else
            If BtStart.Text = "Stop" Then
                MsgBox("Finalizar a producao para sair do sistema", MsgBoxStyle.Critical)
                e.Cancel = True
            Else
                If Not IsNothing(ThreadReceive) Then
                    ThreadReceive.Abort()
                    ThreadReceive = Nothing
                End If

                If Not IsNothing(xxFrm) Then
                    Call xxFrm.Close()
                End If


                ' Each teardown group has its own Try, so a failure in the first group does not
                ' skip the second.
                Try
                    If Not IsNothing(clientSocket) Then
                        clientSocket.Close()
                        clientSocket = Nothing
                    End If

                    If Not IsNothing(telnetThread) Then
                        telnetThread.Abort()
                        telnetThread = Nothing
                    End If


                Catch ex As Exception
                End Try

                Try

                    If Not IsNothing(clientSocket2) Then
                        clientSocket2.Close()
                        clientSocket2 = Nothing
                    End If

                    If Not IsNothing(telnetThread2) Then
                        telnetThread2.Abort()
                        telnetThread2 = Nothing
                    End If

                    ' Wait for Receive Thread to abort
                    state = False
                    If TimerAtualizaTela.Enabled Then TimerAtualizaTela.Stop()
                    ' Pauses 50 ms between clearing state and aborting t1.
                    System.Threading.Thread.Sleep(50)
                    t1.Abort()


                Catch ex As Exception

                End Try
            End If
        End If


    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Buffers incoming scale text until a terminator arrives: character 3 (ETX) in intermittent
    ''' mode, CR otherwise. The whole buffer is then moved to TxtSerialBalanca, whose handler parses
    ''' it, and TxtDisplay is cleared for the next frame.
    ''' </summary>
    Private Sub TxtDisplay_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtDisplay.TextChanged

        If vIsBalancaIntermitente = 1 Then
            If TxtDisplay.Text.Contains(Chr(3)) Then
                TxtSerialBalanca.Text = TxtDisplay.Text
                TxtDisplay.Text = ""
            End If
        Else

            If TxtDisplay.Text.Contains(Chr(13)) Then
                TxtSerialBalanca.Text = TxtDisplay.Text
                TxtDisplay.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' All steps share one Try, so if clientSocket is Nothing the first line throws, the later
    ''' steps are skipped, and the label shows the error instead.
    ''' </summary>
    Private Sub DesconectarBalanca()
        Try
            clientSocket.Close()
            clientSocket = Nothing
            telnetThread.Abort()
            telnetThread = Nothing
            LblErrorBalanca.Text = "Balanca Desconectada"
        Catch ex As Exception
            LblErrorBalanca.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Clearing TxtSerialBalanca at the end fires this handler again with empty text, which
    ''' contains no terminator and does nothing.
    ''' </summary>
    Private Sub TxtSerialBalanca_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtSerialBalanca.TextChanged

        If vIsBalancaIntermitente = 1 Then
            If TxtSerialBalanca.Text.Contains(Chr(3)) Then
                If TxtSerialBalanca.Text.Contains("@") Then
                    ' Frames with '@' have STX, ETX and '@' stripped and are split on '|'. The
                    ' seventh field is the weight, times 1000 and rounded to 2 places, so a field
                    ' of "2" gives 2000.
                    Dim vBalIn As String = TxtSerialBalanca.Text.Replace(Chr(3), "").Replace(Chr(2), "").Replace("@", "")
                    Dim vPeso As String
                    ' Frames of 15 characters or fewer give weight 0.
                    If TxtSerialBalanca.Text.Length > 15 Then
                        Dim vArrStr() As String = Split(vBalIn, "|")
                        vPeso = vArrStr(6)
                        If IsNumeric(vPeso) Then
                            C1Peso.Value = Math.Round(Convert.ToDouble(vPeso) * 1000, 2)
                        Else
                            C1Peso.Value = 0
                        End If

                    Else
                        C1Peso.Value = 0
                    End If
                Else
                    Dim vBalIn As String = TxtSerialBalanca.Text.Replace(Chr(2), "")
                    If vBalIn.Contains(Chr(16)) Then
                        ' Other intermittent frames need character 16. Six characters from
                        ' position 6 (1-based) are the weight, and an 'r' makes it negative. Above
                        ' 10 with a 'p', Producao1 runs once, and the xJaFiz latch resets only
                        ' when a frame of 10 or less arrives. For example, frames of 12 with 'p',
                        ' then 12 with 'p', then 8, then 12 with 'p' call Producao1 twice.
                        Dim vPeso As String = Mid(vBalIn, 6, 6)
                        If IsNumeric(vPeso) Then
                            Dim vPesoC As Double = Convert.ToDouble(vPeso)
                            If vBalIn.Contains("r") Then
                                vPesoC = vPesoC * -1
                            End If
                            C1Peso.Value = vPesoC
                            If vPesoC <= 10 Then
                                xJaFiz = False
                            End If
                            If vPesoC > 10 Then
                                If vBalIn.Contains("p") Then
                                    If xJaFiz = False Then
                                        xJaFiz = True
                                        If vIsBotaoProd = 0 Then
                                            Call Producao1()
                                        Else

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        C1Peso.Value = 0
                    End If
                End If
                Me.TxtSerialBalanca.Text = ""
            End If
        Else
            If TxtSerialBalanca.Text.Contains(Chr(13)) Then
                Dim vBalIn As String
                Dim vAsc As Boolean = True
                Try
                    Dim vBalIn2 As String = TxtSerialBalanca.Text
                    ' In continuous mode, the configured start and end strings, STX and CRLF are
                    ' removed before parsing.
                    If vStringaBalancaIni <> "" Then
                        If vBalIn2.Contains(vStringaBalancaIni) Then
                            vBalIn2 = vBalIn2.Replace(vStringaBalancaIni, "")
                        End If
                    End If
                    If vStringaBalancaFin <> "" Then
                        If vBalIn2.Contains(vStringaBalancaFin) Then
                            vBalIn2 = vBalIn2.Replace(vStringaBalancaFin, "")
                        End If
                    End If
                    If vBalIn2.Contains(Chr(2)) Then
                        vBalIn2 = vBalIn2.Replace(Chr(2), "")
                    End If
                    If vBalIn2.Contains(vbCrLf) Then
                        vBalIn2 = vBalIn2.Replace(vbCrLf, "")
                    End If


                    ' "Kg" or "KG" means the scale sends kilograms. "Gramas" and any other value
                    ' mean grams.
                    If vTipoPeso = "Gramas" Then
                        vAsc = True
                    ElseIf vTipoPeso = "Kg" Then
                        vAsc = False
                    ElseIf vTipoPeso = "KG" Then
                        vAsc = False
                    Else
                        vAsc = True
                    End If
                    vBalIn = vBalIn2.Replace("g", "").Replace(" ", "").Replace("k", "")
                    vBalIn = vBalIn2.Replace("g", "").Replace(" ", "").Replace("k", "").Replace(".", ",")

                    ' Kilograms are stored in C1Peso as grams, so 1,25 becomes 1250. Grams go
                    ' through Convert.ToInt32, so a value with a decimal part throws and the Catch
                    ' sets the weight to 0.
                    If vAsc = False Then
                        If IsNumeric(vBalIn) Then
                            Dim vPeso As Double = Convert.ToDouble(vBalIn)
                            C1Peso.Value = (vPeso * 1000)
                        End If
                    Else
                        If IsNumeric(vBalIn) Then
                            Dim vPeso As Int32 = Convert.ToInt32(vBalIn)
                            vPesoD = vPeso
                            ' The value passes through the vPesoD field because UpdateC1Peso takes
                            ' no arguments. Invoke runs it on the control's thread and waits.
                            C1Peso.Invoke(New myDelegate(AddressOf UpdateC1Peso))
                        End If

                    End If

                    ' With scale-driven production on, every complete frame calls Producao1, even
                    ' one whose text was not numeric.
                    If vIsProducaoBalanca = 1 Then
                        Call Producao1()
                        vBoolBalancaDadosFixos = True
                    End If

                    Me.TxtSerialBalanca.Text = ""
                Catch ex As Exception
                    ' Exit Sub skips the clearing above, so the failed frame stays in
                    ' TxtSerialBalanca until the next frame replaces it.
                    C1Peso.Value = 0
                    Exit Sub
                End Try

            End If
        End If

    End Sub

    Private Sub UpdateC1Peso()
        C1Peso.Value = vPesoD
    End Sub

    ''' <summary>
    ''' Ignores zero and negative values, so the last positive weight stays on the label. When
    ''' vIsPortaSerialBag is 1 the value is shown as is; otherwise it is divided by 1000, so 1250
    ''' shows as 1.25 with three decimals.
    ''' </summary>
    Private Sub C1Peso_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Peso.ValueChanged
        If C1Peso.Value > 0 Then
            If vIsPortaSerialBag = 1 Then
                LblUltimoPeso.Text = Format(C1Peso.Value, "N3")
                xxUltimoPeso = C1Peso.Value
            Else
                LblUltimoPeso.Text = Format(C1Peso.Value / 1000, "N3")
                xxUltimoPeso = C1Peso.Value / 1000
            End If
        End If
    End Sub

    Private Sub TxtSerial_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtSerial.TextChanged

    End Sub

    ''' <summary>
    ''' Checking the box runs Producao1 only when scale-driven production (vIsProducaoBalanca) is
    ''' off. Unchecking it does nothing.
    ''' </summary>
    Private Sub Ck03_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ck03.CheckedChanged
        If Ck03.Checked = True Then
            If vIsProducaoBalanca = 0 Then
                Call Producao1()
            End If
        End If
    End Sub

End Class
