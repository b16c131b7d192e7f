' Loads a label definition and its products and orders into the form. Picking a label in
' CbEtiqueta runs SelecionaEtiqueta, which calls CarregaC1F2 to refill the C1F2 grid and then
' CarregaCodZPL to load the ZPL template into xyCodigoZPL. It then keeps an independent copy of
' that template in xCodigoZPLBruto. IdentificarCamposNoCodigo reads that copy, so it gives useful
' results only after a label has been selected. It splits the barcode's field tags into weight
' (balanca) tags and the rest, and counts the fixed digits before the weight tag. The product
' combo is filled once by CarregaProdutos. Choosing an order asks for confirmation, switches the
' start button and labels, and hands the order to SelecionaOrdem.
Imports System.Data.SqlClient
Imports ADODB
Imports System.Data.OleDb
Imports System.Drawing.Size
Imports System.Drawing.Color
Imports System.Drawing.Text
Imports S7.Net
Imports System.Net.Mail
Imports System.Text
Imports System.Net.Sockets
Imports System.ServiceProcess

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' First stores IsChrysler for the label in vIsChrysler, as 0 when there is no row or the value
    ''' is NULL. Then rebuilds the grid with one row per etiquetasMov record, in idEtiquetasMov
    ''' order.
    ''' </summary>
    Private Sub CarregaC1F2(eptIdEtiqueta As Long)
        Dim ConexaoLocal As ADODB.Connection
        ConexaoLocal = ConectarDB()

        'LIMPA E ZERA GRID COM OS ITENS A BUSCAR
        With C1F2
            ' BeginUpdate here is paired with EndUpdate after the loop, so the grid is repainted
            ' once rather than per added row.
            .BeginUpdate()
            .Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)
            ' Keeping only row 0 drops the previous label's rows, so rows are never appended on
            ' top of an earlier selection.
            .Rows.Count = 1

            Dim myValor As String
            Dim campoformatovar As String

            'Buscar Itens
            Dim rstItensLote = New ADODB.Recordset
            ' Str on a Long puts a leading space before non-negative values, for example Str(15)
            ' gives " 15", which still parses in the SQL.
            myValor = "select IsChrysler from Etiquetas where idEtiquetas = " & Str(eptIdEtiqueta)
            rstItensLote.Open(myValor, ConexaoLocal, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
            If rstItensLote.RecordCount > 0 Then
                vIsChrysler = IIf(IsDBNull(rstItensLote.Fields("IsChrysler").Value), 0, rstItensLote.Fields("IsChrysler").Value)
            Else
                vIsChrysler = 0
            End If
            rstItensLote.Close()
            rstItensLote = Nothing

            rstItensLote = New ADODB.Recordset
            myValor = "select * from etiquetasMov where idEtiquetas = " & Str(eptIdEtiqueta) & " order by idEtiquetasMov"
            rstItensLote.Open(myValor, ConexaoLocal, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
            If rstItensLote.RecordCount > 0 Then
                While Not rstItensLote.EOF
                    .Rows.Add()
                    ' Every new row is addressed as Rows.Count - 1, the row just added. NULL
                    ' values become 0 for the id and an empty string for the text columns.
                    .Item(.Rows.Count - 1, 1) = IIf(IsDBNull(rstItensLote.Fields("idEtiquetasMov").Value), 0, rstItensLote.Fields("idEtiquetasMov").Value)
                    .Item(.Rows.Count - 1, 2) = IIf(IsDBNull(rstItensLote.Fields("campo").Value), "", rstItensLote.Fields("campo").Value)
                    ' The raw campoTipo is kept aside here to choose the cell style of column 3
                    ' below.
                    campoformatovar = IIf(IsDBNull(rstItensLote.Fields("campoTipo").Value), "", rstItensLote.Fields("campoTipo").Value)
                    .Item(.Rows.Count - 1, "tipo") = IIf(IsDBNull(rstItensLote.Fields("campoTipo").Value), "", rstItensLote.Fields("campoTipo").Value)
                    .Item(.Rows.Count - 1, "formato") = IIf(IsDBNull(rstItensLote.Fields("formato").Value), "", rstItensLote.Fields("formato").Value)
                    .Item(.Rows.Count - 1, "origem") = IIf(IsDBNull(rstItensLote.Fields("origem").Value), "", rstItensLote.Fields("origem").Value)
                    .Item(.Rows.Count - 1, "campointerno") = IIf(IsDBNull(rstItensLote.Fields("campoInterno").Value), "", rstItensLote.Fields("campoInterno").Value)
                    .Item(.Rows.Count - 1, "campozpl") = IIf(IsDBNull(rstItensLote.Fields("campoZPL").Value), "", rstItensLote.Fields("campoZPL").Value)
                    .Item(.Rows.Count - 1, "expressao") = IIf(IsDBNull(rstItensLote.Fields("expressao").Value), "", rstItensLote.Fields("expressao").Value)
                    .Item(.Rows.Count - 1, "Campo") = IIf(IsDBNull(rstItensLote.Fields("Campo").Value), "", rstItensLote.Fields("Campo").Value)
                    ' campoTipo is compared case-sensitively. Types other than these four leave
                    ' column 3 without a typed style. Int32, DateTime and double rows each get a
                    ' style of their own, so each keeps its own format.
                    If campoformatovar = "String" Then
                        Dim csa As C1.Win.C1FlexGrid.CellStyle
                        ' All String rows use the one style called "String", and it never receives
                        ' a Format from formato.
                        csa = .Styles.Add("String")
                        csa.DataType = Type.GetType("System.String")
                        .SetCellStyle(.Rows.Count - 1, 3, .Styles("String"))
                    ElseIf campoformatovar = "Int32" Then
                        Dim csb As C1.Win.C1FlexGrid.CellStyle
                        ' The row index is appended to the style name, so the Int32 row at index 4
                        ' uses a style named "Int324".
                        csb = .Styles.Add("Int32" & (.Rows.Count - 1))
                        csb.DataType = Type.GetType("System.Int32")
                        ' A Format is set only when formato is non-empty; otherwise the typed
                        ' style keeps the grid's default display.
                        If IIf(IsDBNull(rstItensLote.Fields("formato").Value), "", rstItensLote.Fields("formato").Value) <> "" Then
                            csb.Format = IIf(IsDBNull(rstItensLote.Fields("formato").Value), "", rstItensLote.Fields("formato").Value).ToString
                        End If
                        .SetCellStyle(.Rows.Count - 1, 3, csb)
                    ElseIf campoformatovar = "DateTime" Then
                        Dim csc As C1.Win.C1FlexGrid.CellStyle
                        csc = .Styles.Add("DateTime" & (.Rows.Count - 1))
                        csc.DataType = Type.GetType("System.DateTime")
                        If IIf(IsDBNull(rstItensLote.Fields("formato").Value), "", rstItensLote.Fields("formato").Value) <> "" Then
                            csc.Format = IIf(IsDBNull(rstItensLote.Fields("formato").Value), "", rstItensLote.Fields("formato").Value).ToString
                        End If
                        .SetCellStyle(.Rows.Count - 1, 3, csc)
                    ElseIf campoformatovar = "double" Then
                        Dim csd As C1.Win.C1FlexGrid.CellStyle
                        csd = .Styles.Add("double" & (.Rows.Count - 1))
                        csd.DataType = Type.GetType("System.Double")
                        If IIf(IsDBNull(rstItensLote.Fields("formato").Value), "", rstItensLote.Fields("formato").Value) <> "" Then
                            csd.Format = IIf(IsDBNull(rstItensLote.Fields("formato").Value), "", rstItensLote.Fields("formato").Value).ToString
                        End If
                        .SetCellStyle(.Rows.Count - 1, 3, csd)
                    End If
                    rstItensLote.MoveNext()
                End While
            End If
            rstItensLote.Close()
            rstItensLote = Nothing

            .EndUpdate()
        End With

        ' The connection comes from ConectarDB for this call only and is closed once both
        ' recordsets are closed.
        ConexaoLocal.Close()
        ConexaoLocal = Nothing
    End Sub


    Private Sub CbEtiqueta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbEtiqueta.SelectedIndexChanged
        ' While xLoad is set, changes made during loading do not reload the grid or the template.
        If Not xLoad Then
            SelecionaEtiqueta()
        End If
    End Sub

    Private Sub SelecionaEtiqueta()
        Dim vETQIDEtiqueta As Long
        ' A Valor of 0 or less, such as a placeholder item, hides the grid and returns without
        ' touching vIDEtiqueta or the ZPL buffers.
        vETQIDEtiqueta = CType(CbEtiqueta.SelectedItem, CaricaCombo).Valor
        If vETQIDEtiqueta <= 0 Then
            C1F2.Visible = False
            Exit Sub
        End If
        C1F2.Visible = True

        CarregaC1F2(vETQIDEtiqueta)
        ' This must run before xCodigoZPLBruto is rebuilt below, since that copy is taken from
        ' xyCodigoZPL.
        CarregaCodZPL(vETQIDEtiqueta)
        If Not xLoad Then
            ' Runs only when a real product is selected, at index above 0. It passes the Valor of
            ' both the product and the order combo, so CbOrdemProd needs a selected item here.
            If CbProduto.SelectedIndex > 0 Then CarregaDadosEtiqueta(CType(CbProduto.SelectedItem, CaricaCombo).Valor, CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)
        End If
        ' A new builder holding a copy of the text keeps xCodigoZPLBruto unchanged when
        ' CarregaCodZPL later clears xyCodigoZPL for another label.
        xCodigoZPLBruto = New System.Text.StringBuilder
        xCodigoZPLBruto.Append(xyCodigoZPL)
        vIDEtiqueta = vETQIDEtiqueta
    End Sub


    ''' <summary>
    ''' Resets the shared barcode state, loads the weight tags and the other tags of the label, then
    ''' analyses the last ^B command in xCodigoZPLBruto.
    ''' </summary>
    Private Sub IdentificarCamposNoCodigo(eptIdEtiquetas As Long)
        Dim strSQL As String
        Dim ConexaoLocal As ADODB.Connection
        Dim RsAux As ADODB.Recordset
        Dim x, y As Integer
        ConexaoLocal = ConectarDB()
        RsAux = New ADODB.Recordset

        'Identifica campos verfiicando o que esta entre ^FD e ^FS ou apenas considera o campo diretamente se nao tiver FD

        'Busca tags do peso primeiro para calcular o peso do pallet durante o processo seguinte
        arrayCamposZPLPeso = New ArrayList
        arrayCamposZPL = New ArrayList
        arrayCamposZPLAntesDoPeso = New ArrayList
        ' When the template has no ^B, the method ends with all of these left at these empty or
        ' zero values.
        cntIdentificaPesoNoCodigo = 0
        pesoNoCodigodeBarras = ""
        posCampoPesoNoCodigo = 0
        strCodBarrasLimpa = ""
        strCodBarrasSemTags = ""
        qtdCaracteresFixos = 0

        ' Rows with origem 'balanca' are the weight tags. Under SQL's NULL rules, a row whose
        ' origem is NULL matches neither this query nor the <> query below.
        strSQL = "SELECT campozpl from etiquetasmov where idEtiquetas = " & Str(eptIdEtiquetas) & " AND origem = 'balanca'"

        RsAux.Open(strSQL, ConexaoLocal, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If RsAux.RecordCount > 0 Then
            Do While RsAux.EOF = False
                arrayCamposZPLPeso.Add(IIf(IsDBNull(RsAux.Fields("campozpl").Value), "", RsAux.Fields("campozpl").Value))
                RsAux.MoveNext()
            Loop
        End If
        RsAux.Close()
        RsAux = Nothing


        'Agora busca os outras tags
        RsAux = New ADODB.Recordset

        strSQL = "SELECT campozpl from etiquetasmov where idEtiquetas = " & Str(eptIdEtiquetas) & " AND origem <> 'balanca'"

        RsAux.Open(strSQL, ConexaoLocal, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If RsAux.RecordCount > 0 Then
            Do While RsAux.EOF = False
                arrayCamposZPL.Add(IIf(IsDBNull(RsAux.Fields("campozpl").Value), "", RsAux.Fields("campozpl").Value))
                RsAux.MoveNext()
            Loop
        End If
        RsAux.Close()
        RsAux = Nothing

        'Agora tentar identificar que piores e os zeros e tbm as Tags sem contar que existe a fixa, as variaveis e os filtros zerar
        If xCodigoZPLBruto.ToString.Contains("^B") Then
            Dim posBarrasZPL As Integer
            posBarrasZPL = xCodigoZPLBruto.ToString.LastIndexOf("^B")
            ' Takes everything from the last ^B to the end of the template, so only the final
            ' barcode command is examined.
            strCodBarrasLimpa = xCodigoZPLBruto.ToString.Substring(posBarrasZPL, xCodigoZPLBruto.ToString.Length - posBarrasZPL)
            Dim posFD, posFS As Integer
            posFD = strCodBarrasLimpa.IndexOf("^FD")
            posFS = strCodBarrasLimpa.IndexOf("^FS")
            ' Mid is 1-based and IndexOf is 0-based, so for "^BCN^FD123^FS" (posFD 4, posFS 10)
            ' this yields "N^FD123". That is one character before ^FD, without ^FS. The segment
            ' needs a ^FD, or Mid gets a start of 0.
            strCodBarrasLimpa = Mid(strCodBarrasLimpa, posFD, posFS - posFD + 1)

            Dim strCodBarrasApenasZeros, strImagemNumero As String
            strCodBarrasApenasZeros = ""
            strImagemNumero = ""

            'Primeiro Identifica a Tag do Peso se existir no codigo de barras
            For x = 0 To arrayCamposZPLPeso.Count - 1
                'Se conter a TAG de peso 
                If strCodBarrasLimpa.Contains(arrayCamposZPLPeso.Item(x)) Then
                    'Salva o comando para depois
                    pesoNoCodigodeBarras = arrayCamposZPLPeso.Item(x)
                    ' When several weight tags occur, the one later in arrayCamposZPLPeso sets the
                    ' position. With none found the position stays 0.
                    posCampoPesoNoCodigo = strCodBarrasLimpa.IndexOf(pesoNoCodigodeBarras)
                End If
            Next

            'Remove tudo a partir do peso
            strCodBarrasApenasZeros = strCodBarrasLimpa.Substring(0, posCampoPesoNoCodigo)

            'Itiera por toas as outras tags possiveis antes do codigo do peso para poder remover todas as tags com certeza
            For x = 0 To arrayCamposZPL.Count - 1
                'Se conter a TAG
                If strCodBarrasApenasZeros.Contains(arrayCamposZPL.Item(x)) Then
                    ' Tags are recorded in arrayCamposZPL order, not in their order within the
                    ' barcode. Replacing them with the empty strImagemNumero deletes them.
                    arrayCamposZPLAntesDoPeso.Add(arrayCamposZPL.Item(x))
                    strCodBarrasApenasZeros = strCodBarrasApenasZeros.Replace(arrayCamposZPL.Item(x), strImagemNumero)
                End If
            Next

            ' The ^FD marker is removed here because its letters would otherwise be counted by the
            ' non-numeric scan below.
            strCodBarrasApenasZeros = strCodBarrasApenasZeros.Replace("^FD", "")

            'Agora tentar identificar todos os caracteres não numéricos
            Dim campoNaoNumerico As String
            campoNaoNumerico = ""
            ' Each character that IsNumeric rejects is collected, duplicates included.
            For y = 1 To strCodBarrasApenasZeros.Length
                If Not IsNumeric(Mid(strCodBarrasApenasZeros, y, 1)) Then
                    campoNaoNumerico = campoNaoNumerico & Mid(strCodBarrasApenasZeros, y, 1)
                End If
            Next

            ' Agora vamos remover todos os caracteres encontrados que nao sao numeros
            For i = 1 To campoNaoNumerico.Length
                ' Every occurrence of each collected character is removed, so only digits remain.
                ' For example, "N0012" becomes "0012".
                strCodBarrasApenasZeros = strCodBarrasApenasZeros.Replace(Mid(campoNaoNumerico, i, 1), "")
            Next

            ' Continuing that example, 4 fixed digits precede the weight in the barcode.
            qtdCaracteresFixos = strCodBarrasApenasZeros.Length
        End If
    End Sub

    Private Sub CarregaCodZPL(eptIdEtiquetas As Long)
        Dim ConexaoLocal As ADODB.Connection
        Dim RsAux As ADODB.Recordset
        Dim strSQL, vrTextArquivoZPL As String
        Dim intI As Integer

        ConexaoLocal = ConectarDB()
        RsAux = New ADODB.Recordset

        ' A missing label row leaves both the template text and xyNomeFile empty.
        strSQL = "SELECT CodZPL,LocalArquivo from etiquetas where idEtiquetas = " & Str(eptIdEtiquetas)

        RsAux.Open(strSQL, ConexaoLocal, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If RsAux.RecordCount > 0 Then
            vrTextArquivoZPL = IIf(IsDBNull(RsAux.Fields("CodZPL").Value), "", RsAux.Fields("CodZPL").Value)
            xyNomeFile = IIf(IsDBNull(RsAux.Fields("LocalArquivo").Value), "", RsAux.Fields("LocalArquivo").Value)
        Else
            xyNomeFile = ""
            vrTextArquivoZPL = ""
        End If
        RsAux.Close()
        RsAux = Nothing

        ' The shared builder is cleared and refilled in place rather than replaced, so holders of
        ' the same StringBuilder see the new text.
        xyCodigoZPL.Clear()
        Try
            If vIsConvertZPL = 1 Then
                ' When vIsConvertZPL is 1, the stored text is converted by
                ' Conversor.BinaryToArray. Each byte becomes the character with that code (0 to
                ' 255) through ChrW.
                Dim bytesArquivoZPL() As Byte = Conversor.BinaryToArray(vrTextArquivoZPL)
                For intI = 0 To bytesArquivoZPL.Length - 1
                    xyCodigoZPL.Append(ChrW(bytesArquivoZPL(intI)))
                Next
            Else
                xyCodigoZPL.Append(vrTextArquivoZPL)
            End If

        Catch ex As Exception
            ' On a conversion error the message is shown in LblError. xyCodigoZPL keeps whatever
            ' was appended before the failure.
            LblError.Text = ex.Message
        End Try
        ConexaoLocal.Close()
        ConexaoLocal = Nothing
    End Sub

    Private Sub CarregaProdutos()
        Dim ConexaoLocal As ADODB.Connection
        Dim SQL As String
        Dim ItensCombo As New ArrayList

        ConexaoLocal = ConectarDB()

        ' Index 0 is a placeholder with Valor 0, which the other handlers skip by testing
        ' SelectedIndex > 0.
        ItensCombo.Add(New CaricaCombo(0, "SELECIONAR PRODUTO"))

        Dim rstItensLote = New ADODB.Recordset

        ' Rows are ordered by descricao, while the shown text uses descricao3, so the display
        ' order may not follow the visible text.
        SQL = "select idProduto,Descricao3, CodigoERP from Produtos order by descricao"
        rstItensLote.Open(SQL, ConexaoLocal, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If rstItensLote.RecordCount > 0 Then
            Do While rstItensLote.EOF = False
                ' A NULL idproduto becomes 0. A NULL descricao3 yields an empty text; otherwise
                ' the text is "CodigoERP - descricao3".
                ItensCombo.Add(New CaricaCombo(IIf(IsDBNull(rstItensLote.Fields("idproduto").Value), 0, rstItensLote.Fields("idproduto").Value), IIf(IsDBNull(rstItensLote.Fields("descricao3").Value), "", rstItensLote.Fields("CodigoERP").Value & " - " & rstItensLote.Fields("descricao3").Value)))
                rstItensLote.MoveNext()
            Loop
        End If
        rstItensLote.Close()
        rstItensLote = Nothing

        ConexaoLocal.Close()
        ConexaoLocal = Nothing

        With CbProduto
            ' Both member names must be properties of CaricaCombo. They are set before DataSource
            ' so the binding uses them.
            .DisplayMember = "Descrizione"
            .ValueMember = "Valor"
            .DataSource = ItensCombo
        End With
    End Sub

    Private Sub CbOrdemProd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbOrdemProd.SelectedIndexChanged
        Dim vResposta As Integer

        If CbOrdemProd.SelectedIndex > 0 Then
            Dim myStr As String()
            Dim vLinha As String
            ' The order text is split on "|". For "A|B|L:7|P:9" the message shows "A", "Data: B",
            ' "Lote: 7" and "Produto: 9 | " on successive lines.
            myStr = Split(CbOrdemProd.Text, "|")
            vLinha = ""
            Dim i As Integer
            For i = 0 To myStr.Length - 1
                If i = 1 Then
                    vLinha = vLinha & "Data: " & myStr(i) & vbNewLine
                ElseIf i = 2 Then
                    vLinha = vLinha & myStr(i).Replace("L:", "Lote: ") & vbNewLine
                ElseIf i = 3 Then
                    vLinha = vLinha & myStr(i).Replace("P:", "Produto: ") & " | "
                Else
                    vLinha = vLinha & myStr(i) & vbNewLine
                End If
            Next
            ' In manual mode (vProducaoAuto 0) the operator must confirm. Otherwise the choice is
            ' accepted as if Yes was pressed.
            If vProducaoAuto = 0 Then
                vResposta = MsgBox("Tem certeza? O.P. Selecionada é: " & vbNewLine & vbNewLine & vLinha, vbCritical + vbYesNo)
            Else
                vResposta = vbYes
            End If

            If vResposta = vbYes Then
                BtStart.Enabled = True

                LblPalletRG.Visible = True

                LblProd.Visible = True
            Else
                BtStart.Enabled = False

                LblPalletRG.Visible = False
                LblProdPallet.Visible = False
                LblProdOP.Visible = False

                LblProd.Visible = False
                ' On No the method leaves before xIdOrdemProd is updated, so the previously stored
                ' order id is kept, although the combo shows the new one.
                Exit Sub
            End If
        Else
            ' Index 0 resets the controls but still falls through. xIdOrdemProd then takes the
            ' placeholder's Valor and SelecionaOrdem runs with it.
            BtStart.Enabled = False

            LblPalletRG.Visible = False
            LblProdPallet.Visible = False
            LblProdOP.Visible = False

            LblProd.Visible = False
        End If
        xIdOrdemProd = CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor
        If Not xLoad Then
            ' vRespostaBalnacaOK is cleared before each SelecionaOrdem call, so every newly chosen
            ' order starts without that flag set.
            vRespostaBalnacaOK = False
            SelecionaOrdem(xIdOrdemProd)
        End If
    End Sub

End Class
