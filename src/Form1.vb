''' <summary>
''' Shows sixteen input states as checkboxes by polling ModuloSupervisorio.xEntradas. Load starts
''' Timer1, and each tick copies entries 1 through 16 into Ck01 to Ck16, so the display lags the
''' data by at most one timer interval.
''' </summary>
Public Class Form1

    Private Sub Back1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Back1.DoWork

    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Polling starts here, once the form has loaded, so the checkboxes are first refreshed on
        ' the first tick after load.
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Indexing starts at 1, so xEntradas must hold at least 17 elements; element 0 is never
        ' read.
        Ck01.Checked = ModuloSupervisorio.xEntradas(1)
        Ck02.Checked = ModuloSupervisorio.xEntradas(2)
        Ck03.Checked = ModuloSupervisorio.xEntradas(3)
        Ck04.Checked = ModuloSupervisorio.xEntradas(4)
        Ck05.Checked = ModuloSupervisorio.xEntradas(5)
        Ck06.Checked = ModuloSupervisorio.xEntradas(6)
        Ck07.Checked = ModuloSupervisorio.xEntradas(7)
        Ck08.Checked = ModuloSupervisorio.xEntradas(8)
        Ck09.Checked = ModuloSupervisorio.xEntradas(9)
        Ck10.Checked = ModuloSupervisorio.xEntradas(10)
        Ck11.Checked = ModuloSupervisorio.xEntradas(11)
        Ck12.Checked = ModuloSupervisorio.xEntradas(12)
        Ck13.Checked = ModuloSupervisorio.xEntradas(13)
        Ck14.Checked = ModuloSupervisorio.xEntradas(14)
        Ck15.Checked = ModuloSupervisorio.xEntradas(15)
        Ck16.Checked = ModuloSupervisorio.xEntradas(16)

    End Sub
End Class
