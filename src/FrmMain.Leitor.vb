' Handles the reader's Telnet link and turns each completed reading into an accept or reject
' decision on the form. GetDispData2 runs received bytes through a small state machine. It answers
' option negotiation on serverStream2 and keeps plain bytes as text in DispData2. ShowText2
' appends readData2 to TxtDisplay2 on the UI thread. Once TxtDisplay2 holds a CRLF, its text moves
' to TxtSerialBarcode, whose TextChanged handler classifies the code, records rejects, updates the
' labels, consumes the head of the dgFIFOPeso queue and starts reject or no-reject work on
' background threads. Both boxes are cleared after handing on, so each handler runs again on empty
' text and does nothing.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.Text
Imports EasyModbus
Imports System.Data.OleDb
Imports System.Threading
Imports LeituraBalanca
Imports System.Net.Mail

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Telnet Edition
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ' constants 

    ' Get display data from client
    Public Function GetDispData2(ByRef RecvData2() As Byte) As Long

        Dim nLoop As Long
        Dim nTmpSend As Long
        Dim nSiz As Long
        Dim ans As String
        Dim ans2 As String
        Dim RecvCode As Integer
        Dim RecvOption As Byte
        Dim anstmp As Object
        Dim ansrv() As Byte
        Dim ansrvstr As String
        Dim RecvDataCode As Byte

        ans = ""
        ans2 = ""

        ' RecvCode is the parser state: MOD_INIT for ordinary data, then one state per Telnet
        ' command byte seen after IAC. Every path returns to MOD_INIT.
        RecvCode = MOD_INIT

        ' DispBuf2 is sized to the whole input as an upper bound, since display bytes can never
        ' outnumber received bytes. It is trimmed to nSiz afterwards. An empty input gives UBound
        ' -1, so the loop is skipped and the result is 0.
        nTmpSend = UBound(RecvData2)
        ReDim DispBuf2(nTmpSend)

        nSiz = 0

        For nLoop = 0 To nTmpSend
            RecvDataCode = RecvData2(nLoop)

            ' Zero bytes are dropped from the display text only; after DO, WILL and the like, 0
            ' is the binary option.
            If RecvDataCode = 0 And RecvCode = MOD_INIT Then
                Continue For
            End If

            Select Case RecvCode
                Case MOD_INIT
                    ' Outside a command, IAC starts a command sequence and is never shown. Every
                    ' other byte is copied to the display buffer.
                    If RecvDataCode = CMD_IAC Then
                        RecvCode = MOD_IAC_START
                    Else
                        DispBuf2(nSiz) = RecvData2(nLoop)
                        nSiz = nSiz + 1
                    End If
                ' Only DONT, DO, WONT, WILL and SB lead to a further state. Any other byte after
                ' IAC is consumed and parsing returns to plain data.
                Case MOD_IAC_START
                    Select Case RecvDataCode
                        Case CMD_DONT
                            RecvCode = MOD_DONT
                        Case CMD_DO
                            RecvCode = MOD_DO
                        Case CMD_WONT
                            RecvCode = MOD_WONT
                        Case CMD_WILL
                            RecvCode = MOD_WILL
                        Case CMD_SB
                            RecvCode = MOD_SB
                        Case Else
                            RecvCode = MOD_INIT
                    End Select
                ' A DO request for binary, suppress-go-ahead or terminal-type is accepted with
                ' WILL, and any other option is refused with WONT. For NAWS, the WILL is followed
                ' at once by a subnegotiation carrying the fixed four value bytes written here.
                Case MOD_DO
                    Select Case RecvData2(nLoop)
                        Case OPT_BIN
                            ans = CMD_IAC & "," & CMD_WILL & "," & RecvData2(nLoop)
                        Case OPT_SUPP
                            ans = CMD_IAC & "," & CMD_WILL & "," & RecvData2(nLoop)
                        Case OPT_TERM
                            ans = CMD_IAC & "," & CMD_WILL & "," & RecvData2(nLoop)
                        Case OPT_NAWS
                            ans = CMD_IAC & "," & CMD_WILL & "," & RecvData2(nLoop) & "," & CMD_IAC & "," & CMD_SB & "," & OPT_NAWS & "," & 0 & "," & 132 & "," & 0 & "," & 0 & "," & CMD_IAC & "," & CMD_SE
                        Case Else
                            ans = CMD_IAC & "," & CMD_WONT & "," & RecvData2(nLoop)
                    End Select
                    RecvCode = MOD_INIT
                ' WILL offers for binary, echo and suppress-go-ahead are accepted with DO. All
                ' other offers are refused with DONT.
                Case MOD_WILL
                    Select Case RecvData2(nLoop)
                        Case OPT_BIN
                            ans = CMD_IAC & "," & CMD_DO & "," & RecvData2(nLoop)
                        Case OPT_ECHO
                            ans = CMD_IAC & "," & CMD_DO & "," & RecvData2(nLoop)
                        Case OPT_SUPP
                            ans = CMD_IAC & "," & CMD_DO & "," & RecvData2(nLoop)
                        Case Else
                            ans = CMD_IAC & "," & CMD_DONT & "," & RecvData2(nLoop)
                    End Select
                    RecvCode = MOD_INIT
                ' WONT and DONT are acknowledged only for the options listed. For any other
                ' option, ans stays empty and no reply is sent.
                Case MOD_WONT
                    Select Case RecvData2(nLoop)
                        Case OPT_ECHO
                            ans = CMD_IAC & "," & CMD_DONT & "," & RecvData2(nLoop)
                        Case OPT_SUPP
                            ans = CMD_IAC & "," & CMD_DONT & "," & RecvData2(nLoop)
                    End Select
                    RecvCode = MOD_INIT
                Case MOD_DONT
                    Select Case RecvData2(nLoop)
                        Case OPT_ECHO
                            ans = CMD_IAC & "," & CMD_WONT & "," & RecvData2(nLoop)
                        Case OPT_NAWS
                            ans = CMD_IAC & "," & CMD_WONT & "," & RecvData2(nLoop)
                    End Select
                    RecvCode = MOD_INIT
                ' Only terminal-type and new-environment subnegotiations are tracked until SE.
                ' RecvOption remembers which one started, so the reply can be chosen when SE
                ' arrives.
                Case MOD_SB
                    Select Case RecvData2(nLoop)
                        Case OPT_TERM
                            RecvOption = OPT_TERM
                            RecvCode = MOD_WAITFOR_SE
                        Case OPT_NENVIR
                            RecvOption = OPT_NENVIR
                            RecvCode = MOD_WAITFOR_SE
                        Case Else
                            RecvCode = MOD_INIT
                    End Select
                ' Bytes inside a tracked subnegotiation are discarded until SE. Only a
                ' terminal-type subnegotiation gets a reply, a fixed byte sequence.
                ' New-environment is closed without one.
                Case MOD_WAITFOR_SE
                    If RecvData2(nLoop) = CMD_SE Then
                        If RecvOption = OPT_TERM Then
                            ans = CMD_IAC & "," & CMD_SB & "," & OPT_TERM & "," & 0 & "," & 86 & "," & 84 & "," & 49 & "," & 48 & "," & 48 & "," & CMD_IAC & "," & CMD_SE
                        End If
                        RecvCode = MOD_INIT
                    End If
            End Select

            ' Replies build up as one comma-separated list of decimal byte values, so all answers
            ' to a packet go out in a single write. For example, a DO for an unlisted option adds
            ' the three values of IAC, WONT and that option.
            If ans <> "" Then
                If ans2 = "" Then
                    ansrvstr = ""
                Else
                    ansrvstr = ","
                End If
                ans2 = ans2 & ansrvstr & ans
                ans = ""
            End If
        Next

        ' DispData2 is appended to here rather than assigned, so text from earlier calls stays in
        ' front of the new bytes.
        If nSiz > 0 Then
            ReDim Preserve DispBuf2((nSiz - 1))
            For Each nByte As Byte In DispBuf2
                DispData2 = DispData2 & Chr(nByte)
            Next
            Dim newEntrada As String
            ' Line endings are normalised in three steps: CRLF becomes LF, lone CR is dropped,
            ' then LF becomes CRLF. For example, "A\r\nB\rC\n" becomes "A\nB\rC\n", then
            ' "A\nBC\n", then "A\r\nBC\r\n". Each line then ends in exactly one CRLF, which the
            ' text-box handlers look for.
            newEntrada = Replace(DispData2, vbCrLf, vbLf)
            newEntrada = Replace(newEntrada, vbCr, "")
            newEntrada = Replace(newEntrada, vbLf, vbCrLf)
            DispData2 = newEntrada
        Else
            DispData2 = ""
        End If

        ' The return value counts only the display bytes kept, not the negotiation bytes, so 0
        ' means the packet held no visible data.
        GetDispData2 = nSiz

        ' The comma list is split back apart and each piece is turned into a byte with Val. Every
        ' value must therefore fit 0 to 255, or the conversion to Byte throws before the write.
        If ans2 <> "" Then
            anstmp = Split(ans2, ",")
            ReDim ansrv((UBound(anstmp)))
            For nLoop = 0 To UBound(anstmp)
                ansrv(nLoop) = Val(anstmp(nLoop))
            Next
            serverStream2.Write(ansrv, 0, ansrv.Length)
        End If

    End Function

    ' Send String To LEITOR
    Private Sub SendStringToLeitor(ByVal eptString As String)
        Dim sendBytes As [Byte]()
        ' CRLF is appended so the reader sees a complete line. Encoding.ASCII turns any non-ASCII
        ' character into '?'.
        sendBytes = Encoding.ASCII.GetBytes(eptString & vbCrLf)
        serverStream2.Write(sendBytes, 0, sendBytes.Length)
    End Sub

    Private Sub ShowText2()
        ' The socket data arrives off the UI thread, so the call is re-posted through Invoke
        ' before TxtDisplay2 is touched. The second pass takes the Else branch.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ShowText2))
        Else
            TxtDisplay2.Text = TxtDisplay2.Text + readData2
            ' Moving the caret to the end and scrolling keeps the newest text visible as readData2
            ' keeps growing.
            TxtDisplay2.SelectionStart = TxtDisplay2.TextLength
            TxtDisplay2.ScrollToCaret()
        End If
    End Sub

    Private Sub TxtDisplay2_TextChanged(sender As Object, e As EventArgs) Handles TxtDisplay2.TextChanged
        ' The whole buffered text moves to TxtSerialBarcode only once a line ending has arrived,
        ' so partial reads wait in TxtDisplay2. Clearing it raises this event again with empty
        ' text, which does nothing.
        If TxtDisplay2.Text.Contains(vbCrLf) Then
            TxtSerialBarcode.Text = TxtDisplay2.Text
            TxtDisplay2.Clear()
        End If
    End Sub

    Private Sub TxtSerialBarcode_TextChanged(sender As Object, e As EventArgs) Handles TxtSerialBarcode.TextChanged

        ' A fresh Serv instance is created on every text change and is used only for Logging
        ' calls.
        Dim Serv As New Serv

        ' The handler acts only once a CRLF is present. Assigning TxtSerialBarcode.Text = "" at
        ' the end raises this event again, and that pass is skipped because there is no CRLF.
        If TxtSerialBarcode.Text.Contains(vbCrLf) Then
            Dim strLidoOriginal = TxtSerialBarcode.Text.Replace(vbCrLf, "") 'Utilizado para verificar se foi uma leitura de 'no read' ou algum caractere lido

            If vIsConfereRG = 1 Then
                ' In RG-checking mode, only codes of length 19, 13 or 9 are looked up with
                ' ConfereRG. Any other length goes to the NO READ / not-an-RG branch below.
                If strLidoOriginal.Length = 19 Or strLidoOriginal.Length = 13 Or strLidoOriginal.Length = 9 Then
                    Dim confereRG As String = ModuloSupervisorio.ConfereRG(strLidoOriginal)
                    ' Each rejection result follows the same pattern: record the reason with
                    ' RegistraRejeito, start BackRejeito only if vIsRejeitoLeitor is at least 1
                    ' and it is not already running, then show the reason in red. The IsBusy check
                    ' matters because RunWorkerAsync throws if the worker is still running.
                    If confereRG = "NOT EXIST" Then
                        RegistraRejeito("RG NAO EXISTE", strLidoOriginal)
                        If vIsRejeitoLeitor >= 1 Then
                            If Not BackRejeito.IsBusy Then
                                BackRejeito.RunWorkerAsync()
                            End If
                            LblError.Text = "RG NAO EXISTE"
                        End If
                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: RG NÃO EXISTE"
                    ElseIf confereRG = "JA CONFERIDO" Then
                        ' Unlike the other rejections, JA CONFERIDO sets LblError in both
                        ' branches, so the message also appears when reader rejection is turned
                        ' off.
                        RegistraRejeito("RG JA CONFERIDO", strLidoOriginal)
                        If vIsRejeitoLeitor >= 1 Then
                            If Not BackRejeito.IsBusy Then
                                BackRejeito.RunWorkerAsync()
                            End If
                            LblError.Text = "RG JA CONFERIDO"
                        Else
                            LblError.Text = "RG JA CONFERIDO"
                        End If

                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: RG JÁ CONFERIDO"
                    ElseIf confereRG = "JA VENDIDO" Then
                        RegistraRejeito("RG JA VENDIDO", strLidoOriginal)
                        If vIsRejeitoLeitor >= 1 Then
                            If Not BackRejeito.IsBusy Then
                                BackRejeito.RunWorkerAsync()
                            End If
                            LblError.Text = "RG JA VENDIDO"
                        End If
                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: RG JÁ VENDIDO"
                    ElseIf confereRG = "OP FECHADA" Then
                        RegistraRejeito("OP FECHADA", strLidoOriginal)
                        If vIsRejeitoLeitor >= 1 Then
                            If Not BackRejeito.IsBusy Then
                                BackRejeito.RunWorkerAsync()
                            End If
                            LblError.Text = "OP FECHADA"
                        End If
                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: OP FECHADA"
                    ElseIf confereRG = "PALLET FECHADO" Then

                    ElseIf confereRG = "ERRO" Then
                        RegistraRejeito("ERRO", strLidoOriginal)
                        If vIsRejeitoLeitor >= 1 Then
                            If Not BackRejeito.IsBusy Then
                                BackRejeito.RunWorkerAsync()
                            End If
                            LblError.Text = "ERRO GENERICO"
                        End If
                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: ERRO GENERICO"
                    ElseIf confereRG = "OK" Then
                        LblError.Text = strLidoOriginal & " CONFERIDO"
                        If isCLPS71200 = 1 Then
                            ThreadFIFONaoRejeitar = New System.Threading.Thread(AddressOf FIFONaoRejeitar)
                            ThreadFIFONaoRejeitar.IsBackground = True
                            ThreadFIFONaoRejeitar.Start()
                        End If

                        lblLeituras.ForeColor = System.Drawing.Color.Green
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "LIBERADO"
                    End If

                    ' The report is reloaded after every looked-up code, including results that
                    ' match none of the branches above.
                    CarregaDadosReport()

                Else
                    If strLidoOriginal = "NO READ" Then
                        RegistraRejeito("ERRO LEITURA: ", strLidoOriginal)
                        If vIsRejeitoLeitor >= 1 Then
                            If Not BackRejeito.IsBusy Then
                                BackRejeito.RunWorkerAsync()
                            End If
                            LblError.Text = "O CODIGO NAO FOI LIDO"
                        End If
                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: O CÓDIGO NÃO FOI LIDO"

                    Else
                        RegistraRejeito("ERRO LEITURA - LIDO:", strLidoOriginal)
                        If vIsRejeitoLeitor >= 1 Then
                            If Not BackRejeito.IsBusy Then
                                BackRejeito.RunWorkerAsync()
                            End If
                            LblError.Text = "O CODIGO NAO E' UM RG DE PRODUTO"
                        End If
                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: CÓDIGO NÃO É RG DE PRODUTO"
                    End If
                End If

                ' Each code processed in this mode uses up the head of the dgFIFOPeso queue. The
                ' removal happens only while more than one row is present, so the last row is
                ' never removed.
                If dgFIFOPeso.Rows.Count > 1 Then
                    dgFIFOPeso.Rows.RemoveAt(0)
                End If

            Else
                ' Without RG checking, nothing happens unless vIsRejeitoLeitor is at least 1. Then
                ' the code is either a NO READ to reject or a candidate for the weight check.
                If vIsRejeitoLeitor >= 1 Then
                    If strLidoOriginal = "NO READ" Then
                        If isCLPS71200 = 1 Then
                            Serv.Logging(Serv.LogNivel.DEBUG, "NO READ", "")
                            ThreadFIFORejeitar = New System.Threading.Thread(AddressOf FIFORejeitar)
                            ThreadFIFORejeitar.IsBackground = True
                            ThreadFIFORejeitar.Start()
                        End If

                        LblError.Text = "O CODIGO NAO FOI LIDO"
                        lblLeituras.ForeColor = System.Drawing.Color.Red
                        lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: O CODIGO NÃO FOI LIDO"
                        If dgFIFOPeso.Rows.Count > 1 Then
                            dgFIFOPeso.Rows.RemoveAt(0)
                        End If
                        RegistraRejeito("SEM LEITURA", strLidoOriginal)

                        CarregaDadosReport()
                        ' cntRejeitos is not reset on this path, so NO READ results add to the
                        ' same consecutive count as weight mismatches. Reaching 3 only changes the
                        ' label and writes a log line here.
                        cntRejeitos += 1
                        If cntRejeitos >= 3 Then
                            lblLeituras.ForeColor = System.Drawing.Color.Red
                            lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "PARADA: 3 REJEITOS CONSECUTIVOS"
                            Serv.Logging(Serv.LogNivel.DEBUG, "Parada por 3 rejeitos consecutivos", "")
                        End If
                    Else

                        LblError.Text = ""
                        Serv.Logging(Serv.LogNivel.DEBUG, "txtSerialBarcode_TextChanged: vConferirPeso = " & vConferirPeso, "")
                        Serv.Logging(Serv.LogNivel.DEBUG, "txtSerialBarcode_TextChanged: yBarcode = " & strLidoOriginal, "")
                        If vConferirPeso = True Then
                            Dim vPesoNoEsperado As String = ""
                            ' The weight is taken from the code at vPosicaoPesoNoCodigo for
                            ' vTamanhoPesoNoCodigo characters, or "0" when the code is too short.
                            ' For example, with position 3 and length 5, the code "ABC0012345"
                            ' yields "00123".
                            Dim vPesoNoCodigo As String = If(strLidoOriginal.Length >= (vPosicaoPesoNoCodigo + vTamanhoPesoNoCodigo), strLidoOriginal.Substring(vPosicaoPesoNoCodigo, vTamanhoPesoNoCodigo), "0")
                            ' The expected weight is the first queued row's "peso", zero-padded to
                            ' the same width, so "123" with width 5 becomes "00123". Strings are
                            ' compared, not numbers. With at most one row queued, the expected
                            ' value stays "" and the code is always treated as a mismatch.
                            If dgFIFOPeso.Rows.Count > 1 Then
                                vPesoNoEsperado = dgFIFOPeso("peso", 0).Value.ToString.PadLeft(vTamanhoPesoNoCodigo, "0")
                                dgFIFOPeso.Rows.RemoveAt(0)
                            End If
                            Serv.Logging(Serv.LogNivel.DEBUG, "Peso No fifo = " & vPesoNoEsperado & vbCrLf & _
                                                            "Peso no codigo = " & vPesoNoCodigo & _
                                                            "(pos = " & vPosicaoPesoNoCodigo.ToString & ", Tam = " & vTamanhoPesoNoCodigo.ToString & ")", "")
                            ' A mismatch increments the consecutive-reject counter and, when
                            ' isCLPS71200 is 1, runs FIFORejeitar on a background thread. A match
                            ' resets the counter to 0 and runs FIFONaoRejeitar instead.
                            If vPesoNoCodigo <> vPesoNoEsperado Then
                                cntRejeitos += 1
                                If isCLPS71200 = 1 Then
                                    Serv.Logging(Serv.LogNivel.DEBUG, "Codigo <> FIFO", "")
                                    ThreadFIFORejeitar = New System.Threading.Thread(AddressOf FIFORejeitar)
                                    ThreadFIFORejeitar.IsBackground = True
                                    ThreadFIFORejeitar.Start()
                                End If

                                LblError.Text = "REJEITO - Esp: " & vPesoNoEsperado & " | Lido: " & vPesoNoCodigo
                                RegistraRejeito("PESO INVERTIDO", strLidoOriginal)

                                CarregaDadosReport()

                                lblLeituras.ForeColor = System.Drawing.Color.Red
                                lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "REJEITADO: PESO INVERTIDO"
                            Else
                                cntRejeitos = 0
                                If isCLPS71200 = 1 Then
                                    Serv.Logging(Serv.LogNivel.DEBUG, "Codigo = FIFO", "")
                                    ThreadFIFONaoRejeitar = New System.Threading.Thread(AddressOf FIFONaoRejeitar)
                                    ThreadFIFONaoRejeitar.IsBackground = True
                                    ThreadFIFONaoRejeitar.Start()
                                End If
                                LblError.Text = "APROVADO - Esp: " & vPesoNoEsperado & " | Lido: " & vPesoNoCodigo
                                lblLeituras.ForeColor = System.Drawing.Color.Green
                                lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "APROVADO"
                            End If

                            ' The stop message is shown once cntRejeitos reaches 3 and is shown
                            ' again for every further reject until a matching weight resets the
                            ' count.
                            If cntRejeitos >= 3 Then
                                lblLeituras.ForeColor = System.Drawing.Color.Red
                                lblLeituras.Text = Now().ToString("HH:mm:ss") & vbCrLf & "PARADA: 3 REJEITOS CONSECUTIVOS"
                                Serv.Logging(Serv.LogNivel.DEBUG, "Parada por 3 rejeitos consecutivos", "")
                            End If
                        End If
                    End If
                End If

                If VisMecaLux = 1 Then
                    If strLidoOriginal.Length = 19 Or strLidoOriginal.Length = 13 Or strLidoOriginal.Length = 9 Then

                    End If
                End If

            End If
            ' Clearing the box gets it ready for the next line from TxtDisplay2. The TextChanged
            ' this raises is ignored because the text no longer contains a CRLF.
            TxtSerialBarcode.Text = ""

        End If

    End Sub

End Class
