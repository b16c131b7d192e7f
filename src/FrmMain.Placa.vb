' Switches eight numbered outputs on and off, sets twelve checkboxes from a status string, and
' runs a TCP reader connection on a background thread. Every output path picks its transport from
' vIsPortaSerialPlaca. In mode 1 it writes a one-letter command to serialPort3, where uppercase
' A–H switches outputs 1–8 on and lowercase a–h switches them off. In mode 2 it only sets or
' clears the matching xSaidas flag, and any other value sends nothing. ConectarLeitorRejeito must
' connect before it starts RunClient2 on its own thread, and RunClient2 then reads until the link
' closes or a read fails.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decodes a status string into Ck01–Ck12 only when it has exactly 18 characters, starts with
    ''' "2" and ends with "8" or "9". Any other string leaves every checkbox as it was. For example,
    ''' "2" + "100000000001" + "0000" + "8" checks Ck01 and Ck12 and clears the other ten.
    ''' </summary>
    Private Sub CarregaPlaca(ByVal eptStr As String)

        ' Strings that are shorter or longer are ignored outright rather than partly decoded, so a
        ' truncated message cannot change only some of the boxes.
        If eptStr.Length = 18 Then

            If Mid(eptStr, 1, 1) = "2" Then

                ' The last character is a marker that is only checked, never decoded. Characters
                ' 14 to 17 are not read at all.
                If Mid(eptStr, 18, 1) = "9" Or _
                   Mid(eptStr, 18, 1) = "8" Then

                    ' Mid is 1-based, so character n+1 drives checkbox n, from position 2 for Ck01
                    ' to position 13 for Ck12. Each flag is binary: only "1" checks the box, while
                    ' "0" and any other character both clear it. A garbled flag therefore reads as
                    ' off instead of keeping the box's previous state.
                    If Mid(eptStr, 2, 1) = "1" Then
                        Ck01.Checked = True
                    ElseIf Mid(eptStr, 2, 1) = "0" Then
                        Ck01.Checked = False
                    Else
                        Ck01.Checked = False
                    End If

                    If Mid(eptStr, 3, 1) = "1" Then
                        Ck02.Checked = True
                    ElseIf Mid(eptStr, 3, 1) = "0" Then
                        Ck02.Checked = False
                    Else
                        Ck02.Checked = False
                    End If

                    If Mid(eptStr, 4, 1) = "1" Then
                        Ck03.Checked = True
                    ElseIf Mid(eptStr, 4, 1) = "0" Then
                        Ck03.Checked = False
                    Else
                        Ck03.Checked = False
                    End If

                    If Mid(eptStr, 5, 1) = "1" Then
                        Ck04.Checked = True
                    ElseIf Mid(eptStr, 5, 1) = "0" Then
                        Ck04.Checked = False
                    Else
                        Ck04.Checked = False
                    End If

                    If Mid(eptStr, 6, 1) = "1" Then
                        Ck05.Checked = True
                    ElseIf Mid(eptStr, 6, 1) = "0" Then
                        Ck05.Checked = False
                    Else
                        Ck05.Checked = False
                    End If

                    If Mid(eptStr, 7, 1) = "1" Then
                        Ck06.Checked = True
                    ElseIf Mid(eptStr, 7, 1) = "0" Then
                        Ck06.Checked = False
                    Else
                        Ck06.Checked = False
                    End If

                    If Mid(eptStr, 8, 1) = "1" Then
                        Ck07.Checked = True
                    ElseIf Mid(eptStr, 8, 1) = "0" Then
                        Ck07.Checked = False
                    Else
                        Ck07.Checked = False
                    End If

                    If Mid(eptStr, 9, 1) = "1" Then
                        Ck08.Checked = True
                    ElseIf Mid(eptStr, 9, 1) = "0" Then
                        Ck08.Checked = False
                    Else
                        Ck08.Checked = False
                    End If

                    If Mid(eptStr, 10, 1) = "1" Then
                        Ck09.Checked = True
                    ElseIf Mid(eptStr, 10, 1) = "0" Then
                        Ck09.Checked = False
                    Else
                        Ck09.Checked = False
                    End If

                    If Mid(eptStr, 11, 1) = "1" Then
                        Ck10.Checked = True
                    ElseIf Mid(eptStr, 11, 1) = "0" Then
                        Ck10.Checked = False
                    Else
                        Ck10.Checked = False
                    End If

                    If Mid(eptStr, 12, 1) = "1" Then
                        Ck11.Checked = True
                    ElseIf Mid(eptStr, 12, 1) = "0" Then
                        Ck11.Checked = False
                    Else
                        Ck11.Checked = False
                    End If

                    If Mid(eptStr, 13, 1) = "1" Then
                        Ck12.Checked = True
                    ElseIf Mid(eptStr, 13, 1) = "0" Then
                        Ck12.Checked = False
                    Else
                        Ck12.Checked = False
                    End If

                End If '_____ 8 ou 9

            End If

        End If

    End Sub

    ''' <summary>
    ''' Flips xSaidas(1) on each click whatever vIsPortaSerialPlaca holds and never writes to
    ''' serialPort3. Output 1 is therefore a latching toggle here, while outputs 2–8 stay on only
    ''' while their buttons are held.
    ''' </summary>
    Private Sub Bt1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Bt1.Click

        If xSaidas(1) = True Then
            xSaidas(1) = False
        Else
            xSaidas(1) = True
        End If

    End Sub

    ''' <summary>
    ''' Left empty, so pressing and releasing Bt1 does nothing beyond the toggle in Bt1_Click.
    ''' </summary>
    Private Sub Bt1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt1.MouseDown

    End Sub

    Private Sub Bt1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt1.MouseUp

    End Sub

    ''' <summary>
    ''' Together with Bt2_MouseUp this makes output 2 momentary: it is on from press to release.
    ''' Bt3–Bt8 repeat the same pair with the letters C–H.
    ''' </summary>
    Private Sub Bt2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt2.MouseDown

        ' In mode 1 the command goes over the serial line; in mode 2 only xSaidas(2) changes. Any
        ' other mode value makes the press do nothing.
        If vIsPortaSerialPlaca = 1 Then
            ' When the port is closed the press is dropped without any message. The later release
            ' is dropped the same way, so the two stay balanced.
            If serialPort3.IsOpen Then serialPort3.Write("B")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(2) = True
        End If

    End Sub

    ''' <summary>
    ''' Sends the lowercase "b" in mode 1 or clears xSaidas(2) in mode 2, undoing the press. Unlike
    ''' AcionaRele and ApagaRele, the held-button handlers never change the button colour.
    ''' </summary>
    Private Sub Bt2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt2.MouseUp

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("b")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(2) = False
        End If


    End Sub

    ''' <summary>
    ''' Bt3 and Bt4 do nothing on Click; their outputs are switched only by the MouseDown/MouseUp
    ''' pair.
    ''' </summary>
    Private Sub Bt3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bt3.Click

    End Sub

    Private Sub Bt3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt3.MouseDown

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("C")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(3) = True
        End If

    End Sub

    Private Sub Bt3_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt3.MouseUp

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("c")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(3) = False
        End If

    End Sub

    Private Sub Bt4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bt4.Click

    End Sub

    Private Sub Bt4_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt4.MouseDown

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("D")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(4) = True
        End If

    End Sub

    Private Sub Bt4_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt4.MouseUp

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("d")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(4) = False
        End If

    End Sub

    ''' <summary>
    ''' Empty, so moving the pointer off Bt5 while the button is held does not switch the output
    ''' off. Only Bt5_MouseUp ends the press.
    ''' </summary>
    Private Sub Bt5_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bt5.MouseLeave

    End Sub

    Private Sub Bt5_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt5.MouseDown

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("E")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(5) = True
        End If

    End Sub

    Private Sub Bt5_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt5.MouseUp

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("e")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(5) = False
        End If

    End Sub

    Private Sub Bt6_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt6.MouseDown

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("F")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(6) = True
        End If

    End Sub

    Private Sub Bt6_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt6.MouseUp

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("f")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(6) = False
        End If

    End Sub

    ''' <summary>
    ''' As with Bt5, leaving Bt7 does not release output 7.
    ''' </summary>
    Private Sub Bt7_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bt7.MouseLeave

    End Sub

    Private Sub Bt7_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt7.MouseDown

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("G")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(7) = True
        End If

    End Sub

    Private Sub Bt7_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt7.MouseUp

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("g")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(7) = False
        End If


    End Sub

    Private Sub Bt8_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt8.MouseDown

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("H")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(8) = True
        End If
    End Sub

    Private Sub Bt8_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bt8.MouseUp

        If vIsPortaSerialPlaca = 1 Then
            If serialPort3.IsOpen Then serialPort3.Write("h")
        ElseIf vIsPortaSerialPlaca = 2 Then
            xSaidas(8) = False
        End If
    End Sub

    ''' <summary>
    ''' Switches on the output whose number NumericUpDown1 shows. The Decimal value is converted to
    ''' Integer on the way into AcionaRele, and any result outside 1–8 does nothing.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        AcionaRele(NumericUpDown1.Value)
    End Sub

    ''' <summary>
    ''' Switches output eptRele on through the transport chosen by vIsPortaSerialPlaca, then colours
    ''' its button DarkOrange. The colour is set in every matching branch, even when the port is
    ''' closed or the mode is neither 1 nor 2. Numbers outside 1–8 match no branch and change
    ''' neither an output nor a colour.
    ''' </summary>
    Private Sub AcionaRele(ByVal eptRele As Integer)


        ' Each branch uses the uppercase letter whose alphabet position equals the output number,
        ' so 1 gives "A" and 8 gives "H".
        If eptRele = 1 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("A")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(1) = True

            End If

            ' The colour changes after the transport step, so the button turns orange even when
            ' nothing was sent.
            Bt1.BackColor = Color.DarkOrange                            '-- Saida 1

        ElseIf eptRele = 2 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("B")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(2) = True

            End If


            Bt2.BackColor = Color.DarkOrange                            '-- Saida 2

        ElseIf eptRele = 3 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("C")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(3) = True

            End If

            Bt3.BackColor = Color.DarkOrange                            '-- Saida 3

        ElseIf eptRele = 4 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("D")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(4) = True

            End If

            Bt4.BackColor = Color.DarkOrange                             '-- Saida 4


        ElseIf eptRele = 5 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("E")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(5) = True

            End If

            Bt5.BackColor = Color.DarkOrange                             '-- Saida 5

        ElseIf eptRele = 6 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("F")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(6) = True

            End If

            Bt6.BackColor = Color.DarkOrange                            '-- Saida 6

        ElseIf eptRele = 7 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("G")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(7) = True

            End If

            Bt7.BackColor = Color.DarkOrange                             '-- Saida 7

        ElseIf eptRele = 8 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("H")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(8) = True

            End If

            Bt8.BackColor = Color.DarkOrange                             '-- Saida 8

        End If

    End Sub

    ''' <summary>
    ''' Mirrors AcionaRele to switch an output off. It sends the lowercase letter a–h in mode 1 or
    ''' clears xSaidas in mode 2, then resets the button to DarkGray. Numbers outside 1–8 are
    ''' ignored.
    ''' </summary>
    Private Sub ApagaRele(ByVal eptRele As Integer)

        If eptRele = 1 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("a")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(1) = False

            End If

            ' DarkGray is the off colour that AcionaRele's DarkOrange is paired with, so the two
            ' methods keep each button's colour in step with the last command issued through them.
            Bt1.BackColor = Color.DarkGray                              '-- Saida 1

        ElseIf eptRele = 2 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("b")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(2) = False

            End If

            Bt2.BackColor = Color.DarkGray

        ElseIf eptRele = 3 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("c")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(3) = False

            End If

            Bt3.BackColor = Color.DarkGray

        ElseIf eptRele = 4 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("d")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(4) = False

            End If

            Bt4.BackColor = Color.DarkGray

        ElseIf eptRele = 5 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("e")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(5) = False

            End If

            Bt5.BackColor = Color.DarkGray

        ElseIf eptRele = 6 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("f")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(6) = False

            End If

            Bt6.BackColor = Color.DarkGray

        ElseIf eptRele = 7 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("g")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(7) = False

            End If

            Bt7.BackColor = Color.DarkGray

        ElseIf eptRele = 8 Then

            If vIsPortaSerialPlaca = 1 Then

                If serialPort3.IsOpen Then serialPort3.Write("h")

            ElseIf vIsPortaSerialPlaca = 2 Then

                xSaidas(8) = False

            End If

            Bt8.BackColor = Color.DarkGray

        End If

    End Sub

    ''' <summary>
    ''' Uses the same number as Button1_Click, so Button1 and Button2 act as on and off for
    ''' whichever output the selector shows.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        ApagaRele(NumericUpDown1.Value)
    End Sub

    ''' <summary>
    ''' Opens a TCP link to the reader at vIPBarcode and vPortaIPBarcode. Only when that link
    ''' succeeds does it start RunClient2 on a new thread to receive data. A failure in either
    ''' Connect or GetStream lands in the Catch, which sets the error text and starts no thread.
    ''' </summary>
    Private Sub ConectarLeitorRejeito()

        Try

            clientSocket2.Connect(vIPBarcode, vPortaIPBarcode)
            serverStream2 = clientSocket2.GetStream()

            ' The success text is shown only after both the connect and GetStream returned without
            ' an exception.
            LblStatusSerialBarcode.Text = "Leitor Conectado"

            ' The read loop gets its own thread, so its blocking reads do not hold up the code
            ' that called ConectarLeitorRejeito.
            telnetThread2 = New Thread(AddressOf RunClient2)
            telnetThread2.Start()

        Catch ex As Exception
            ' The exception detail is discarded; the label text is the only trace of the failure.
            LblStatusSerialBarcode.Text = "Leitor Rejeito erro"
        End Try

    End Sub

    ''' <summary>
    ''' Receives data from the reader until the connection ends. Each pass reads one chunk and trims
    ''' the buffer to the bytes received. It then passes the chunk to GetDispData2, moves DispData2
    ''' into readData2 and calls ShowText2. It runs on telnetThread2, so all of these calls happen
    ''' off the thread that started the connection.
    ''' </summary>
    Private Sub RunClient2()

        Dim serverResponse As Byte()

        While (clientSocket2.Connected = True)
            Try
                serverStream2 = clientSocket2.GetStream()

                ' A VB array bound is the highest index, so this allocates ReceiveBufferSize + 1
                ' bytes, while the Read below asks for at most ReceiveBufferSize. With a size of
                ' 8192, for example, the array holds 8193 bytes and at most 8192 are filled.
                serverResponse = New Byte(clientSocket2.ReceiveBufferSize) {}
                ' Read returns 0 once the reader closes the connection, which ends the loop.
                Dim lidos As Integer = serverStream2.Read(serverResponse, 0, clientSocket2.ReceiveBufferSize)
                If lidos = 0 Then Exit While
                ' Shrinks the array to exactly the bytes received, so GetDispData2 gets no unused
                ' trailing zeros. A 5-byte read leaves indices 0 to 4, which is a length of 5.
                ReDim Preserve serverResponse(lidos - 1)

                ' The trimmed chunk is decoded before its text is read from DispData2 on the next
                ' line, so this order must stay as it is.
                GetDispData2(serverResponse)

                ' The text is copied into readData2 and DispData2 is emptied before ShowText2
                ' runs. DispData2 therefore starts each following pass empty.
                readData2 = DispData2
                DispData2 = ""

                ShowText2()
            Catch ex As Exception
                ' As in RunClient: any read error (the socket closed with the station) ends the loop.
                Exit While
            End Try
        End While

    End Sub
End Class
