' Starts the terminal. On load it reads connection and device settings through LeggeStr, storing
' defaults for missing ones, then checks the database connection with up to five attempts,
' archives finished production, and builds one ribbon button per OpcoesForm row for this terminal.
' In TCP mode it talks Modbus TCP to a controller: on the UI thread, Timer1 sends a write of the
' 16 bits in xSaidas and a read of the input register. RunClient, on a separate thread, splits the
' replies into frames and hands each one to ShowText. ShowText renders the register bits as a 0/1
' string in TxtIn or TxtOut, chosen by the echoed request id, and the next tick loads TxtIn into
' xEntradas. The socket and the reply fields are shared by both threads, and requests are only
' sent while the socket reports Connected.
Imports ADODB
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports C1.Win.C1Ribbon
Imports System.ServiceProcess

Public Class FrmIngresso
    ''' <summary>
    ''' Replaced on each ConectarCLP call. The UI thread writes requests through it while RunClient
    ''' reads replies from it on the reader thread.
    ''' </summary>
    Dim clientSocket As New System.Net.Sockets.TcpClient()
    ''' <summary>
    ''' Assigned on connect and reassigned by RunClient on every pass; GetSaidas and
    ''' GetEntradasSaidas write to whichever stream is current.
    ''' </summary>
    Dim serverStream As NetworkStream

    Dim readData As String
    Dim infiniteCounter As Integer
    Dim telnetThread As Thread


    ''' <summary>
    ''' Reply state handed from the reader thread to ShowText: the two register data bytes, whether
    ''' the frame was a write echo, and the low byte of the echoed request id. Invoke in ShowText is
    ''' synchronous, so RunClient does not parse the next frame until these have been shown.
    ''' </summary>
    Dim xDadosPhoenix() As Byte
    Dim xIsIoutput As Boolean
    Dim xTipoOut As Integer

    ''' <summary>
    ''' A new TcpClient is created on each call, so Button1 can reconnect: the old one is closed
    ''' first, which ends its reader thread. Connect blocks the UI thread, and a failure only shows
    ''' its message in the status bar.
    ''' </summary>
    Private Sub ConectarCLP()
        Try
            clientSocket.Close()
            clientSocket = New System.Net.Sockets.TcpClient()
            clientSocket.Connect(vIpCLP, vPortaCLP)
            serverStream = clientSocket.GetStream()
            telnetThread = New Thread(AddressOf RunClient)
            telnetThread.Start()
            LblStatusSerialPlaca.Text = "CLP Conectado"
        Catch ex As Exception
            LblStatusSerialPlaca.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread until the socket drops or the controller closes it (a read of no
    ''' bytes). Any exception, including the one raised when FormClosing closes the socket, ends the
    ''' loop silently. One read can hold several replies (a write echo and a read reply); each is
    ''' parsed in turn, its length taken from byte 5 of its header.
    ''' </summary>
    Private Sub RunClient()
        Try
            Dim inStream() As Byte

            Do While (clientSocket.Connected = True)
                serverStream = clientSocket.GetStream()
                ' A VB array bound is the last index, so the buffer holds ReceiveBufferSize + 1
                ' bytes, one more than Read is asked to fill.
                inStream = New Byte(clientSocket.ReceiveBufferSize) {}
                Dim lidos As Integer = serverStream.Read(inStream, 0, clientSocket.ReceiveBufferSize)
                If lidos = 0 Then Exit Do

                Dim inicio As Integer = 0
                Do While inicio < lidos
                    ' Skip moves the current frame to index 0, so GetPhoenix can use fixed offsets
                    ' for every frame in the read.
                    xDadosPhoenix = GetPhoenix(inStream.Skip(inicio).ToArray)

                    ShowText()
                    ' Each frame is a 6-byte prefix (transaction id, protocol id, length) plus the
                    ' count in its length byte. Example: a 12-byte write echo (length 6) followed
                    ' by an 11-byte read reply (length 5) gives inicio 0, then 12, then 23 =
                    ' lidos, which ends the loop.
                    inicio += 6 + inStream(inicio + 5)
                Loop
            Loop
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Reads one Modbus TCP reply at the start of the buffer. A length byte of 6 matches the echo
    ''' of a function-16 write (unit, function, address, quantity); anything else is taken as a read
    ''' reply. Byte 1 is the low byte of the transaction id, so it is the 4 or 8 that the request
    ''' carried. For a one-register read, bytes 9 and 10 follow unit, function and byte count, so
    ''' they are its high and low data bytes; for a write echo ShowText ignores them.
    ''' </summary>
    Private Function GetPhoenix(xBuffer() As Byte) As Byte()
        Dim bReturn(1) As Byte

        If xBuffer(5) = 6 Then
            xIsIoutput = True '6 indica que é um IOUTPUT
        Else
            xIsIoutput = False  '2 é o IInput
        End If

        xTipoOut = xBuffer(1) '4 é Entrada, 8 é saida

        Array.Copy(xBuffer, 9, bReturn, 0, 2)

        Return bReturn

    End Function

    Private Sub ShowText()
        ' Called from the reader thread. Invoke re-enters on the UI thread and waits there,
        ' because controls may only be touched from the thread that created them.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ShowText))
        Else
            If xIsIoutput = False Then
                ' Id 4 is the input read sent by GetEntradasSaidas, and id 8 is the output read
                ' sent by GetSaidas. Any other id leaves both boxes unchanged. Write echoes also
                ' carry id 8 but are already filtered out by xIsIoutput.
                If xTipoOut = 4 Then
                    TxtIn.Text = RetornaBits(xDadosPhoenix)
                ElseIf xTipoOut = 8 Then
                    TxtOut.Text = RetornaBits(xDadosPhoenix)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' BitArray takes byte 0 first and reads each byte from its least significant bit, so two bytes
    ''' give 16 characters. Example: bytes 0x05, 0x00 give "1010000000000000". An empty array gives
    ''' "".
    ''' </summary>
    Private Function RetornaBits(eptData() As Byte) As String
        Dim bReturn(0) As Boolean
        Dim sReturn As String = ""
        Dim ListBits As BitArray
        ListBits = New BitArray(eptData)

        ReDim bReturn(ListBits.Count - 1)
        ListBits.CopyTo(bReturn, 0)
        For i As Integer = 0 To bReturn.Length - 1
            sReturn = sReturn & IIf(bReturn(i) = True, "1", "0")
        Next
        Return sReturn
    End Function

    ''' <summary>
    ''' Packs xSaidas(1..16) into two bytes in the same order RetornaBits unpacks them: xSaidas(1)
    ''' is bit 0 of byte 0 and xSaidas(9) is bit 0 of byte 1. Each string is written most
    ''' significant bit first, hence the descending indices. Example: with only xSaidas(1) and
    ''' xSaidas(10) set, the strings are "00000001" = 1 and "00000010" = 2.
    ''' </summary>
    Private Function GetBytesPortas() As Byte()
        Dim sUmByte As String
        Dim sDoisByte As String
        sUmByte = IIf(xSaidas(8) = True, "1", "0") & IIf(xSaidas(7) = True, "1", "0") & IIf(xSaidas(6) = True, "1", "0") &
      IIf(xSaidas(5) = True, "1", "0") & IIf(xSaidas(4) = True, "1", "0") & IIf(xSaidas(3) = True, "1", "0") &
      IIf(xSaidas(2) = True, "1", "0") & IIf(xSaidas(1) = True, "1", "0")
        sDoisByte = IIf(xSaidas(16) = True, "1", "0") & IIf(xSaidas(15) = True, "1", "0") & IIf(xSaidas(14) = True, "1", "0") & IIf(xSaidas(13) = True, "1", "0") & IIf(xSaidas(12) = True, "1", "0") &
            IIf(xSaidas(11) = True, "1", "0") & IIf(xSaidas(10) = True, "1", "0") & IIf(xSaidas(9) = True, "1", "0")

        Dim bReturn(1) As Byte
        ' Eight binary digits never exceed 255, so narrowing the Convert.ToInt32 result to Byte
        ' cannot overflow.
        bReturn(0) = Convert.ToInt32(sUmByte, 2)
        bReturn(1) = Convert.ToInt32(sDoisByte, 2)

        Return bReturn

    End Function

    ''' <summary>
    ''' Requests one register at the output address with id 8, so ShowText routes its reply to
    ''' TxtOut. Does nothing while not connected.
    ''' </summary>
    Private Sub GetSaidas()
        If clientSocket.Connected = True Then
            Dim eptData As Byte()
            eptData = GetBytesPortas()
            Dim Buffer() As Byte
            Buffer = Me.CreateReadHeader(8, 1, CUShort(vAddressSaidaCLP), 1, 4)
            serverStream.Write(Buffer, 0, Buffer.Length)
        End If
    End Sub

    ''' <summary>
    ''' One poll: a function-16 write of the output bits (id 8), then a function-4 read of one
    ''' register at the input address (id 4). Both replies arrive on RunClient, where the write echo
    ''' is skipped and the read reply fills TxtIn. When disconnected, the timer is stopped before
    ''' the message box, so ticks firing during the modal box do not open more boxes.
    ''' </summary>
    Private Sub GetEntradasSaidas()
        If clientSocket.Connected = True Then
            Dim eptData As Byte()
            eptData = GetBytesPortas()

            Dim buffer() As Byte
            'legenda [0] = ID
            '[1] = unidade
            '[2] = endereco inicial, lsb
            '[3] = endereco inicial, msb
            '[4] = quantidade de elementos, lsb
            '[5] = quantidade de elementos, msb
            Try
                buffer = Me.WriteMultipleRegister(8, 1, CUShort(vAddressSaidaCLP), eptData)
                serverStream.Write(buffer, 0, buffer.Length)

                buffer = Me.CreateReadHeader(4, 1, CUShort(vAddressEntradaCLP), 1, 4)
                serverStream.Write(buffer, 0, buffer.Length)
            Catch ex As IO.IOException
                ' The controller has dropped the link: Connected is now False, so the next tick reports it.
            End Try
        Else
            Timer1.Enabled = False
            MsgBox("CLP Desconectado", MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Builds a 12-byte Modbus TCP read request: bytes 0–1 hold the id, 2–4 stay 0 (protocol id and
    ''' high length byte), 5 holds length 6, 6 the unit, 7 the function, and 8–11 the start address
    ''' and register count, all big-endian. CShort throws OverflowException for an id, address or
    ''' length above 32767.
    ''' </summary>
    Private Function CreateReadHeader(ByVal id As UShort, ByVal unit As Byte, ByVal startAddress As UShort, ByVal length As UShort, ByVal [function] As Byte) As Byte()

        Dim data(5 + 6) As Byte

        'taking the class variable Id and split it in 2 bytes
        Dim local() As Byte = BitConverter.GetBytes(CShort(id))
        'reversing the bytes for transfer
        data(0) = local(1)
        data(1) = local(0)

        data(5) = 6
        data(6) = unit
        data(7) = [function]

        'same as the ID
        local = BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(CShort(startAddress)))
        ' HostToNetworkOrder has already reordered the value, so these bytes copy straight across,
        ' unlike the id above.
        data(8) = local(0)
        data(9) = local(1)

        'for the length instead of start address
        local = BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(CShort(length)))
        data(10) = local(0)
        data(11) = local(1)
        Return data
    End Function

    ''' <summary>
    ''' numBytes is the data byte count plus 2. The length field 5 + numBytes therefore covers unit,
    ''' function, address, quantity, byte count and data, and the 11 + numBytes array holds the 13
    ''' header bytes plus the data. Example with 2 data bytes: numBytes 4, length 9, a 15-byte
    ''' frame, and a byte count of 2 at index 12.
    ''' </summary>
    Private Function CreateWriteHeader(id As UShort, unit As Byte, startAddress As UShort, numData As UShort, numBytes As UShort, [function] As Byte) As Byte()

        Dim data(5 + 5 + numBytes) As Byte


        ' create a byte array and fill it with the needed data
        ' legenda [0] = ID
        '[1] = unidade
        '[2] = endereco inicial, lsb
        '[3] = endereco inicial, msb
        '[4] = quantidade de elementos, lsb
        '[5] = quantidade de elementos, msb
        '[6] = 2 * quantidade de dados

        Dim local() As Byte = BitConverter.GetBytes(CShort(id))
        data(0) = local(1)
        data(1) = local(0)
        local = BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(CShort(5 + numBytes)))
        data(4) = local(0)
        data(5) = local(1)
        data(6) = unit
        data(7) = [function]
        'same as the ID
        local = BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(CShort(startAddress)))
        data(8) = local(0)
        data(9) = local(1)

        ' Quantity and byte count are filled only for function codes 15 and above; for lower
        ' codes, bytes 10 onward stay 0.
        If 15 <= [function] Then
            'for the length instead of start address
            local = BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(CShort(numData)))
            data(10) = local(0)
            data(11) = local(1)
            data(12) = CByte(numBytes - 2)
        End If
        Return data

    End Function

    ''' <summary>
    ''' Pads an odd byte count up to a whole register. Example: 3 values give quantity 4, 2
    ''' registers, numBytes 6, a 17-byte frame and a byte count of 4; the values go to indexes 13–15
    ''' and index 16 stays 0.
    ''' </summary>
    Public Function WriteMultipleRegister(id As UShort, unit As Byte, startAddress As UShort, values() As Byte) As Byte()
        ' quantity of registrator are the length of evey register group (16 inputs = 1 register)

        Dim quantity As UShort = Convert.ToUInt16(values.Length)
        If quantity Mod 2 > 0 Then
            quantity = CUShort((quantity + 1))
        End If

        Dim data() As Byte = CreateWriteHeader(id, unit, startAddress,
                            Convert.ToUInt16(quantity \ 2), Convert.ToUInt16(quantity + 2), 16)
        'add bytes to the header
        Array.Copy(values, 0, data, 13, values.Length)
        Return data 'send data
    End Function

    ''' <summary>
    ''' Maps character i of a 16-character bit string to xEntradas(i). Text of any other length,
    ''' such as an empty TxtIn before the first reply, leaves xEntradas untouched. Any character
    ''' other than "1" counts as False.
    ''' </summary>
    Private Sub CarregaSinaisEntrada(ptext As String)
        Dim sTexto As String
        Dim i As Integer

        If ptext.Length <> 16 Then Exit Sub

        For i = 1 To 16
            sTexto = Mid(ptext, i, 1)
            If sTexto = "1" Then
                xEntradas(i) = True
            Else
                xEntradas(i) = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same mapping into xSaidas. Because RetornaBits and GetBytesPortas share one bit order, a
    ''' string RetornaBits makes from GetBytesPortas bytes maps back to the same xSaidas values.
    ''' </summary>
    Private Sub CarregaSinaisSaida(ptext As String)
        Dim sTexto As String
        Dim i As Integer

        If ptext.Length <> 16 Then Exit Sub

        For i = 1 To 16
            sTexto = Mid(ptext, i, 1)
            If sTexto = "1" Then
                xSaidas(i) = True
            Else
                xSaidas(i) = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Closes an already open port first so the new settings can be applied. Port name and speed
    ''' come from Load, and a failure only shows its message in the status label.
    ''' </summary>
    Private Sub AprePortaCom3()
        If serialPort3.IsOpen = True Then
            serialPort3.Close()
        End If
        Try
            With serialPort3
                .PortName = vPortaSerialPlaca
                .BaudRate = vSpeedSerialPlaca
                .Parity = System.IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = System.IO.Ports.StopBits.One
                .Encoding = System.Text.Encoding.ASCII
            End With

            serialPort3.Open()

            LblStatusSerialPlaca.Text = "Porta " & vPortaSerialPlaca & " Aberta"
        Catch ex As Exception
            LblStatusSerialPlaca.Text = ex.Message

        End Try
    End Sub

    ''' <summary>
    ''' Runs in this order: database type, connection check loop, device and behaviour settings,
    ''' controller or serial start, archiving, then the ribbon. Each setting is read through
    ''' LeggeStr. When it returns "?!?", the default is stored with ScriveStr and used instead.
    ''' </summary>
    Private Sub FrmIngresso_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        vSairConfig = False

        If LeggeStr("Conexoes", "DatabaseTipo") = "?!?" Then
            ScriveStr("Conexoes", "DatabaseTipo", "MySQL", "System.String")
            vDataBaseTipo = "MySQL"
        Else
            vDataBaseTipo = CStr(LeggeStr("Conexoes", "DatabaseTipo"))
        End If

        Dim conDB As ADODB.Connection

        ' i counts failed attempts across both tries. Each failure shows FrmDadosServer modally,
        ' then Continue While re-reads every setting, so values saved in the meantime are used on
        ' the next attempt. The fifth failure ends Load, skipping everything after it, including
        ' controller and ribbon setup.
        While 1 = 1
            If LeggeStr("Conexoes", "IpServidor") = "?!?" Then
                ScriveStr("Conexoes", "IpServidor", "localhost", "System.String")
                xIpServidor = "localhost"
            Else
                xIpServidor = CStr(LeggeStr("Conexoes", "IpServidor"))
            End If
            If LeggeStr("Conexoes", "UserServidor") = "?!?" Then
                ScriveStr("Conexoes", "UserServidor", "root", "System.String")
                xUserServidor = "root"
            Else
                xUserServidor = CStr(LeggeStr("Conexoes", "UserServidor"))
            End If
            If LeggeStr("Conexoes", "BancoDeDados") = "?!?" Then
                ScriveStr("Conexoes", "BancoDeDados", "Dalnovio_Aplicador", "System.String")
                xBancoDeDados = "Dalnovio_Aplicador"
            Else
                xBancoDeDados = CStr(LeggeStr("Conexoes", "BancoDeDados"))
            End If
            If LeggeStr("Conexoes", "PortaMySQL") = "?!?" Then
                ScriveStr("Conexoes", "PortaMySQL", "3306", "System.String")
                xPortaMySQL = "3306"
            Else
                xPortaMySQL = CStr(LeggeStr("Conexoes", "PortaMySQL"))
            End If
            If LeggeStr("Conexoes", "DriverMySQL") = "?!?" Then
                ScriveStr("Conexoes", "DriverMySQL", "{mysql odbc 5.1 driver}", "System.String")
                xDriverMySQL = "{mysql odbc 5.1 driver}"
            Else
                xDriverMySQL = CStr(LeggeStr("Conexoes", "DriverMySQL"))
            End If

            If LeggeStr("Conexoes", "PastaEtiquetas") = "?!?" Then
                ScriveStr("Conexoes", "PastaEtiquetas", "c:\Dalnovio\Printers", "System.String")
                vPastaEtiquetas = "c:\Dalnovio\Printers"
            Else
                vPastaEtiquetas = CStr(LeggeStr("Conexoes", "PastaEtiquetas"))
            End If

            Dim vPassword As String
            Dim cripto64 As New Encryption64
            ' The stored value is written through cripto64.Encrypt, and reading passes it back
            ' through Decrypt with the same key argument.
            If LeggeStr("Conexoes", "PasswordMySQL") = "?!?" Then
                ScriveStr("Conexoes", "PasswordMySQL", cripto64.Encrypt("<DB_PASSWORD>", "<ENCRYPTION_KEY>"), "System.String")
                xPasswordMySQL = "<DB_PASSWORD>"
            Else
                vPassword = CStr(LeggeStr("Conexoes", "PasswordMySQL"))
                xPasswordMySQL = cripto64.Decrypt(vPassword, "<ENCRYPTION_KEY>")
            End If

            conDB = New ADODB.Connection
            Dim sConnDB As String
            ' MySQL connects to the server first and then selects the database through
            ' DefaultDatabase, so a bad database name fails in the second try. SQL Server names
            ' the database in Initial Catalog instead. Any other type skips the check entirely.
            If vDataBaseTipo = "MySQL" Then
                Try   'conexao com banco de dados
                    sConnDB = "Driver=" & xDriverMySQL & ";port=" & xPortaMySQL & ";server=" & xIpServidor & ";uid=" & xUserServidor & _
                      ";password=" & xPasswordMySQL & ";"
                    conDB.ConnectionString = sConnDB
                    conDB.CursorLocation = CursorLocationEnum.adUseClient
                    conDB.Open()

                Catch ex As Exception
                    MsgBox("Erro>>> " & ex.Message)
                    i = i + 1
                    If i >= 5 Then
                        MsgBox("Conexao com banco de dados falida + de 5 vezes.", MsgBoxStyle.Critical)
                        Exit Sub
                    Else
                        Dim dialog As New FrmDadosServer
                        dialog.ShowDialog()
                    End If
                    Continue While
                End Try

                Try
                    conDB.DefaultDatabase = xBancoDeDados
                    conDB.Close()
                    conDB = Nothing
                Catch ex As Exception
                    conDB.Close()
                    MsgBox("Erro>>> " & ex.Message)
                    i = i + 1
                    If i >= 5 Then
                        MsgBox("Conexao com banco de dados falida + de 5 vezes.", MsgBoxStyle.Critical)
                        Exit Sub
                    Else
                        Dim dialog As New FrmDadosServer
                        dialog.ShowDialog()
                    End If
                    Continue While
                End Try
                Exit While

            ElseIf vDataBaseTipo = "SQLServer" Then
                Try   'conexao com banco de dados
                    sConnDB = "Provider=" & xDriverMySQL & ";Data Source=" & xIpServidor & ";Initial Catalog=" & xBancoDeDados & _
                      ";User Id=" & xUserServidor & ";Password=" & xPasswordMySQL & ";"
                    conDB.ConnectionString = sConnDB
                    conDB.CursorLocation = CursorLocationEnum.adUseClient
                    conDB.Open()
                    conDB.Close()
                    conDB = Nothing
                Catch ex As Exception
                    MsgBox("Erro>>> " & ex.Message)
                    i = i + 1
                    If i >= 5 Then
                        MsgBox("Conexao com banco de dados falida + de 5 vezes.", MsgBoxStyle.Critical)
                        Exit Sub
                    Else
                        Dim dialog As New FrmDadosServer
                        dialog.ShowDialog()
                    End If
                    Continue While
                End Try

                Exit While
            Else
                Exit While
            End If
        End While

        If LeggeStr("Conexoes", "PortaSerialPlaca") = "?!?" Then
            ScriveStr("Conexoes", "PortaSerialPlaca", "COM1", "System.String")
            vPortaSerialPlaca = "COM1"
        Else
            vPortaSerialPlaca = CStr(LeggeStr("Conexoes", "PortaSerialPlaca"))
        End If

        If LeggeStr("Conexoes", "SpeedPortaSerialPlaca") = "?!?" Then
            ScriveStr("Conexoes", "SpeedPortaSerialPlaca", 9600, "System.Double")
            vSpeedSerialPlaca = 9600
        Else
            vSpeedSerialPlaca = CInt(LeggeStr("Conexoes", "SpeedPortaSerialPlaca"))
        End If

        If LeggeStr("Conexoes", "IsPortaSerialPlaca") = "?!?" Then
            ScriveStr("Conexoes", "IsPortaSerialPlaca", 1, "System.Double")
            vIsPortaSerialPlaca = 1
        Else
            vIsPortaSerialPlaca = CInt(LeggeStr("Conexoes", "IsPortaSerialPlaca"))
        End If

        If LeggeStr("Conexoes", "vIsSelvoto") = "?!?" Then
            ScriveStr("Conexoes", "vIsSelvoto", 0, "System.Double")
            vIsSelvoto = False
        Else
            vIsSelvoto = CBool(LeggeStr("Conexoes", "vIsSelvoto"))
        End If

        If LeggeStr("Conexoes", "IsSerialNumerico") = "?!?" Then
            ScriveStr("Conexoes", "IsSerialNumerico", 0, "System.Double")
            vSerialNumerico = 0
        Else
            vSerialNumerico = CInt(LeggeStr("Conexoes", "IsSerialNumerico"))
        End If

        If LeggeStr("Conexoes", "TerminalNome") = "?!?" Then
            ScriveStr("Conexoes", "TerminalNome", "Terminal01", "System.String")
            vTerminalNome = "Terminal01"
        Else
            vTerminalNome = CStr(LeggeStr("Conexoes", "TerminalNome"))
        End If

        If LeggeStr("Conexoes", "IpCLP") = "?!?" Then
            ScriveStr("Conexoes", "IpCLP", "127.0.0.1", "System.String")
            vIpCLP = "127.0.0.1"
        Else
            vIpCLP = CStr(LeggeStr("Conexoes", "IpCLP"))
        End If

        If LeggeStr("Conexoes", "PortaCLP") = "?!?" Then
            ScriveStr("Conexoes", "PortaCLP", 502, "System.Double")
            vPortaCLP = 502
        Else
            vPortaCLP = CStr(LeggeStr("Conexoes", "PortaCLP"))
        End If

        If LeggeStr("Conexoes", "AddressEntradaCLP") = "?!?" Then
            ScriveStr("Conexoes", "AddressEntradaCLP", 8000, "System.Double")
            vAddressEntradaCLP = 8000
        Else
            vAddressEntradaCLP = CInt(LeggeStr("Conexoes", "AddressEntradaCLP"))
        End If

        If LeggeStr("Conexoes", "AddressSaidaCLP") = "?!?" Then
            ScriveStr("Conexoes", "AddressSaidaCLP", 9000, "System.Double")
            vAddressSaidaCLP = 9000
        Else
            vAddressSaidaCLP = CInt(LeggeStr("Conexoes", "AddressSaidaCLP"))
        End If

        If LeggeStr("Conexoes", "ToleranciaPeso") = "?!?" Then
            ScriveStr("Conexoes", "ToleranciaPeso", 0.5, "System.Double")
            vTolPesoVar = 0.5
        Else
            vTolPesoVar = CDbl(LeggeStr("Conexoes", "ToleranciaPeso"))
        End If

        If LeggeStr("Conexoes", "IsConverteZPL") = "?!?" Then
            ScriveStr("Conexoes", "IsConverteZPL", 1, "System.Double")
            vIsConvertZPL = 1
        Else
            vIsConvertZPL = CInt(LeggeStr("Conexoes", "IsConverteZPL"))
        End If

        If LeggeStr("Conexoes", "UnidadeLogistica") = "?!?" Then
            ScriveStr("Conexoes", "UnidadeLogistica", 0, "System.Double")
            vUnidadeLog = 0
        Else
            vUnidadeLog = CInt(LeggeStr("Conexoes", "UnidadeLogistica"))
        End If

        If LeggeStr("Conexoes", "AlteraZplAcentos") = "?!?" Then
            ScriveStr("Conexoes", "AlteraZplAcentos", 0, "System.Double")
            vIsAlteraZplAcentos = 0
        Else
            vIsAlteraZplAcentos = CInt(LeggeStr("Conexoes", "AlteraZplAcentos"))
        End If

        If LeggeStr("Conexoes", "ISCarlValentin") = "?!?" Then
            ScriveStr("Conexoes", "ISCarlValentin", 0, "System.Double")
            vISCarlValentin = 0
        Else
            vISCarlValentin = CInt(LeggeStr("Conexoes", "ISCarlValentin"))
        End If

        If LeggeStr("Conexoes", "ApenasImpressao") = "?!?" Then
            ScriveStr("Conexoes", "ApenasImpressao", False, "System.Boolean")
            apenasImpressao = False
        Else
            apenasImpressao = CBool(LeggeStr("Conexoes", "ApenasImpressao"))
        End If


        ' xEntradas(1) and (2) start set and stay so until a 16-character reply in TxtIn
        ' overwrites them on a timer tick.
        xEntradas(1) = True
        xEntradas(2) = True

        ' With isCLPS71200 at 0, mode 1 opens the serial port, and mode 2 connects to the
        ' controller, asks once for the output register and starts the polling timer. Other values
        ' start neither.
        If isCLPS71200 = 0 Then
            If vIsPortaSerialPlaca = 1 Then
                AprePortaCom3()
            ElseIf vIsPortaSerialPlaca = 2 Then
                ConectarCLP()

                GetSaidas()

                Timer1.Enabled = True
            End If
        End If

        ImageList1 = C1Ribbon1.LargeImageList

        ' Archiving uses its own connection and finishes before the ribbon query opens another.
        ArquivaDadosAnt()

        conDB = ConectarDB()

        Dim rs As New ADODB.Recordset
        Dim sSQL As String
        sSQL = "select IdOpcoesForm,Texto,Nome from OpcoesForm where Terminal = '" & DoubleApice(vTerminalNome) & "'"
        rs.Open(sSQL, conDB, CursorTypeEnum.adOpenKeyset)

        ' Adds one ribbon group per row, each holding one button. The button's Tag carries
        ' IdOpcoesForm (0 when null), which RibbonButton1_Click compares with the Tag of the open
        ' forms.
        If rs.RecordCount > 0 Then
            Dim RibbGroup As C1.Win.C1Ribbon.RibbonGroup

            While Not rs.EOF
                RibbGroup = New C1.Win.C1Ribbon.RibbonGroup
                Dim RibbBot As New C1.Win.C1Ribbon.RibbonButton()
                RibbBot.Text = IIf(IsDBNull(rs.Fields("Texto").Value) = True, "", rs.Fields("Texto").Value)
                RibbBot.Tag = IIf(IsDBNull(rs.Fields("IdOpcoesForm").Value) = True, 0, rs.Fields("IdOpcoesForm").Value)
                RibbBot.LargeImage = RibbonButton1.LargeImage
                RibbBot.Name = IIf(IsDBNull(rs.Fields("Nome").Value) = True, "", rs.Fields("Nome").Value)
                AddHandler RibbBot.Click, AddressOf Me.RibbonButton1_Click

                RibbGroup.Text = IIf(IsDBNull(rs.Fields("Texto").Value) = True, "", rs.Fields("Texto").Value)
                RibbGroup.Items.Add(RibbBot)
                C1Ribbon1.Tabs(0).Groups.Add(RibbGroup)

                rs.MoveNext()
            End While
        End If
        rs.Close()
        rs = Nothing

        conDB.Close()
        conDB = Nothing

    End Sub

    ''' <summary>
    ''' Moves finished production out of the working tables. It selects rows whose order has
    ''' idStatusOP 3 and whose pallet is closed or absent (idPallet 0), copies them to ProducaoArc
    ''' and their distinct label codes to ProducaoZPL, then deletes them.
    ''' </summary>
    Private Sub ArquivaDadosAnt()
        Dim sSQL As String = ""
        Dim sSQL1 As String = ""

        Dim conDB = ConectarDB()

        Try
            sSQL = "insert into ProducaoArc" & vbCrLf & _
                "(idProducao,DataHora,Etiqueta,Quant,NoLeitura,Temperatura,SerialLido,Conferido,Mercado,LeituraBarcode,PesoBalanca,RG,InputDados,Aplicador,IdOrdemProd," & vbCrLf & _
                "QtEmbalagem,IdPallet,PalletFechado,idProduto,Vendido,IdClientes,idLocale,Utente,idTerminal,DataHoraLeitura)" & vbCrLf & _
                "select producao.idProducao,producao.DataHora,producao.Etiqueta,producao.Quant,producao.NoLeitura,producao.Temperatura,producao.SerialLido,producao.Conferido,producao.Mercado,producao.LeituraBarcode," & vbCrLf & _
                "producao.PesoBalanca,producao.RG,producao.InputDados,producao.Aplicador,producao.IdOrdemProd," & vbCrLf & _
                "producao.QtEmbalagem,producao.IdPallet,producao.PalletFechado,producao.idProduto,producao.Vendido,producao.IdClientes,producao.idLocale,producao.Utente,producao.idTerminal,producao.DataHoraLeitura from (producao inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd)" & vbCrLf & _
                "left join Pallet on Producao.IdPallet = Pallet.idPallet where ordemProd.idStatusOP = 3 and (Pallet.Fechado = 1 or producao.idPallet = 0)"
            conDB.Execute(sSQL)


            sSQL = "insert into ProducaoZPL (Etiqueta,CodZPL) select distinct Etiqueta,CodZPL from (producao inner join producaotempzpl on producao.idproducao = producaotempzpl.idproducao)" & vbCrLf & _
                "inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd left join Pallet on Producao.IdPallet = Pallet.idPallet where ordemProd.idStatusOP = 3  and (Pallet.Fechado = 1 or producao.idPallet = 0)"

            conDB.Execute(sSQL)

            ' Only the DELETE syntax differs by type: MySQL's multi-table form names table.*, SQL
            ' Server names the table alone, and unknown types use the MySQL form.
            If vDataBaseTipo = "MySQL" Then
                sSQL1 = "delete producaotempzpl.* from (producao inner join producaotempzpl on producao.idproducao = producaotempzpl.idproducao)" & vbCrLf & _
                "inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd left join Pallet on Producao.IdPallet = Pallet.idPallet where ordemProd.idStatusOP = 3  and (Pallet.Fechado = 1 or producao.idPallet = 0)"
                sSQL = "delete producao.* from (producao inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd) " & vbCrLf & _
                "left join Pallet on Producao.IdPallet = Pallet.idPallet where ordemProd.idStatusOP = 3  and (Pallet.Fechado = 1 or producao.idpallet = 0);"


            ElseIf vDataBaseTipo = "SQLServer" Then
                sSQL1 = "delete producaotempzpl from (producao inner join producaotempzpl on producao.idproducao = producaotempzpl.idproducao)" & vbCrLf & _
                "inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd left join Pallet on Producao.IdPallet = Pallet.idPallet where ordemProd.idStatusOP = 3  and (Pallet.Fechado = 1 or producao.idPallet = 0)"
                sSQL = "delete producao from (producao inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd)" & vbCrLf & _
                 " left join Pallet on Producao.IdPallet = Pallet.idPallet  where ordemProd.idStatusOP = 3  and (Pallet.Fechado = 1  or producao.idpallet = 0);"
            Else
                sSQL1 = "delete producaotempzpl.* from (producao inner join producaotempzpl on producao.idproducao = producaotempzpl.idproducao)" & vbCrLf & _
                "inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd left join Pallet on Producao.IdPallet = Pallet.idPallet where ordemProd.idStatusOP = 3  and (Pallet.Fechado = 1 or producao.idPallet = 0)"
                sSQL = "delete producao.* from (producao inner join ordemprod on producao.idOrdemProd = OrdemProd.idOrdemProd) " & vbCrLf & _
                "left join Pallet on Producao.IdPallet = Pallet.idPallet where ordemProd.idStatusOP = 3  and (Pallet.Fechado = 1 or producao.idpallet = 0);"

            End If
            ' producaotempzpl rows are deleted first because their WHERE joins through producao;
            ' deleting producao first would leave them nothing to match.
            conDB.Execute(sSQL1)
            conDB.Execute(sSQL)


            ' The cutoff is midnight at the start of yesterday. Run at any time on day D, rows
            ' dated up to D-1 00:00:00 are archived, then the same condition deletes them.
            sSQL = "insert into RejeitadasArc (DataHora,CodigoPequeno,MotivoRejeito) select DataHora,CodigoPequeno,MotivoRejeito from rejeitadas where DataHora <= '" & _
          Format(Now.AddDays(-1), "yyyy-MM-dd") & " 00:00:00'"
            conDB.Execute(sSQL)

            sSQL = "delete  from rejeitadas where DataHora <= '" & Format(Now.AddDays(-1), "yyyy-MM-dd") & " 00:00:00'"
            conDB.Execute(sSQL)

            conDB.Close()
            conDB = Nothing
        Catch ex As Exception
            ' On failure the message goes to LblError and the remaining statements are skipped.
            ' Statements already executed are not undone here.
            LblError.Text = ex.Message
            If IsNothing(conDB) = False Then
                conDB.Close()
                conDB = Nothing
                Exit Sub
            End If
        End Try
    End Sub

    Sub updateTextBox()
    End Sub

    ''' <summary>
    ''' Compares Tags late-bound: if a form with this option's tag is already open, nothing new
    ''' opens. Otherwise a FrmMain is opened carrying that tag.
    ''' </summary>
    Private Sub RibbonButton1_Click(sender As Object, e As EventArgs) Handles RibbonButton1.Click
        Dim i As Integer
        For i = 0 To Application.OpenForms.Count - 1
            If sender.tag = Application.OpenForms(i).Tag Then Exit Sub
        Next

        Dim FrmOpcoes As New FrmMain
        FrmOpcoes.Tag = sender.tag
        FrmOpcoes.Show()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ConectarCLP()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        GetEntradasSaidas()
    End Sub


    ''' <summary>
    ''' Sends this tick's requests, then loads TxtIn. TxtIn still holds a reply from an earlier
    ''' tick, because the new reply arrives later on the reader thread.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        GetEntradasSaidas()
        CarregaSinaisEntrada(TxtIn.Text)
    End Sub

    ''' <summary>
    ''' In TCP mode the socket is closed, which makes RunClient's pending Read throw and end, and
    ''' the thread is aborted; End then stops the whole application. In other modes only the final
    ''' End runs.
    ''' </summary>
    Private Sub FrmIngresso_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If vIsPortaSerialPlaca = 2 Then
            Try
                If IsNothing(clientSocket) = False Then
                    clientSocket.Close()
                End If

                If IsNothing(telnetThread) = False Then
                    telnetThread.Abort()
                    telnetThread = Nothing
                End If

                End
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                Exit Sub
            End Try
        End If
        End
    End Sub

    Private Sub TxtIn_TextChanged(sender As Object, e As EventArgs) Handles TxtIn.TextChanged

    End Sub

    Private Sub TxtOut_TextChanged(sender As Object, e As EventArgs) Handles TxtOut.TextChanged

    End Sub
End Class
