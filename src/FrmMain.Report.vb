' Refreshes the production screen from the database: today's checked total, the selected order's
' progress and the current pallet's count. It then reloads the pallet, production and
' rejected-item grids. When the current pallet of a palletized order reaches its capacity, the
' code does four things: it closes the pallet in the database, stores and prints its ZPL label,
' opens a new pallet, and recounts, repeating until the current pallet is not full. It relies on
' form state set elsewhere, such as xIdOrdemProdSel, xIdPalletSel, vQtPalletUsado, xQtPerPallet
' and xQtPrevista, and changes the last three of these as pallets close. One connection serves
' every query and is closed at the end or in the Catch.
#Region "IMPORTAÇÕES"
Imports ADODB
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports Conversor
Imports C1.Win.C1FlexGrid
Imports System.Drawing.Printing
Imports System.Drawing
#End Region

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    Private Sub CarregaDadosReport()
        Dim Sql As String = ""
        ' ConectarDB runs before the Try, so a failure while connecting reaches the caller instead
        ' of LblError.
        Dim cn = ConectarDB()
        ' Stays 0 when no order is selected, so the exact-quantity check at the end then compares
        ' 0 with xQtPrevista.
        Dim QtConferidos As Double = 0


        Try

            Dim rs As Recordset = New Recordset
            ' Both bounds use today's date as text, covering 00:00:00 to 23:59:59 of the current
            ' day.
            Sql = "Select sum(quant) As Tot FROM Producao where conferido = 1 and datahora >= '" + Format(Now, "yyyy-MM-dd") + " 00:00:00' and datahora <= '" + Format(Now, "yyyy-MM-dd") + " 23:59:59'"
            rs.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
            ' SUM returns NULL when no rows match, which is shown as 0; "N0" formats with group
            ' separators and no decimals.
            LblProd.Text = Format(IIf(IsDBNull(rs.Fields("tot").Value), 0, rs.Fields("tot").Value), "N0")

            rs.Close()
            rs = Nothing

            ' Index 0 is treated as no order selected; that case only clears the pallet and
            ' production grids.
            If CbOrdemProd.SelectedIndex > 0 Then
                ' Runs once per pallet. It loops again only after a full pallet was closed and a
                ' new one created, so the new pallet is counted too.
                While True
                    rs = New Recordset
                    Sql = "SELECT sum(quant) as Tot FROM Producao where conferido = 1 and idOrdemProd = " + Str(xIdOrdemProdSel)
                    rs.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
                    QtConferidos = IIf(IsDBNull(rs.Fields("tot").Value), 0, rs.Fields("tot").Value)
                    ' For example, 120 checked units against 500 planned shows "120/500".
                    LblProdOP.Text = Format(IIf(IsDBNull(rs.Fields("tot").Value), 0, rs.Fields("tot").Value), "N0") + "/" + Format(xQtPrevista, "N0")

                    rs.Close()
                    rs = Nothing


                    rs = New Recordset

                    Sql = "SELECT sum(quant) as Tot FROM Producao where conferido = 1 and IdOrdemProd = " + Str(xIdOrdemProdSel) + " and IdPallet = " + Str(xIdPalletSel)

                    rs.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)

                    ' vIsPaletizar and xIsPaletizar give four cases. With both set, the label
                    ' shows pallet count plus carried quantity over capacity. With only
                    ' xIsPaletizar set, it shows the pallet count with no capacity. With
                    ' xIsPaletizar off, it shows order progress either way.
                    If vIsPaletizar = 1 Then
                        If xIsPaletizar = 1 Then
                            LblProdPallet.Text = Format(IIf(IsDBNull(rs.Fields("tot").Value), 0, rs.Fields("tot").Value) + vQtPalletUsado, "N0") + "/" + Format(xQtPerPallet, "N0")
                        Else
                            LblProdPallet.Text = Format(QtConferidos, "N0") + "/" + Format(xQtPrevista, "N0")
                        End If
                    Else
                        If xIsPaletizar = 1 Then
                            LblProdPallet.Text = Format(IIf(IsDBNull(rs.Fields("tot").Value), 0, rs.Fields("tot").Value) + vQtPalletUsado, "N0")
                        Else
                            LblProdPallet.Text = Format(QtConferidos, "N0") + "/" + Format(xQtPrevista, "N0")
                        End If
                    End If

                    ' Pallet fill used for the closing test. For example, 30 checked on this
                    ' pallet plus vQtPalletUsado of 10 gives 40.
                    Dim xQtPalletUsado As Double = (IIf(IsDBNull(rs.Fields("tot").Value), 0, rs.Fields("tot").Value) + vQtPalletUsado)

                    rs.Close()
                    rs = Nothing


                    ' An external monitor is active when vIsMonitorExterno is 1 or more; it
                    ' mirrors the pallet label.
                    If Not (vIsMonitorExterno < 1) Then xxFrm.Label2.Text = LblProdPallet.Text

                    ' Orders that are not palletized never close pallets, so only one pass runs.
                    If xIsPaletizar <> 1 Then Exit While


                    ' Capacity 50 with 50 used gives 50 >= 50 and 100 > 0, so the pallet closes.
                    ' With capacity 0 and 0 used, the sum test fails, so empty pallets are not
                    ' closed over and over.
                    If xQtPalletUsado >= xQtPerPallet And xQtPalletUsado + xQtPerPallet > 0 Then

                        'SOLTAR CAIXA PLAY
                        If Not (vIsMonitorExterno < 1) Then
                            xxFrm.Label1.Text = "Etiq fechamento" + vbNewLine + xUltimoRGImpresso
                            ' RunWorkerAsync throws if the worker is already running, hence the
                            ' IsBusy check.
                            If Not BackSinalizador.IsBusy Then BackSinalizador.RunWorkerAsync()
                        End If

                        'FECHA PALLET
                        Sql = "update Producao set PalletFechado = 1 where conferido = 1 and idPallet = " + Str(xIdPalletSel) + " and idOrdemProd = " + Str(xIdOrdemProdSel)
                        ' Marks the checked production rows of this pallet and order as belonging
                        ' to a closed pallet.
                        cn.Execute(Sql)

                        ' QtCaixas is written as the capacity xQtPerPallet, not the counted
                        ' quantity.
                        Sql = "update Pallet set Fechado = 1,DataHoraPrint = '" + Format(Now, "yyyy-MM-dd HH:mm:ss") + "',QtCaixas = " + Str(xQtPerPallet) + " where idPallet = " + Str(xIdPalletSel)
                        cn.Execute(Sql)

                        ' Resets the carried quantity so the next pallet starts counting from its
                        ' own rows.
                        vQtPalletUsado = 0

                        Dim SB As StringBuilder

                        ' The label is built from the order, the pallet and the C1F2 grid, and is
                        ' used both for storage and for printing.
                        SB = CriaZPLPallet(xIdOrdemProdSel, xIdPalletSel, C1F2)

                        ' A failure while storing the script is ignored, so the label is still
                        ' printed and a new pallet is still created.
                        Try
                            If vIsConvertZPL = 1 Then
                                ' With vIsConvertZPL = 1, the script is stored after
                                ' StringToBinary. Either form goes through DoubleApice before
                                ' being placed inside the quoted SQL literal.
                                Sql = "update pallet set scriptZPL = '" + DoubleApice(StringToBinary(SB.ToString, " ")) + "' where idPallet = " + Str(xIdPalletSel)
                            Else
                                Sql = "update pallet set scriptZPL = '" + DoubleApice(SB.ToString) + "' where idPallet = " + Str(xIdPalletSel)
                            End If

                            cn.Execute(Sql)
                        Catch ex As Exception

                        End Try


                        ' With the manual printer, "_IP" sends raw ZPL to a network address and
                        ' port, "_NOPRINT" skips printing, and any other value is used as a
                        ' printer name. Otherwise the pallet printer is used, either directly over
                        ' the network or by name.
                        If vIsPrinterManual = 1 Then
                            'IMPRESSORA MANUAL
                            If vPrinterManual = "_IP" Then
                                Call EnviaZebra(SB.ToString, vPrinterManualIP, vPrinterManualPorta)
                            ElseIf vPrinterManual = "_NOPRINT" Then 'NÃO FAZ NADA
                            Else
                                ImprimeZPL(SB.ToString, vPrinterManual)
                            End If
                        Else
                            'IMPRESSORA PALLET
                            If vPrinterDiretaPallet = 1 Then
                                Call EnviaZebra(SB.ToString, vIpZebraPallet, vPortaZebraPallet)
                            Else
                                ImprimeZPL(SB.ToString, vPrinterZebraPallet)
                            End If
                        End If

                        'CRIA NOVO PALLET
                        xIdPalletSel = CriaPallet(xIdOrdemProdSel)
                    Else
                        ' The pallet is not full, so counting stops.
                        Exit While
                    End If
                End While

                If vIsPaletizar = 1 Then
                    rs = New Recordset
                    ' The order id comes from the Valor of the selected combo item, not from
                    ' xIdOrdemProdSel.
                    Sql = "Select idPallet,RGPallet,DataHora,QtCaixas,Fechado FROM Pallet where idOrdemProd = " & CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor & " order by DataHora"
                    rs.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)

                    ' BeginUpdate suspends repainting until EndUpdate. Rows.Count = 1 keeps only
                    ' the header row before data rows are appended.
                    C1F4.BeginUpdate()
                    C1F4.Clear(ClearFlags.Content)
                    C1F4.Rows.Count = 1


                    If rs.RecordCount > 0 Then
                        While Not rs.EOF

                            C1F4.Rows.Add()
                            C1F4(C1F4.Rows.Count - 1, "Id") = IIf(IsDBNull(rs.Fields("IdPallet").Value), 0, rs.Fields("IdPallet").Value)
                            C1F4(C1F4.Rows.Count - 1, "RGPallet") = IIf(IsDBNull(rs.Fields("RGPallet").Value), "", rs.Fields("RGPallet").Value)
                            C1F4(C1F4.Rows.Count - 1, "DataHora") = IIf(IsDBNull(rs.Fields("DataHora").Value), Nothing, rs.Fields("DataHora").Value)

                            ' Runs one extra query per pallet row to total its checked quantity.
                            Dim rs2 As New Recordset
                            Sql = "select sum(Quant) as Tot from producao where idPallet = " + Str(IIf(IsDBNull(rs.Fields("IdPallet").Value), 0, rs.Fields("IdPallet").Value)) + " and Conferido = 1"
                            rs2.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
                            If rs2.RecordCount > 0 Then
                                C1F4(C1F4.Rows.Count - 1, "Quant") = IIf(IsDBNull(rs2.Fields("Tot").Value), 0, rs2.Fields("Tot").Value)
                            End If
                            rs2.Close()
                            rs2 = Nothing

                            ' Column 4 holds a checkbox that shows whether the pallet is closed.
                            If IIf(IsDBNull(rs.Fields("Fechado").Value), 0, rs.Fields("Fechado").Value) = 1 Then
                                C1F4.SetCellCheck(C1F4.Rows.Count - 1, 4, C1.Win.C1FlexGrid.CheckEnum.Checked)
                            Else
                                C1F4.SetCellCheck(C1F4.Rows.Count - 1, 4, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                            End If

                            ' Column 0 shows the printer button's image on every row.
                            C1F4.SetCellImage(C1F4.Rows.Count - 1, 0, BtPrinter.Image)


                            rs.MoveNext()
                        End While
                    End If

                    rs.Close()
                    rs = Nothing

                    C1F4.EndUpdate()


                    rs = New Recordset

                    ' Palletized orders show only the current pallet's production; other orders
                    ' show the whole order.
                    If xIsPaletizar = 1 Then
                        Sql = "Select idProducao,DataHora,Etiqueta,Conferido,PesoBalanca FROM Producao where idPallet = " + Str(xIdPalletSel) + " order by DataHora"
                    Else
                        Sql = "Select idProducao,DataHora,Etiqueta,Conferido,PesoBalanca FROM Producao where idOrdemProd = " & CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor & " order by DataHora"
                    End If
                    rs.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)

                    C1F3.BeginUpdate()
                    C1F3.Clear(ClearFlags.Content)
                    C1F3.Rows.Count = 1


                    If rs.RecordCount > 0 Then
                        While Not rs.EOF

                            C1F3.Rows.Add()
                            C1F3(C1F3.Rows.Count - 1, "Id") = IIf(IsDBNull(rs.Fields("idProducao").Value), 0, rs.Fields("idProducao").Value)
                            C1F3(C1F3.Rows.Count - 1, "RG") = IIf(IsDBNull(rs.Fields("Etiqueta").Value), "", rs.Fields("Etiqueta").Value)
                            C1F3(C1F3.Rows.Count - 1, "DataHora") = IIf(IsDBNull(rs.Fields("DataHora").Value), Nothing, rs.Fields("DataHora").Value)
                            C1F3(C1F3.Rows.Count - 1, "Peso") = IIf(IsDBNull(rs.Fields("PesoBalanca").Value), 0, rs.Fields("PesoBalanca").Value)

                            If IIf(IsDBNull(rs.Fields("Conferido").Value), 0, rs.Fields("Conferido").Value) = 1 Then
                                C1F3.SetCellCheck(C1F3.Rows.Count - 1, 4, C1.Win.C1FlexGrid.CheckEnum.Checked)
                            Else
                                C1F3.SetCellCheck(C1F3.Rows.Count - 1, 4, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                            End If

                            C1F3.SetCellImage(C1F3.Rows.Count - 1, 0, BtPrinter.Image)


                            rs.MoveNext()
                        End While
                    End If

                    rs.Close()
                    rs = Nothing

                    C1F3.EndUpdate()
                Else
                    ' Without palletizing, the production grid is reloaded only when xxIsVerDados
                    ' is set; otherwise it keeps its contents.
                    If xxIsVerDados Then

                        rs = New Recordset
                        Sql = "Select idProducao,DataHora,Etiqueta,Conferido,PesoBalanca FROM Producao where idOrdemProd = " & CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor & " order by DataHora"
                        rs.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)

                        C1F3.BeginUpdate()
                        C1F3.Clear(ClearFlags.Content)
                        C1F3.Rows.Count = 1

                        If rs.RecordCount > 0 Then
                            While Not rs.EOF

                                C1F3.Rows.Add()
                                C1F3(C1F3.Rows.Count - 1, "Id") = IIf(IsDBNull(rs.Fields("idProducao").Value), 0, rs.Fields("idProducao").Value)
                                C1F3(C1F3.Rows.Count - 1, "RG") = IIf(IsDBNull(rs.Fields("Etiqueta").Value), "", rs.Fields("Etiqueta").Value)
                                C1F3(C1F3.Rows.Count - 1, "DataHora") = IIf(IsDBNull(rs.Fields("DataHora").Value), Nothing, rs.Fields("DataHora").Value)
                                C1F3(C1F3.Rows.Count - 1, "Peso") = IIf(IsDBNull(rs.Fields("PesoBalanca").Value), 0, rs.Fields("PesoBalanca").Value)

                                If IIf(IsDBNull(rs.Fields("Conferido").Value), 0, rs.Fields("Conferido").Value) = 1 Then
                                    C1F3.SetCellCheck(C1F3.Rows.Count - 1, 4, C1.Win.C1FlexGrid.CheckEnum.Checked)
                                Else
                                    C1F3.SetCellCheck(C1F3.Rows.Count - 1, 4, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                                End If

                                C1F3.SetCellImage(C1F3.Rows.Count - 1, 0, BtPrinter.Image)


                                rs.MoveNext()
                            End While
                        End If

                        rs.Close()
                        rs = Nothing
                        C1F3.EndUpdate()
                    End If
                End If

                rs = New Recordset
                ' Rejects are listed from the start of yesterday onward, whatever order is
                ' selected.
                Sql = "Select idRejeitadas,DataHora,CodigoPequeno,MotivoRejeito FROM Rejeitadas where DataHora >= '" + Format(Now.AddDays(-1), "yyyy-MM-dd") + " 00:00:00' order by datahora"
                rs.Open(Sql, cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)

                C1F5.BeginUpdate()
                C1F5.Clear(ClearFlags.Content)
                C1F5.Rows.Count = 1


                If rs.RecordCount > 0 Then
                    While Not rs.EOF

                        C1F5.Rows.Add()
                        C1F5(C1F5.Rows.Count - 1, "Id") = IIf(IsDBNull(rs.Fields("idRejeitadas").Value), 0, rs.Fields("idRejeitadas").Value)
                        C1F5(C1F5.Rows.Count - 1, "RG") = IIf(IsDBNull(rs.Fields("CodigoPequeno").Value), "", rs.Fields("CodigoPequeno").Value)
                        C1F5(C1F5.Rows.Count - 1, "DataHora") = IIf(IsDBNull(rs.Fields("DataHora").Value), Nothing, rs.Fields("DataHora").Value)
                        C1F5(C1F5.Rows.Count - 1, "Motivo") = IIf(IsDBNull(rs.Fields("MotivoRejeito").Value), "", rs.Fields("MotivoRejeito").Value)

                        rs.MoveNext()
                    End While
                End If

                rs.Close()
                rs = Nothing

                C1F5.EndUpdate()

                If Not (vIsMonitorExterno < 1) Then
                    ' Rows.Count includes the header, so the monitor message clears once at least
                    ' five production rows are listed.
                    If C1F3.Rows.Count > 5 Then xxFrm.Label1.Text = ""
                End If

            Else
                ' Only the pallet and production grids are cleared here; the rejected grid C1F5
                ' keeps its rows.
                C1F4.BeginUpdate()
                C1F4.Clear(ClearFlags.Content)
                C1F4.Rows.Count = 1
                C1F4.EndUpdate()

                C1F3.BeginUpdate()
                C1F3.Clear(ClearFlags.Content)
                C1F3.Rows.Count = 1
                C1F3.EndUpdate()
            End If

            ' The connection is closed before BtStart_Click, so that handler does not share it.
            cn.Close()
            cn = Nothing

            ' In exact-quantity mode, reaching the planned quantity for the order invokes the
            ' start button handler automatically.
            If vQuantidadeExata = 1 Then
                If QtConferidos >= xQtPrevista Then
                    BtStart_Click(Nothing, Nothing)
                End If
            End If


        Catch ex As Exception
            ' Any error in the refresh appears in LblError. The connection is closed if it is
            ' still assigned.
            LblError.Text = ex.Message
            If Not IsNothing(cn) Then
                cn.Close()
                cn = Nothing
            End If
        End Try
    End Sub


End Class
