''' <summary>
''' Copies C1F2's column-1 value at its current Row into vIdPalletSelecionado on Button1 click,
''' using row 1 when Row is 0 or less, then closes.
''' </summary>
Public Class FrmSelecionaPallet

    Private Sub FrmSelecionaPallet_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If C1F2.Row > 0 Then
            vIdPalletSelecionado = C1F2(C1F2.Row, 1)
        Else
            vIdPalletSelecionado = C1F2(1, 1)
        End If

        Me.Close()
    End Sub

End Class
