' Stand-in for the EasyModbus library: only the ModbusClient members ZenveVan calls, written from its
' callers. Speaks Modbus TCP (MBAP header, unit 1) over a TcpClient.
Imports System.Net.Sockets

Namespace EasyModbus

    Public Class ModbusClient
        Public Property IPAddress As String
        Public Property Port As Integer = 502
        Private tcp As TcpClient
        Private idTransacao As UShort

        Public ReadOnly Property Connected As Boolean
            Get
                Return tcp IsNot Nothing AndAlso tcp.Connected
            End Get
        End Property

        Public Sub Connect()
            tcp = New TcpClient(IPAddress, Port)
        End Sub

        Public Sub Disconnect()
            If tcp IsNot Nothing Then tcp.Close()
            tcp = Nothing
        End Sub

        ' Function code 1: the coils from startingAddress, one Boolean each.
        Public Function ReadCoils(startingAddress As Integer, quantity As Integer) As Boolean()
            Dim dados = Envia(1, startingAddress, quantity)
            Dim coils(quantity - 1) As Boolean
            For i = 0 To quantity - 1
                coils(i) = (dados(1 + i \ 8) >> (i Mod 8) And 1) = 1
            Next
            Return coils
        End Function

        ' Function code 5: ON is FF00, OFF is 0000.
        Public Sub WriteSingleCoil(startingAddress As Integer, value As Boolean)
            Envia(5, startingAddress, If(value, &HFF00, 0))
        End Sub

        ' Sends one request and returns the response PDU after its function code.
        Private Function Envia(funcao As Byte, endereco As Integer, valor As Integer) As Byte()
            idTransacao = CUShort((idTransacao + 1) And &HFFFF)
            Dim req As Byte() = {CByte(idTransacao >> 8), CByte(idTransacao And &HFF), 0, 0, 0, 6, 1, funcao,
                CByte(endereco >> 8 And &HFF), CByte(endereco And &HFF), CByte(valor >> 8 And &HFF), CByte(valor And &HFF)}
            Dim s = tcp.GetStream()
            s.Write(req, 0, req.Length)
            Dim cab = LeBytes(s, 7)
            Dim pdu = LeBytes(s, (CInt(cab(4)) << 8 Or cab(5)) - 1)
            If (pdu(0) And &H80) <> 0 Then Throw New Exception("Modbus exception code " & pdu(1) & " (function " & funcao & ")")
            Return pdu.Skip(1).ToArray()
        End Function

        Private Shared Function LeBytes(s As NetworkStream, n As Integer) As Byte()
            Dim buf(n - 1) As Byte
            Dim lidos = 0
            While lidos < n
                Dim r = s.Read(buf, lidos, n - lidos)
                If r = 0 Then Throw New Exception("connection closed")
                lidos += r
            End While
            Return buf
        End Function
    End Class

End Namespace
