' Connects to the scale over TCP in one of two modes chosen by tipoSocketBalanca. In the "Server"
' mode this program dials the scale and hands reading to a thread running RunClient. Otherwise it
' listens on the port on every interface, wraps each accepted connection in a ConnectedClient and
' reads it in ProcessClientAsync, which removes itself from the shared binding source and task
' list when it ends. Stopping the listener ends the accept loop, after which open sockets are
' closed and their tasks awaited.
Imports System.Net.Sockets
Imports System.IO

Imports S7.Net
Imports System.Net
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports System.Threading

Imports ADODB


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Private Async Sub ConectarBalanca()

        ' "Server" describes the scale's role, so this side acts as the TCP client.
        If tipoSocketBalanca.Contains("Server") Then

            Try
                clientSocket = New System.Net.Sockets.TcpClient()
                clientSocket.Connect(vIpBalanca, vPortaBalanca)
                serverStream = clientSocket.GetStream()
                LblErrorBalanca.Text = "Balanca Conectada"

                telnetThread = New System.Threading.Thread(AddressOf RunClient)
                telnetThread.Start()

            Catch ex2 As Exception
                LblErrorBalanca.Text = "Erro na balanca (server) " & vbNewLine & ex2.Message
            End Try

            ' Returning here keeps the client mode from also opening a listener.
            Return

        End If

        Try
            tokenSource = New CancellationTokenSource()
            listener = New TcpListener(IPAddress.Any, vPortaBalanca)
            listener.Start()

            While True
                Try
                    ' Stopping or disposing the listener makes this await throw
                    ' ObjectDisposedException, which is the only way out of the loop.
                    Dim tcpClient = Await listener.AcceptTcpClientAsync()
                    Dim client = New ConnectedClient(tcpClient)
                    Me.clientBindingSource.Add(client)

                    client.Task = ProcessClientAsync(client, tokenSource.Token)
                    ' A client that closed at once has already run its Finally, so it is not listed.
                    If Not client.Task.IsCompleted Then Me.clientTasks.Add(client.Task)
                Catch e As ObjectDisposedException
                    ' TcpListener has been stopped/disposed.
                    Exit While
                End Try
            End While
            ' Stop and disconnect all connected clients.
            For i As Integer = clients.Count - 1 To 0 Step -1
                ' Closing a socket makes its pending ReadAsync fail, so each reader task finishes
                ' and WhenAll below can complete.
                clients(i).TcpClient.Close()
            Next

            Await Task.WhenAll(clientTasks)
            tokenSource.Dispose()

        Catch ex2 As Exception
            LblErrorBalanca.Text = "Erro na balanca (client) " & vbNewLine & ex2.Message


        End Try


    End Sub

    Private Async Function ProcessClientAsync(ByVal client As ConnectedClient, ByVal cancel As CancellationToken) As Task
        Try
            Using stream = client.TcpClient.GetStream()
                ' The buffer matches the socket's receive buffer size, so one read can take
                ' whatever is queued up to that size.
                Dim messageBuffer = New Byte(client.TcpClient.ReceiveBufferSize - 1) {}
                ' Starting at 1 lets the loop perform its first read.
                Dim readBytes As Integer = 1

                ' A read returning 0 means the peer closed the connection; AppendData still
                ' receives that final zero count.
                While readBytes > 0
                    readBytes = Await stream.ReadAsync(messageBuffer, 0, messageBuffer.Length, cancel)
                    client.AppendData(messageBuffer, readBytes)
                End While
            End Using
        Catch e As OperationCanceledException
        Catch e As ObjectDisposedException
        Catch e As IOException
        Finally
            ' Runs on every exit, normal close or swallowed cancel, dispose or IO error, so an
            ' ended client is never left listed.
            client.TcpClient.Close()
            Me.clientBindingSource.Remove(client)
            Me.clientTasks.Remove(client.Task)
        End Try
    End Function

    Public Structure ArquivoMecaLux
        Dim xXML As String
        Dim xSerial As String
        Dim xError As String
    End Structure

    Public Structure RetornoZebra
        Dim xOk As Boolean
        Dim xErro As String
    End Structure

    Delegate Sub myDelegate()


End Class
