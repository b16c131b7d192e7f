' Loads a chosen production order into the main form: it reads the order row into form-level
' state, then toggles the pallet or plain-order layout, and in pallet mode settles which open
' pallet receives production. The order record, the pallet choice and the label and product combos
' are resolved in that order, and the report data is loaded last. One ADODB connection serves
' every query of a selection and is closed before the combos are updated. The product combo's
' change event reruns the product selection whenever its index changes, including during the
' lookup loop below.
Imports System.Data.SqlClient
Imports System.Math
Imports ADODB
Imports Microsoft.VisualBasic.CallType
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order id comes from the Valor of the selected CbOrdemProd item. A value above zero loads
    ''' that order, and zero or less clears the order-related state and unlocks the combos.
    ''' </summary>
    Private Sub SelecionaOrdem(eptOrdemProd As Long)
        xIdOrdemProdSel = CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor
        If xIdOrdemProdSel > 0 Then
            Label53.Visible = True
            LblPalletRG.Visible = True
            Dim nDB As ADODB.Connection = ConectarDB()
            Dim rs As ADODB.Recordset = New ADODB.Recordset
            Dim StrSql As String
            StrSql = "select OrdemProd.LiderProd,OrdemProd.IdEtiquetas,OrdemProd.IdProduto,OrdemProd.EmbalagemProd,OrdemProd.IsMovEstoque,OrdemProd.QtPrevista,OrdemProd.IsPaletizar,OrdemProd.NumeroOP,OrdemProd.Lote,OrdemProd.Utente,OrdemProd.IdLocale,OrdemProd.QuantPallet,OrdemProd.QuantExata from OrdemProd " +
                " where idOrdemProd = " & Str(xIdOrdemProdSel)
            ' A keyset cursor is opened so that RecordCount returns a real row count, which every
            ' branch below relies on.
            rs.Open(StrSql, nDB, CursorTypeEnum.adOpenKeyset)

            Dim xIdEtiq As Long
            Dim xIdProduto As Long
            If rs.RecordCount > 0 Then
                ' DBNull fields become 0 or an empty string, so later tests such as > 0 and = 1
                ' treat a missing value as absent.
                xIdEtiq = IIf(IsDBNull(rs("IdEtiquetas").Value), 0, rs("idEtiquetas").Value)
                xIdProduto = IIf(IsDBNull(rs("IdProduto").Value), 0, rs("idProduto").Value)
                xIsMovEstoque = IIf(IsDBNull(rs("IsMovEstoque").Value), 0, rs("IsMovEstoque").Value)
                xEmbalagemProd = IIf(IsDBNull(rs("EmbalagemProd").Value), 0, rs("EmbalagemProd").Value)
                xQtPrevista = IIf(IsDBNull(rs("QTPrevista").Value), 0, rs("QTPrevista").Value)

                xIsPaletizar = IIf(IsDBNull(rs("IsPaletizar").Value), 0, rs("IsPaletizar").Value)

                xxxNumeroOP = IIf(IsDBNull(rs("NumeroOP").Value), "", rs("NumeroOP").Value)
                xxxLote = IIf(IsDBNull(rs("Lote").Value), "", rs("Lote").Value)
                xxxUtente = IIf(IsDBNull(rs("Utente").Value), "", rs("Utente").Value)
                xxIdLocale = IIf(IsDBNull(rs("IdLocale").Value), 0, rs("IdLocale").Value)
                xQtPerPallet = IIf(IsDBNull(rs("QuantPallet").Value), 0, rs("QuantPallet").Value)
                xxxLiderProd = IIf(IsDBNull(rs("LiderProd").Value), "", rs("LiderProd").Value)
                vQuantidadeExata = IIf(IsDBNull(rs("QuantExata").Value), 0, rs("QuantExata").Value)
            Else
                ' With no matching row, the same shared fields are reset so that values from a
                ' previously selected order do not carry over.
                xIdEtiq = 0
                xIdProduto = 0
                xEmbalagemProd = 0
                xIsMovEstoque = 0
                xQtPrevista = 0
                xIsPaletizar = 0
                xxxLote = ""
                xxxNumeroOP = ""
                xxxUtente = ""
                xxIdLocale = 0
                xQtPerPallet = 0
                xxxLiderProd = ""
                vQuantidadeExata = 0
            End If
            rs.Close()
            rs = Nothing
            ' IsPaletizar = 1 selects pallet mode. The current pallet is looked up in order: an
            ' open pallet of this order, then an open pallet of another order for the same
            ' product, then this order's open pallet again, and finally a new pallet.
            If xIsPaletizar = 1 Then
                Label2.Visible = True

                C1F4.Visible = True
                C1F6.Visible = True

                Label1.Text = "Movimentos Pallet Atual"

                Label53.Visible = True
                LblPalletRG.Visible = True
                Button3.Visible = True
                xIdPalletSel = 0
                vQtPalletUsado = 0

                rs = New ADODB.Recordset
                ' Fechado = 0 marks an open pallet; if several match, the first row returned is
                ' taken.
                StrSql = "select pallet.idpallet,pallet.qtCaixas,Pallet.RgPallet from pallet where fechado = 0 and idOrdemProd = " & Str(xIdOrdemProdSel)
                rs.Open(StrSql, nDB, CursorTypeEnum.adOpenKeyset)
                If rs.RecordCount > 0 Then
                    vQtPalletUsado = IIf(IsDBNull(rs("qtCaixas").Value), 0, rs("qtCaixas").Value)
                    xIdPalletSel = IIf(IsDBNull(rs("idPallet").Value), 0, rs("idPallet").Value)
                    LblPalletRG.Text = IIf(IsDBNull(rs("RGPallet").Value), "", rs("RGPallet").Value)
                Else
                    xIdPalletSel = 0
                End If
                rs.Close()
                rs = Nothing



                ' For an existing pallet, the stored qtCaixas is replaced by summed confirmed
                ' quantities. For example, 30 in producaoarc plus 12 in producao gives
                ' vQtPalletUsado = 42.
                If xIdPalletSel > 0 Then


                    rs = New ADODB.Recordset
                    StrSql = "select sum(quant) as Tot from producaoarc inner join pallet on producaoarc.idpallet = pallet.idPallet where pallet.Fechado = 0 and producaoarc.conferido = 1 and producaoarc.idpallet = " & Str(xIdPalletSel)
                    rs.Open(StrSql, nDB, CursorTypeEnum.adOpenKeyset)

                    ' A SUM with no matching rows still returns one row with a null Tot, which
                    ' becomes 0 here.
                    vQtPalletUsado = IIf(IsDBNull(rs("Tot").Value), 0, rs("Tot").Value)
                    rs.Close()
                    rs = Nothing

                    rs = New ADODB.Recordset
                    ' Producao rows whose IdOrdemProd equals xIdOrdemProd are left out of this
                    ' second sum.
                    StrSql = "select sum(quant) as Tot from producao inner join pallet on producao.idpallet = pallet.idPallet where pallet.Fechado = 0 and producao.conferido = 1 and producao.idpallet = " & Str(xIdPalletSel) & " and Producao.IdOrdemProd <> " & Str(xIdOrdemProd)
                    rs.Open(StrSql, nDB, CursorTypeEnum.adOpenKeyset)

                    vQtPalletUsado += IIf(IsDBNull(rs("Tot").Value), 0, rs("Tot").Value)
                    rs.Close()
                    rs = Nothing


                End If


                If xIdPalletSel = 0 Then
                    rs = New ADODB.Recordset
                    ' Candidates are open pallets of other orders for the same product, with
                    ' IdStatusOP = 3 and the same vUnidadeLog, newest pallet first.
                    StrSql = "select pallet.idpallet,pallet.qtCaixas,Pallet.RgPallet from (pallet inner join ordemprod on pallet.idordemprod = ordemprod.idordemprod) where ordemprod.idproduto = " & Str(xIdProduto) & " and Pallet.IdOrdemProd <> " & Str(xIdOrdemProdSel) & " and pallet.fechado = 0 and OrdemProd.IdStatusOP = 3 and OrdemProd.UnidadeLog = " & Str(vUnidadeLog) & " order by pallet.idPallet desc"
                    rs.Open(StrSql, nDB, CursorTypeEnum.adOpenKeyset)

                    If rs.RecordCount > 0 Then

                        Select Case vbYes
                            Case vbYes

                                ' With two or more candidates, the user picks one in
                                ' FrmSelecionaPallet. The pick is read back from
                                ' vIdPalletSelecionado, which is zeroed beforehand so a stale pick
                                ' from an earlier dialog is not reused.
                                If rs.RecordCount > 1 Then
                                    Dim f As New FrmSelecionaPallet

                                    vIdPalletSelecionado = 0
                                    f.C1F2.Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)
                                    ' Setting Rows.Count to 1 keeps only the header row; each
                                    ' candidate is appended with its id, RG and box count in
                                    ' columns 1 to 3.
                                    f.C1F2.Rows.Count = 1
                                    While Not rs.EOF
                                        f.C1F2.Rows.Add()
                                        f.C1F2(f.C1F2.Rows.Count - 1, 1) = IIf(IsDBNull(rs("idPallet").Value), 0, rs("idPallet").Value)
                                        f.C1F2(f.C1F2.Rows.Count - 1, 2) = IIf(IsDBNull(rs("RGPallet").Value), "", rs("RGPallet").Value)
                                        f.C1F2(f.C1F2.Rows.Count - 1, 3) = IIf(IsDBNull(rs("qtCaixas").Value), 0, rs("qtCaixas").Value)
                                        rs.MoveNext()
                                    End While
                                    f.ShowDialog()

                                    Dim mrs As ADODB.Recordset
                                    mrs = New ADODB.Recordset
                                    StrSql = "select pallet.idpallet,pallet.qtCaixas,Pallet.RgPallet from pallet where idPallet = " & Str(vIdPalletSelecionado)
                                    mrs.Open(StrSql, nDB, CursorTypeEnum.adOpenKeyset)
                                    If mrs.RecordCount > 0 Then
                                        vQtPalletUsado = IIf(IsDBNull(mrs("qtCaixas").Value), 0, mrs("qtCaixas").Value)
                                        xIdPalletSel = IIf(IsDBNull(mrs("idPallet").Value), 0, mrs("idPallet").Value)
                                        LblPalletRG.Text = IIf(IsDBNull(mrs("RGPallet").Value), "", mrs("RGPallet").Value)
                                    Else
                                        xIdPalletSel = 0
                                    End If
                                    mrs.Close()
                                    mrs = Nothing
                                Else
                                    ' With exactly one candidate, the recordset is still on its
                                    ' first row, so that pallet is taken directly.
                                    vQtPalletUsado = IIf(IsDBNull(rs("qtCaixas").Value), 0, rs("qtCaixas").Value)
                                    xIdPalletSel = IIf(IsDBNull(rs("idPallet").Value), 0, rs("idPallet").Value)
                                    LblPalletRG.Text = IIf(IsDBNull(rs("RGPallet").Value), "", rs("RGPallet").Value)
                                End If

                                ' The chosen pallet is moved to this order, so on the next
                                ' selection the open-pallet query for this order finds it.
                                StrSql = "update pallet set idOrdemProd = " & Str(xIdOrdemProdSel) & " where idPallet = " & Str(xIdPalletSel)
                                nDB.Execute(StrSql)


                            Case vbNo

                        End Select
                    Else


                    End If


                    ' This close covers both the found and the not-found branch, since the
                    ' recordset was opened before the test.
                    rs.Close()
                    rs = Nothing
                End If

                ' This lookup fills only the id and RG label; vQtPalletUsado keeps whatever value
                ' it had.
                If xIdPalletSel = 0 Then
                    rs = New ADODB.Recordset
                    StrSql = "select idPallet,RGPallet,qtCaixas from Pallet where idOrdemProd = " & Str(xIdOrdemProdSel) & " and Fechado = 0"
                    rs.Open(StrSql, nDB, CursorTypeEnum.adOpenKeyset)
                    If rs.RecordCount > 0 Then
                        xIdPalletSel = IIf(IsDBNull(rs("idPallet").Value), 0, rs("idPallet").Value)
                        LblPalletRG.Text = IIf(IsDBNull(rs("RGPallet").Value), "", rs("RGPallet").Value)

                    Else
                        xIdPalletSel = 0
                        LblPalletRG.Text = ""
                    End If
                    rs.Close()
                    rs = Nothing
                End If

                If xIdPalletSel = 0 Then
                    ' When no open pallet was found, the id returned by CriaPallet becomes the
                    ' current pallet.
                    xIdPalletSel = CriaPallet(xIdOrdemProdSel)
                End If

            Else
                ' In plain-order mode, the pallet id is zeroed and the pallet grids and labels are
                ' hidden, and the caption shows order movements instead.
                xIdPalletSel = 0
                Button3.Visible = False
                Label2.Visible = False

                C1F4.Visible = False
                C1F6.Visible = False

                Label1.Text = "Movimentos OP"

                Label53.Visible = False
                LblPalletRG.Visible = False

            End If

            ' Every query above shares this connection, so it is closed only after pallet
            ' resolution ends.
            nDB.Close()
            nDB = Nothing

            ' An order that fixes a label or product locks that combo so the user cannot override
            ' it.
            If xIdEtiq > 0 Then
                CbEtiqueta.Enabled = False

            End If
            If xIdProduto > 0 Then
                CbProduto.Enabled = False
            End If
            ' xLoad stays raised while the label selection is moved in code; it is lowered before
            ' SelecionaEtiqueta is called once explicitly.
            xLoad = True

            If xIdEtiq > 0 Then
                ' Each index is tried and reset to 0 on a miss. For Valor values [0, 5, 9] and
                ' xIdEtiq 9, the loop stops at index 2; with no match, it ends on index 0.
                For I As Integer = 0 To CbEtiqueta.Items.Count - 1
                    CbEtiqueta.SelectedIndex = I
                    If CType(CbEtiqueta.SelectedItem, CaricaCombo).Valor = xIdEtiq Then Exit For
                    CbEtiqueta.SelectedIndex = 0
                Next
            End If
            xLoad = False

            SelecionaEtiqueta()

            If xIdProduto > 0 Then
                xLoad = True
                ' The same search is run for the product. Each index change here also fires
                ' CbProduto_SelectedIndexChanged.
                For I As Integer = 0 To CbProduto.Items.Count - 1
                    CbProduto.SelectedIndex = I
                    If CType(CbProduto.SelectedItem, CaricaCombo).Valor = xIdProduto Then Exit For
                    CbProduto.SelectedIndex = 0
                Next
                xLoad = False
                SelecionaProduto()
            End If

            BtFinOP.Visible = True

            ' Report data is loaded after the order, pallet, label and product state is in place.
            CarregaDadosReport()
        Else
            ' With no order selected, both combos return to their first item, are unlocked, and
            ' the order and pallet labels and text fields are cleared.
            CbEtiqueta.SelectedIndex = 0
            CbProduto.SelectedIndex = 0
            BtFinOP.Visible = False

            CbEtiqueta.Enabled = True
            CbProduto.Enabled = True
            Label52.Visible = False
            LblProdOP.Visible = False
            Label53.Visible = False
            LblProdPallet.Visible = False
            LblPalletRG.Visible = False


            xIdPalletSel = 0
            xxxNumeroOP = ""
            xxxLote = ""
            xxxUtente = ""
            xxxLiderProd = ""

        End If
    End Sub

    ''' <summary>
    ''' Every index change, whether made by the user or in code, reruns SelecionaProduto.
    ''' </summary>
    Private Sub CbProduto_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbProduto.SelectedIndexChanged
        SelecionaProduto()
    End Sub
End Class
