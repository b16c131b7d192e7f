' Reads text from a scale over a TCP connection that uses Telnet framing, and fills the
' production-order combo from the database. RunClient loops on the shared clientSocket stream and
' passes each received chunk to GetDispData. GetDispData strips Telnet negotiation into the shared
' DispData text and writes any replies back to serverStream. RunClient then moves that text into
' readData for ShowText, which appends it to TxtDisplay on the UI thread. CarregaOrdemProd queries
' open orders and binds them to CbOrdemProd, after a placeholder entry.
Imports System.IO.Ports
Imports System.Timers
Imports System.ServiceProcess
Imports System.Drawing.Text
Imports System.Drawing
Imports ADODB
Imports LeituraBalanca


Imports System
Imports System.Data.OleDb
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "SOCKET ETICHETTE BIG PASS"

    ''' <summary>
    ''' Appends readData to TxtDisplay and moves the caret to the end so the newest scale text stays
    ''' in view.
    ''' </summary>
    Private Sub ShowText()

        If Me.InvokeRequired Then
            Dim msg As New MethodInvoker(AddressOf ShowText)
            ' Invoke waits until the UI thread has run ShowText, so readData is shown before the
            ' socket loop reads again and overwrites it.
            Me.Invoke(msg)
            Return
        End If

        Me.TxtDisplay.Text += readData
        Me.TxtDisplay.SelectionStart = Me.TxtDisplay.TextLength
        Me.TxtDisplay.ScrollToCaret()

    End Sub

    ''' <summary>
    ''' Each pass reads one chunk, filters it and shows it. The loop stops when the socket
    ''' disconnects, when Read returns 0, or on any exception.
    ''' </summary>
    Private Sub RunClient()
        While clientSocket.Connected
            Try
                serverStream = clientSocket.GetStream()

                ' A new buffer is made each pass and cut to the bytes Read returned. Read returns 0
                ' once the scale closes the connection, which ends the loop.
                Dim inStream(clientSocket.ReceiveBufferSize) As Byte

                Dim lidos As Integer = serverStream.Read(inStream, 0, clientSocket.ReceiveBufferSize)
                If lidos = 0 Then Exit While
                ' A VB array bound is the last index, so inStream holds ReceiveBufferSize+1 bytes.
                ' For example, with 8192 a read of 20 bytes is cut to indices 0..19.
                ReDim Preserve inStream(lidos - 1)

                GetDispData(inStream)

                readData = DispData
                ' GetDispData appends to DispData with &=, so clearing it here keeps each chunk
                ' from repeating the text before it.
                DispData = ""

                ShowText()
            Catch ex As Exception
                Exit While
            End Try

        End While
    End Sub

    ''' <summary>
    ''' Separates display bytes from Telnet commands with a per-byte state machine. Text bytes go to
    ''' DispBuf, and replies collect as comma-separated decimal codes in Resps. At the end the text
    ''' is decoded into DispData with normalised line breaks, the replies are sent, and the count of
    ''' text bytes is returned.
    ''' </summary>
    Function GetDispData(ByRef RecvData() As Byte) As Long

        Dim DispLen As Long
        Dim i As Long
        Dim done As Long
        Dim RecvByte As Byte
        Dim RespBuf As String = ""
        Dim Resps As String = ""
        Dim fstate As Integer
        Dim tmp As String
        Dim opt As Byte
        Dim bytVal As Byte
        Dim strTemp As String
        Dim RespArr As Object

        ' DispLen is the last index, not the length. DispBuf is sized for the case where every
        ' byte is text.
        DispLen = UBound(RecvData)
        ReDim DispBuf(DispLen)

        done = 0
        ' fstate is local and starts at MOD_INIT on every call, so a command split across two
        ' reads is not resumed.
        fstate = MOD_INIT

        For i = 0 To DispLen
            RecvByte = RecvData(i)

            ' A null byte is dropped from the text only: after DO, WILL and the like it is option 0
            ' (binary).
            If RecvByte = 0 And fstate = MOD_INIT Then
                Continue For
            End If

            Select Case fstate
                Case MOD_INIT
                    If RecvByte = CMD_IAC Then
                        fstate = MOD_IAC_START
                    Else
                        DispBuf(done) = RecvData(i)
                        done += 1
                    End If
                ' An IAC followed by any byte other than these five commands, including a second
                ' IAC, returns to MOD_INIT with both bytes dropped from the text.
                Case MOD_IAC_START

                    ' IAC has been received
                    Select Case RecvByte
                        'negotiation commands
                        Case CMD_DONT
                            fstate = MOD_DONT
                        Case CMD_DO
                            fstate = MOD_DO
                        Case CMD_WONT
                            fstate = MOD_WONT
                        Case CMD_WILL
                            fstate = MOD_WILL
                        Case CMD_SB
                            fstate = MOD_SB
                        Case Else
                            'not handling others.
                            fstate = MOD_INIT
                    End Select
                Case MOD_DO ' Do
                    Select Case RecvData(i)
                        Case OPT_BIN   ' don't we don't support this
                            ' Replies are built as text such as IAC,WILL,option and only turned
                            ' into bytes after the loop.
                            RespBuf = CMD_IAC & "," & CMD_WILL & "," & RecvData(i)
                        Case OPT_SUPP
                            RespBuf = CMD_IAC & "," & CMD_WILL & "," & RecvData(i)
                        Case OPT_TERM   ' terminal type
                            RespBuf = CMD_IAC & "," & CMD_WILL & "," & RecvData(i)
                        Case OPT_NAWS   ' window size
                            ' Agrees to NAWS and at once sends the window size as two 16-bit
                            ' values, width 132 and height 0, inside an SB ... SE block.
                            RespBuf = CMD_IAC & "," & CMD_WILL & "," & RecvData(i) & "," & CMD_IAC & "," & CMD_SB & "," & OPT_NAWS & ",0,132,0,0," & CMD_IAC & "," & CMD_SE
                        Case Else   ' won't send ALL other requests
                            RespBuf = CMD_IAC & "," & CMD_WONT & "," & RecvData(i)
                    End Select
                    fstate = MOD_INIT
                Case MOD_WILL                                          ' will
                    Select Case RecvData(i)
                        Case OPT_BIN   ' don't we don't support this
                            RespBuf = CMD_IAC & "," & CMD_DO & "," & RecvData(i)
                        Case OPT_ECHO                                  ' ECHO
                            RespBuf = CMD_IAC & "," & CMD_DO & "," & RecvData(i)
                        Case OPT_SUPP
                            RespBuf = CMD_IAC & "," & CMD_DO & "," & RecvData(i)
                        Case Else                               ' won't DONT
                            RespBuf = CMD_IAC & "," & CMD_DONT & "," & RecvData(i)
                    End Select
                    fstate = MOD_INIT
                Case MOD_WONT                                          ' wont
                    ' For WONT and DONT, only the listed options get a reply. Any other option
                    ' leaves RespBuf empty, so nothing is sent.
                    Select Case RecvData(i)
                        Case OPT_ECHO                                  'dont echo
                            RespBuf = CMD_IAC & "," & CMD_DONT & "," & RecvData(i)
                        Case OPT_SUPP                                  'unlikely but maybe this is oppossite of will.
                            RespBuf = CMD_IAC & "," & CMD_DONT & "," & RecvData(i)
                    End Select
                    fstate = MOD_INIT
                Case MOD_DONT   ' responding to a "dont"
                    Select Case RecvData(i)
                        Case OPT_ECHO   ' echo? Then don't do it
                            RespBuf = CMD_IAC & "," & CMD_WONT & "," & RecvData(i)

                        Case OPT_NAWS     ' NAWS Window Size
                            RespBuf = CMD_IAC & "," & CMD_WONT & "," & RecvData(i)
                    End Select
                    fstate = MOD_INIT
                ' Only terminal type and environment subnegotiations are tracked. Their bytes are
                ' swallowed until SE; any other option goes straight back to MOD_INIT.
                Case MOD_SB
                    Select Case RecvData(i)
                        Case OPT_TERM
                            opt = OPT_TERM   ' terminal type
                            fstate = MOD_WAITFOR_SE
                        Case OPT_NENVIR  ' Telnet Environ Option
                            opt = OPT_NENVIR
                            fstate = MOD_WAITFOR_SE
                        Case Else
                            fstate = MOD_INIT
                    End Select
                Case MOD_WAITFOR_SE
                    If RecvData(i) = CMD_SE Then
                        If opt = OPT_TERM Then
                            ' Answers a terminal-type request with IAC SB TERM, the IS code 0, a
                            ' fixed byte sequence, then IAC SE. An environment request ends with
                            ' no reply.
                            RespBuf = CMD_IAC & "," & CMD_SB & "," & OPT_TERM & "," & 0 & ",86,84,49,48,48," & CMD_IAC & "," & CMD_SE
                        End If
                        fstate = MOD_INIT
                    End If
            End Select

            ' Each reply is appended to Resps with a comma between replies, so all replies for
            ' this buffer form one list.
            If RespBuf <> "" Then
                If Resps = "" Then
                    tmp = ""
                Else
                    tmp = ","
                End If

                Resps = Resps & tmp & RespBuf
                RespBuf = ""
            End If
        Next i
        If done > 0 Then
            ' Trims DispBuf to the text bytes actually copied, so Chr decodes nothing beyond them.
            ReDim Preserve DispBuf(done - 1)

            For Each bytVal In DispBuf
                DispData &= Chr(bytVal)
            Next

            ' Normalises every line ending to CrLf. For example, A,Cr,Lf,B,Cr,C,Lf becomes
            ' A,Lf,B,Cr,C,Lf, then A,Lf,B,C,Lf, and finally A,CrLf,BC,CrLf.
            strTemp = Replace(DispData, vbCrLf, vbLf) 'Only LF is left
            strTemp = Replace(strTemp, vbCr, "") 'Remove all Cr
            strTemp = Replace(strTemp, vbLf, vbCrLf) 'Replace LF with CrLf
            DispData = strTemp
        Else
            DispData = ""
        End If

        ' Returns the number of text bytes kept, which is 0 when the buffer held only commands or
        ' null bytes.
        GetDispData = done

        Dim buffer() As Byte     ' This buffer contains the response that should be returned
        If Resps <> "" Then
            RespArr = Split(Resps, ",")
            ReDim buffer(UBound(RespArr))
            For i = 0 To UBound(RespArr)
                ' Val parses each decimal token into one byte, so a reply of IAC,WILL,option
                ' becomes three bytes.
                buffer(i) = Val(RespArr(i))
            Next
            ' All replies for the buffer go out in one Write, in the order the commands arrived,
            ' after the text has been decoded.
            serverStream.Write(buffer, 0, buffer.Length)
        End If

    End Function

#End Region


#Region "CARREGAMENTO DROP LINHADIGITACAO"

    ' Procedura che inserisce nella combo tutte le descrizioni
    Private Sub CarregaOrdemProd()

        ' Builds the item list for CbOrdemProd from orders whose idStatusOp is 1 or 2, sorted by
        ' DataOP, Codigo and Lote. xVerTodasOPs chooses between all such orders and only those
        ' dated up to today. vIdLinhaProd 0 means no production-line filter.
        Dim GestDB As ADODB.Connection = ModuloSupervisorio.ConectarDB
        Dim Comando As String
        Dim DataOp As Date

        Dim ListaRagSoc As New ArrayList
        ' The placeholder item carries value 0, so a selected value of 0 means no order is chosen.
        ListaRagSoc.Add(New CaricaCombo(0, "SELECIONAR O.P"))

        Dim Tabella As New Recordset

        ' -----------------------------------------------------------------------
        ' SE DEVE VEDERE TODAS AS OPs
        ' -----------------------------------------------------------------------
        If xVerTodasOPs = True Then

            If vIdLinhaProd = 0 Then
                Comando = "select IdOrdemProd,Lote,DataOP,NumeroOP,Codigo,OrdemProd.Descricao as DescOP " &
                              "from OrdemProd " &
                              "left join Produtos on OrdemProd.IdProduto = Produtos.IdProduto " &
                              "where idStatusOp >= 1 and idStatusOP <=2 order by DataOP,Codigo,Lote"
            Else
                ' Str$ puts a leading space before a positive number, which the SQL text accepts.
                Comando = "select IdOrdemProd,Lote,DataOP,NumeroOP,Codigo,OrdemProd.Descricao as DescOP " &
                              "from OrdemProd " &
                              "left join Produtos on OrdemProd.IdProduto = Produtos.IdProduto " &
                              "where IdLinhaProd = " & Str$(vIdLinhaProd) & " and idStatusOp >= 1 and idStatusOP <=2 order by DataOP,Codigo,Lote"
            End If

            ' -----------------------------------------------------------------------
            ' SE DEVE VEDER SOMENTE AS OPs ATIVAS
            ' -----------------------------------------------------------------------
        Else

            If vIdLinhaProd = 0 Then
                ' The date limit is the end of today, written as a yyyy-MM-dd 23:59:59 literal so
                ' that orders with any time on the current day are included.
                Comando = "select IdOrdemProd,Lote,DataOP,NumeroOP,Codigo,OrdemProd.Descricao as DescOP " &
                              "from OrdemProd " &
                              "left join Produtos on OrdemProd.IdProduto = Produtos.IdProduto " &
                              "where idStatusOp >= 1 and idStatusOP <=2 and DataOP <= '" & Format(Now, "yyyy-MM-dd") & " 23:59:59'  order by DataOP,Codigo,Lote"
            Else
                Comando = "select IdOrdemProd,Lote,DataOP,NumeroOP,Codigo,OrdemProd.Descricao as DescOP " &
                              "from OrdemProd " &
                              "left join Produtos on OrdemProd.IdProduto = Produtos.IdProduto " &
                              "where IdLinhaProd = " & Str$(vIdLinhaProd) & " and idStatusOp >= 1 and idStatusOP <=2 and DataOP <= '" & Format(Now, "yyyy-MM-dd") & " 23:59:59' order by DataOP,Codigo,Lote"
            End If

        End If


        ' A keyset cursor is used so that RecordCount returns a real count for the check below.
        Tabella.Open(Comando, GestDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)

        If Tabella.RecordCount > 0 Then
            While Tabella.EOF = False

                ' A null DataOp becomes the default Date value, which is still formatted into the
                ' label.
                DataOp = IIf(IsDBNull(Tabella.Fields("DataOp").Value), Nothing, Tabella.Fields("DataOp").Value)
                ' The value is idOrdemProd, or 0 when null. The label joins NumeroOP, the dd/MM/yy
                ' date, Lote, the trimmed Codigo and DescOP, with each null field shown as empty.
                ListaRagSoc.Add(New CaricaCombo(IIf(IsDBNull(Tabella.Fields("idOrdemProd").Value), 0, Tabella.Fields("idOrdemProd").Value), "O.P: " & IIf(IsDBNull(Tabella.Fields("NumeroOP").Value), "", Tabella.Fields("NumeroOP").Value) & " | " & Format(DataOp, "dd/MM/yy") & " |L: " & IIf(IsDBNull(Tabella.Fields("Lote").Value), "", Tabella.Fields("Lote").Value) & " |P: " & Trim(IIf(IsDBNull(Tabella.Fields("Codigo").Value), "", Tabella.Fields("Codigo").Value)) & " |: " & IIf(IsDBNull(Tabella.Fields("DescOP").Value), "", Tabella.Fields("DescOP").Value)))

                Tabella.MoveNext()
            End While
        End If

        Tabella.Close()
        Tabella = Nothing

        ' The connection is closed here, so each call opens a fresh one through ConectarDB.
        GestDB.Close()
        GestDB = Nothing

        ' DisplayMember and ValueMember name properties of CaricaCombo. Setting DataSource last
        ' binds the whole list in one step.
        Me.CbOrdemProd.DisplayMember = "Descrizione"
        Me.CbOrdemProd.ValueMember = "Valor"
        Me.CbOrdemProd.DataSource = ListaRagSoc

    End Sub

#End Region


End Class
