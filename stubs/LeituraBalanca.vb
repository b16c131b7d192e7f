' Stand-in for the LeituraBalanca library: only the TextBoxLeitor members ZenveVan calls, written from its
' callers. Reads a scale over TCP: each CR/LF-ended frame's number ("," or "." decimal, units and spaces
' ignored) divided by Divisor is the reading; a reading equal to the one before it is taken as stable.
Imports System.Globalization
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace LeituraBalanca

    Public Class TextBoxLeitor
        Inherits UserControl

        Private ReadOnly caixa As New TextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}
        Private ultimo As Double = Double.NaN
        Public Property IPLeitor As String
        Public Property PortaLeitor As Integer
        Public Property NomeLeitor As String
        Public Property FormatoPeso As String = "N3"
        Public Property Divisor As Double = 1
        Public ReadOnly Property ValorPesoEstavel As Double

        Public Sub New()
            Controls.Add(caixa)
        End Sub

        Public Sub ConectarLeitor2()
            Dim t As New Thread(AddressOf Ler) With {.IsBackground = True}
            t.Start()
        End Sub

        Public Sub AtualizarDados()
            If IsHandleCreated AndAlso InvokeRequired Then
                BeginInvoke(New MethodInvoker(AddressOf AtualizarDados))
            ElseIf Not Double.IsNaN(ultimo) Then
                caixa.Text = ultimo.ToString(FormatoPeso)
            End If
        End Sub

        Private Sub Ler()
            Try
                Using tcp As New TcpClient(IPLeitor, PortaLeitor)
                    Dim s = tcp.GetStream()
                    Dim buf(1023) As Byte
                    Dim quadro As String = ""
                    Dim n = s.Read(buf, 0, buf.Length)
                    While n > 0
                        quadro &= System.Text.Encoding.ASCII.GetString(buf, 0, n)
                        Dim fim = quadro.IndexOfAny({ChrW(13), ChrW(10)})
                        While fim >= 0
                            Recebe(quadro.Substring(0, fim))
                            quadro = quadro.Substring(fim + 1)
                            fim = quadro.IndexOfAny({ChrW(13), ChrW(10)})
                        End While
                        n = s.Read(buf, 0, buf.Length)
                    End While
                End Using
            Catch ex As Exception
                If IsHandleCreated Then BeginInvoke(Sub() caixa.Text = ex.Message)
            End Try
        End Sub

        Private Sub Recebe(quadro As String)
            Dim m = Regex.Match(quadro, "-?\d+([.,]\d+)?")
            If Not m.Success Then Return
            Dim v = Double.Parse(m.Value.Replace(",", "."), CultureInfo.InvariantCulture) / Divisor
            If v = ultimo Then _ValorPesoEstavel = v
            ultimo = v
            AtualizarDados()
        End Sub
    End Class

End Namespace
