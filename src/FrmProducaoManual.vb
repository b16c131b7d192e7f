''' <summary>
''' Collects a manual production entry (quantity, an optional weight and a print destination) and
''' returns it through shared variables declared outside this class rather than through properties.
''' The caller must set the xx fields before the form loads, because Load reads them to show or hide
''' the weight field and to preselect the printer mode. The confirm button writes quantity, weight
''' and printer choice and sets vIsPrinterManual to 1. Button1 zeroes the results instead. Both then
''' close the form.
''' </summary>
Public Class FrmProducaoManual
    ''' <summary>
    ''' Flags are compared only against 1, so any other value counts as off.
    ''' </summary>
    Public xxIsBalancaPresente As Integer
    Public xxIsCOntrolaPeso As Integer
    ''' <summary>
    ''' When 1, Load preselects network printing with xxIpZebra1 and xxPortaZebra1; otherwise
    ''' xxZebra1 is put into the Windows printer combo.
    ''' </summary>
    Public xxPrinterDireta As Integer
    Public xxIpZebra1 As String
    Public xxPortaZebra1 As Integer
    Public xxZebra1 As String

    ''' <summary>
    ''' Zeroing the shared results lets the caller tell a cancelled entry from a confirmed one.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        vPesoManual = 0
        vQuantManual = 0
        vIsPrinterManual = 0
        vPrinterSoloPallet = 0
        Me.Close()
    End Sub
    Private Sub BtProducaoManual_Click(sender As Object, e As EventArgs) Handles BtProducaoManual.Click
        ' Weight is enforced only when both flags are 1; for example, with a scale present but
        ' weight control off, a weight of 0 is accepted.
        If xxIsBalancaPresente = 1 Then
            If xxIsCOntrolaPeso = 1 Then
                If C1Peso.Value <= 0 Then
                    MsgBox("Digitar valor do peso valido", vbCritical)
                    Exit Sub
                End If
            End If
        End If
        vQuantManual = NumQt.Value
        vPesoManual = C1Peso.Value
        vIsPrinterManual = 1

        ' Destination encoding: an installed printer's name, the marker "_IP" plus address and
        ' port, or "_NOPRINT"; if no option is checked, vPrinterManual keeps its earlier value.
        If RbPrinterW.Checked = True Then
            vPrinterManual = CbPrinter1.Text
        Else
            If RbPrinterET.Checked = True Then
                vPrinterManual = "_IP"
                vPrinterManualIP = TxtIPImpressora.Text
                vPrinterManualPorta = NumPorta.Value
            Else
                If RbPrinterOFF.Checked = True Then
                    vPrinterManual = "_NOPRINT"
                End If
            End If
        End If
        If CkPPAllet.Checked = True Then
            vPrinterSoloPallet = 1
        Else
            vPrinterSoloPallet = 0
        End If
        Me.Close()
    End Sub
    Private Sub C1Peso_ValueChanged(sender As Object, e As EventArgs) Handles C1Peso.ValueChanged

    End Sub
    Private Sub C1Peso_KeyPress(sender As Object, e As KeyPressEventArgs) Handles C1Peso.KeyPress
        ' ValidateText commits the typed text to Value before the confirm handler reads it; that
        ' handler ignores its sender and event arguments, so Nothing is passed.
        If e.KeyChar = ChrW(Keys.Enter) Then
            Me.C1Peso.ValidateText()
            BtProducaoManual_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub FrmProducaoManual_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If xxIsBalancaPresente = 1 Then
            Label1.Visible = True
            C1Peso.Visible = True
        Else
            Label1.Visible = False
            C1Peso.Visible = False
        End If
        ' The caller supplies the upper limit for quantity through vQuantMaxManual.
        NumQt.Maximum = vQuantMaxManual

        Dim printer As String
        Dim ix As Integer

        'ComboBox - Printers Instaladas
        CbPrinter1.Items.Add("")
        ' The blank item added first means index 0 is "no printer"; installed printers follow in
        ' enumeration order.
        For ix = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            printer = System.Drawing.Printing.PrinterSettings.InstalledPrinters(ix)
            CbPrinter1.Items.Add(printer)
        Next

        CbPrinter1.SelectedIndex = 0
        ' Setting Checked raises the CheckedChanged handlers below, which show only the inputs for
        ' the chosen mode.
        If xxPrinterDireta = 1 Then
            TxtIPImpressora.Text = xxIpZebra1
            NumPorta.Value = xxPortaZebra1
            RbPrinterET.Checked = True
            RbPrinterW.Checked = False
            RbPrinterOFF.Checked = False
        Else

            CbPrinter1.Text = xxZebra1
            RbPrinterET.Checked = False
            RbPrinterW.Checked = True
            RbPrinterOFF.Checked = False
        End If
        C1Peso.SelectAll()
        C1Peso.Focus()
    End Sub
    ''' <summary>
    ''' The three radio handlers share one body: each recomputes visibility from all three buttons,
    ''' so the result is the same whichever button raised the event.
    ''' </summary>
    Private Sub RbPrinterW_CheckedChanged(sender As Object, e As EventArgs) Handles RbPrinterW.CheckedChanged
        If RbPrinterW.Checked = True Then
            CbPrinter1.Visible = True
            TxtIPImpressora.Visible = False
            NumPorta.Visible = False
        Else
            If RbPrinterET.Checked = True Then
                CbPrinter1.Visible = False
                TxtIPImpressora.Visible = True
                NumPorta.Visible = True
            Else
                If RbPrinterOFF.Checked = True Then
                    CbPrinter1.Visible = False
                    TxtIPImpressora.Visible = False
                    NumPorta.Visible = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same logic as RbPrinterW_CheckedChanged, so the visible inputs match whichever option ends
    ''' up checked.
    ''' </summary>
    Private Sub RbPrinterET_CheckedChanged(sender As Object, e As EventArgs) Handles RbPrinterET.CheckedChanged
        If RbPrinterW.Checked = True Then
            CbPrinter1.Visible = True
            TxtIPImpressora.Visible = False
            NumPorta.Visible = False
        Else
            If RbPrinterET.Checked = True Then
                CbPrinter1.Visible = False
                TxtIPImpressora.Visible = True
                NumPorta.Visible = True
            Else
                If RbPrinterOFF.Checked = True Then
                    CbPrinter1.Visible = False
                    TxtIPImpressora.Visible = False
                    NumPorta.Visible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same logic again; with no option checked, visibility is left unchanged.
    ''' </summary>
    Private Sub RbPrinterOFF_CheckedChanged(sender As Object, e As EventArgs) Handles RbPrinterOFF.CheckedChanged
        If RbPrinterW.Checked = True Then
            CbPrinter1.Visible = True
            TxtIPImpressora.Visible = False
            NumPorta.Visible = False
        Else
            If RbPrinterET.Checked = True Then
                CbPrinter1.Visible = False
                TxtIPImpressora.Visible = True
                NumPorta.Visible = True
            Else
                If RbPrinterOFF.Checked = True Then
                    CbPrinter1.Visible = False
                    TxtIPImpressora.Visible = False
                    NumPorta.Visible = False
                End If
            End If
        End If
    End Sub
End Class
