' Stand-in for the S7.Net library (a Siemens S7 PLC): only the Plc members ZenveVan calls, written from its
' callers. No PLC is spoken to: the PLC's memory is the text file PLC_<ip>.txt beside the program, one
' "address=value" a line (e.g. "DB10.DBX0.0=1", "M20.1=0"); an address not in the file reads 0.
Imports System.IO

Namespace S7.Net

    Public Enum CpuType
        S71200 = 30
    End Enum

    Public Enum DataType
        DataBlock
    End Enum

    Public Enum VarType
        Bit
    End Enum

    Public Class Plc
        Private Shared trava As New Object
        Private arquivo As String
        Public ReadOnly Property IsConnected As Boolean

        Public Sub New(cpu As CpuType, ip As String, rack As Short, slot As Short)
            arquivo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PLC_" & ip & ".txt")
        End Sub

        Public Sub Open()
            _IsConnected = True
        End Sub

        Public Sub Close()
            _IsConnected = False
        End Sub

        ' varCount bits of data block db from startByteAdr.bitAdr ("DB<db>.DBX<byte>.<bit>").
        Public Function Read(dataType As DataType, db As Integer, startByteAdr As Integer, varType As VarType, varCount As Integer, Optional bitAdr As Byte = 0) As Object
            Dim mem = Memoria()
            Dim bits(varCount - 1) As Boolean
            For i = 0 To varCount - 1
                Dim b = bitAdr + i
                Dim v As String = Nothing
                bits(i) = mem.TryGetValue("DB" & db & ".DBX" & (startByteAdr + b \ 8) & "." & (b Mod 8), v) AndAlso (v = "1" OrElse v.ToLower = "true")
            Next
            Return bits
        End Function

        Public Function WriteAsync(variable As String, value As Object) As Task
            SyncLock trava
                Dim mem = Memoria()
                mem(variable.ToUpper) = If(CBool(value), "1", "0")
                File.WriteAllLines(arquivo, mem.Select(Function(p) p.Key & "=" & p.Value))
            End SyncLock
            Return Task.CompletedTask
        End Function

        Private Function Memoria() As Dictionary(Of String, String)
            Dim mem As New Dictionary(Of String, String)
            SyncLock trava
                If File.Exists(arquivo) Then
                    For Each linha In File.ReadAllLines(arquivo)
                        Dim p = linha.IndexOf("="c)
                        If p > 0 Then mem(linha.Substring(0, p).Trim.ToUpper) = linha.Substring(p + 1).Trim
                    Next
                End If
            End SyncLock
            Return mem
        End Function
    End Class

End Namespace
