Public Class FrmMonitorExterno

    ''' <summary>
    ''' Index in Screen.AllScreens of the monitor that shows this form; the primary screen when
    ''' there is no such monitor.
    ''' </summary>
    Public xxMonitorExterno As Integer

    Private Sub FrmMonitorExterno_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim xTela As Screen = Screen.PrimaryScreen
        If xxMonitorExterno < Screen.AllScreens.Length Then xTela = Screen.AllScreens(xxMonitorExterno)
        Me.Bounds = xTela.Bounds
        Label2.Height = Me.ClientSize.Height \ 2
    End Sub

End Class
