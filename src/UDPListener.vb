' Console program that waits on UDP port 11000 on all local addresses and prints each datagram's
' sender and its ASCII text until an exception ends the loop.
Imports System
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class UDPListener
    Private Const listenPort As Integer = 11000

    Private Shared Sub StartListener()
        Dim break As Boolean = False
        Dim listener As UdpClient = New UdpClient(listenPort)
        Dim groupEP As IPEndPoint = New IPEndPoint(IPAddress.Any, listenPort)
        Try
            ' break is never set inside the loop, so it runs until Receive or the output throws;
            ' Finally then closes the socket.
            Do While Not break
                Console.WriteLine("Waiting for broadcast")
                Dim bytes As Byte() = listener.Receive(groupEP)
                Console.WriteLine("Received broadcast from {0} :", groupEP.ToString())
                Console.WriteLine(Encoding.ASCII.GetString(bytes, 0, bytes.Length))
                Console.WriteLine()
            Loop
        Catch e As Exception
            Console.WriteLine(e.ToString())
        Finally
            listener.Close()
        End Try
    End Sub

    Public Shared Function Main() As Integer
        StartListener()
        Return 0
    End Function
End Class
