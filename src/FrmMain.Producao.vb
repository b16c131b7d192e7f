' Runs one production cycle of a labeling line and prints its label. The cycle can first stop the
' run based on the order status in the database, and reject an item whose weight is outside
' xPesoMin and xPesoMax by printing a reject label. Otherwise it gets a serial from one of several
' generators, records the item through CarregaDados, and fills the label-field grid C1F2 row by
' row. The ZPL built from C1F2 is then routed to a network or named printer, and the send time is
' logged. Much of the state lives in form fields. ctrlProducao1 and ZPLTriggerEntradaCLP let later
' calls reprint a stored label instead of running the full cycle.
Option Strict Off
Option Explicit On

Imports System.IO.Ports
Imports C1.Win.C1FlexGrid
Imports ADODB
Imports LeituraBalanca

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Does nothing unless BtStart shows "Stop" and Ck01 is checked. With ctrlProducao1 False it
    ''' runs the full cycle; with it True it only resends the ZPL kept in ZPLTriggerEntradaCLP.
    ''' </summary>
    Private Sub Producao1()

        ' "00000" is the failure marker for every serial generator below. A generator result
        ' shorter than its expected length is reset to it, and the cycle then stops with an error
        ' label.
        Dim xSerial As String = "00000"
        Dim xDScodigo As String = ""

        Dim xt As TimeSpan
        Dim xt1 As DateTime
        ' Stays 0 unless CarregaDados runs, which means in apenasImpressao mode and in the
        ' stored-ZPL branch it reaches CriaZPLFromC1f2 and CarregaDadosParaMecalux as 0.
        Dim xIdProducao As Long
        Dim sFormato As String = ""
        Dim xValidade As Integer
        Dim xDadosAgrupar As String
        Dim xDadosAgrupar1 As String

        ' With the check off, the grids, labels and text boxes written below are not checked
        ' against their creating thread. The normal end of the method turns it back on; any Exit
        ' Sub leaves it off.
        Control.CheckForIllegalCrossThreadCalls = False

        ' When the button shows anything else, the whole body is skipped and only the reset steps
        ' at the end run.
        If BtStart.Text = "Stop" Then

            ' Leaves before the end of the method, so xTimeInicio and the cross-thread setting
            ' keep their current values.
            If Ck01.Checked = False Then

                Exit Sub

            End If

            ' False means a new item must be produced. True is set further down after a
            ' trigger-driven print, and then every call goes to the Else branch that reprints the
            ' stored label.
            If ctrlProducao1 = False Then

                ' The order status is read only in automatic production mode, once per item, over
                ' a connection opened and closed within this block.
                If vProducaoAuto = 1 Then
                    Dim cnn As ADODB.Connection
                    Dim RS As New ADODB.Recordset
                    Dim sSql As String

                    cnn = ConectarDB()
                    Dim vIdStatusOp As Integer
                    ' The order id comes from the Valor of the selected CbOrdemProd item converted
                    ' to Long, so only digits are concatenated into the query.
                    sSql = "select idStatusOp from OrdemProd where idOrdemProd = " & CLng(CType(CbOrdemProd.SelectedItem, CaricaCombo).Valor)
                    ' A keyset cursor makes RecordCount report the real row count. A forward-only
                    ' ADO cursor would report -1 and the check below would always treat the order
                    ' as missing.
                    RS.Open(sSql, cnn, ADODB.CursorTypeEnum.adOpenKeyset)

                    If RS.RecordCount > 0 Then

                        ' A null status and a missing order both become 0, so neither stops the
                        ' run.
                        vIdStatusOp = IIf(IsDBNull(RS("idStatusOP").Value), 0, RS("idStatusOP").Value)

                    Else
                        vIdStatusOp = 0

                    End If

                    RS.Close()
                    RS = Nothing
                    cnn.Close()
                    cnn = Nothing

                    ' Status 3 runs the Start button handler and the finish-order handler, then
                    ' leaves without weighing or printing.
                    If vIdStatusOp = 3 Then

                        BtStart_Click(Nothing, Nothing)
                        BtFinOP_Click(Nothing, Nothing)

                        Exit Sub

                    End If

                End If

                ' Any exception in the full cycle ends in the Catch below. Its message is shown in
                ' LblError and the item gets no label.
                Try

                    ' The weight gate applies only when weight control is on. When it is off,
                    ' every item goes straight to serial generation.
                    If vIsControlaPeso = 1 Then

                        ' With the serial bag port the reading is compared to the limits as is;
                        ' otherwise it is divided by 1000 first. For example, a reading of 2500 is
                        ' compared as 2.5.
                        If vIsPortaSerialBag = 1 Then

                            ' Each reject path follows the same steps: print a reject label with
                            ' the weight, optionally log a row in dgFIFOPeso, zero the reading,
                            ' pulse output 03, and leave before xProd is incremented.
                            If C1Peso.Value < xPesoMin Then
                                'Peso fora do padrao Start desabilitado


                                If vPrinterDireta = 1 Then
                                    ' The reject label is vZPLForaPeso with the @forapeso@
                                    ' placeholder replaced by the text and weight in N2 format.
                                    ' vPrinterDireta = 1 sends it over the network to vIpZebra1
                                    ' and vPortaZebra1; otherwise it goes to the printer named in
                                    ' vPrinterZebra1.
                                    EnviaZebra(vZPLForaPeso.Replace("@forapeso@", "Peso abaixo: " & Format(C1Peso.Value, "N2")), vIpZebra1, vPortaZebra1)
                                Else
                                    ImprimeZPL(vZPLForaPeso.Replace("@forapeso@", "Peso abaixo: " & Format(C1Peso.Value, "N2")), vPrinterZebra1)
                                End If
                                'enviar para grid peso fora do padrao
                                If vConferirPeso = True Then
                                    ' Both columns receive the same text, so the reject row has no
                                    ' numeric weight, unlike the accepted rows added later.
                                    dgFIFOPeso.Rows.Add("Peso Abaixo", "Peso Abaixo")
                                End If


                                ' The reading is cleared before leaving, so the next call compares
                                ' a fresh value and not this rejected one.
                                C1Peso.Value = 0

                                'RFID
                                If IsSinalImpressao = 1 Then
                                    'Saida03
                                    If BackSaida03.IsBusy = False Then BackSaida03.RunWorkerAsync()
                                End If

                                'Rejeito
                                Exit Sub
                            ElseIf C1Peso.Value > xPesoMax Then


                                ' Mirrors the below-minimum path with the "Peso acima" text.
                                If vPrinterDireta = 1 Then
                                    EnviaZebra(vZPLForaPeso.Replace("@forapeso@", "Peso acima: " & Format(C1Peso.Value, "N2")), vIpZebra1, vPortaZebra1)
                                Else
                                    ImprimeZPL(vZPLForaPeso.Replace("@forapeso@", "Peso acima: " & Format(C1Peso.Value, "N2")), vPrinterZebra1)
                                End If

                                'enviar para grid peso fora do padrao
                                If vConferirPeso = True Then
                                    dgFIFOPeso.Rows.Add("Peso Acima", "Peso Acima")
                                End If

                                C1Peso.Value = 0

                                'RFID
                                If IsSinalImpressao = 1 Then
                                    'Saida03
                                    If BackSaida03.IsBusy = False Then BackSaida03.RunWorkerAsync()
                                End If


                                'Rejeito
                                Exit Sub
                            End If
                        Else
                            ' Same reject logic as the serial-bag branch, on the reading divided
                            ' by 1000. For example, with xPesoMin 2.0, a reading of 1800 becomes
                            ' 1.8 and is rejected.
                            If (C1Peso.Value / 1000) < xPesoMin Then
                                'Peso fora do padrao Start desabilitado


                                If vPrinterDireta = 1 Then
                                    ' The printed weight is also the divided value. A reading of
                                    ' 1800 prints as 1.80 in the current culture's format.
                                    EnviaZebra(vZPLForaPeso.Replace("@forapeso@", "Peso abaixo: " & Format(C1Peso.Value / 1000, "N2")), vIpZebra1, vPortaZebra1)
                                Else
                                    ImprimeZPL(vZPLForaPeso.Replace("@forapeso@", "Peso abaixo: " & Format(C1Peso.Value / 1000, "N2")), vPrinterZebra1)
                                End If
                                'enviar para grid peso fora do padrao
                                If vConferirPeso = True Then
                                    dgFIFOPeso.Rows.Add("Peso Abaixo", "Peso Abaixo")
                                End If


                                C1Peso.Value = 0

                                'RFID
                                If IsSinalImpressao = 1 Then
                                    'Saida03
                                    If BackSaida03.IsBusy = False Then BackSaida03.RunWorkerAsync()
                                End If


                                'Rejeito
                                Exit Sub
                            ElseIf (C1Peso.Value / 1000) > xPesoMax Then


                                ' Above-maximum reject on the divided reading.
                                If vPrinterDireta = 1 Then
                                    EnviaZebra(vZPLForaPeso.Replace("@forapeso@", "Peso acima: " & Format(C1Peso.Value / 1000, "N2")), vIpZebra1, vPortaZebra1)
                                Else
                                    ImprimeZPL(vZPLForaPeso.Replace("@forapeso@", "Peso acima: " & Format(C1Peso.Value / 1000, "N2")), vPrinterZebra1)
                                End If

                                'enviar para grid peso fora do padrao
                                If vConferirPeso = True Then
                                    dgFIFOPeso.Rows.Add("Peso Acima", "Peso Acima")
                                End If

                                C1Peso.Value = 0

                                'RFID
                                If IsSinalImpressao = 1 Then
                                    'Saida03
                                    If BackSaida03.IsBusy = False Then BackSaida03.RunWorkerAsync()
                                End If


                                'Rejeito
                                Exit Sub
                            End If

                        End If

                    End If
                    ' Clears the last printed code before a new item is produced.
                    vCodiceImpresso = "" 'teste tempo
                    'Zero tempo antes de todas as trasacoes 07022024
                    If xxTrigger <> "Entrada CLP" And xxTrigger <> "Balanca Dados Fixos" Then xTimeInicio = Now
                    ' The production counter rises once the weight is accepted, including in
                    ' apenasImpressao mode. It is not rolled back if the serial request fails just
                    ' below.
                    xProd += 1
                    ' With apenasImpressao = True, no serial is requested and nothing is loaded.
                    ' xSerial stays "00000", xDScodigo stays empty, and xIdProducao stays 0 for the
                    ' rest of the label.
                    If apenasImpressao = False Then
                        ' The generator is chosen by configuration. vIsSelvoto picks
                        ' GetProgressivoGarritix2 or GetProgressivoGarritix by vIsTalvedex.
                        ' Otherwise vIsNewSerial picks a numeric or a 12-based generator, and if
                        ' it is off, GetProgressivo is used.
                        If vIsSelvoto = True Then
                            If vIsTalvedex = 1 Then
                                xSerial = GetProgressivoGarritix2(Now, 1, CType(CbProduto.SelectedItem, CaricaCombo).Valor)
                            Else
                                xSerial = GetProgressivoGarritix(Now, 1, CType(CbProduto.SelectedItem, CaricaCombo).Valor)
                            End If

                            ' Mid is 1-based, so characters 17 to 21 of a result of at least 23
                            ' characters become the short code. For example, with a result of 23
                            ' characters, xDScodigo is characters 17 through 21.
                            If xSerial.Length >= 23 Then

                                xDScodigo = Mid(xSerial, 17, 5)


                            Else

                                xSerial = "00000"

                            End If

                        Else

                            If vIsNewSerial = 1 Then

                                If vSerialNumerico = 1 Then

                                    ' The numeric generator's result is used whole, as both the
                                    ' serial and the short code. Convert.ToInt32 throws on a
                                    ' non-numeric xxTag, which ends in the Catch.
                                    xSerial = GetProgressivo09(vIdLinhaProd, Convert.ToInt32(xxTag))
                                    xDScodigo = xSerial

                                Else

                                    ' The serial is built from the current time and the line id.
                                    xSerial = GetProgressivo12(Now, vIdLinhaProd)

                                    ' From 13 characters on, the short code is everything from
                                    ' character 9 to the end. A 13-character serial gives a
                                    ' 5-character code.
                                    If xSerial.Length >= 13 Then

                                        xDScodigo = Mid(xSerial, 9)

                                    Else

                                        xSerial = "00000"

                                    End If
                                End If

                            Else

                                ' Legacy generator: a result of at least 19 characters gives
                                ' characters 13 to 19 as a 7-character code.
                                xSerial = GetProgressivo(Now, 1)

                                If xSerial.Length >= 19 Then

                                    xDScodigo = Mid(xSerial, 13, 7)

                                Else

                                    xSerial = "00000"

                                End If

                            End If

                        End If

                        ' Any generator failure lands here: an error label is printed and the
                        ' cycle ends. Nothing is stored, no label template is filled and the
                        ' report is not refreshed.
                        If xSerial = "00000" Then

                            If vPrinterDireta = 1 Then
                                EnviaZebra(vZPLForaPeso.Replace("@forapeso@", "ERRO DE COMUNICACAO COM SERVIDOR"), vIpZebra1, vPortaZebra1)
                            Else
                                ImprimeZPL(vZPLForaPeso.Replace("@forapeso@", "ERRO DE COMUNICACAO COM SERVIDOR"), vPrinterZebra1)
                            End If

                            Exit Sub

                        End If

                        ' The serial is remembered as the last printed one before the item is
                        ' stored.
                        xUltimoRGImpresso = xSerial

                        ' CarregaDados gets the weight in the same unit the limit check used: the
                        ' raw reading with the serial bag, or the reading divided by 1000
                        ' otherwise. The fourth argument is 0 when vIsConfereRG = 1 and 1
                        ' otherwise. The returned xIdProducao feeds the ZPL and the Mecalux data.
                        If vIsPortaSerialBag = 1 Then

                            ' CarregaDados gets the serial, the label name, the selected order and
                            ' the product. Its return value identifies the stored item for the ZPL
                            ' and for Mecalux.
                            If vIsConfereRG = 1 Then
                                xIdProducao = CarregaDados(xSerial, 0, CbEtiqueta.Text, 0, 1, xIdOrdemProdSel, C1Peso.Value, "", CType(CbProduto.SelectedItem, CaricaCombo).Valor)
                            Else
                                xIdProducao = CarregaDados(xSerial, 0, CbEtiqueta.Text, 1, 1, xIdOrdemProdSel, C1Peso.Value, "", CType(CbProduto.SelectedItem, CaricaCombo).Valor)
                            End If

                            ' The serial-bag inputs are cleared only in this branch, after the
                            ' item is stored.
                            TxtSerialBag.Text = ""
                            TextBox3.Text = ""
                        Else
                            If vIsConfereRG = 1 Then
                                xIdProducao = CarregaDados(xSerial, 0, CbEtiqueta.Text, 0, 1, xIdOrdemProdSel, C1Peso.Value / 1000, "", CType(CbProduto.SelectedItem, CaricaCombo).Valor)
                            Else
                                xIdProducao = CarregaDados(xSerial, 0, CbEtiqueta.Text, 1, 1, xIdOrdemProdSel, C1Peso.Value / 1000, "", CType(CbProduto.SelectedItem, CaricaCombo).Valor)
                            End If

                        End If
                    Else
                        ' In print-only mode the last printed serial is set to the unchanged
                        ' "00000".
                        xUltimoRGImpresso = xSerial
                    End If

                    If vConferirPeso = True Then
                        ' The raw reading is logged in both the serial-bag and divided modes. The
                        ' text shows at least four digits with a group separator, so 2500 shows as
                        ' "2,500 kg" in a culture that uses a comma, and the second column keeps
                        ' the number.
                        dgFIFOPeso.Rows.Add(Format(C1Peso.Value, "0,000") & " kg", C1Peso.Value)
                    End If

                    ' The accepted reading is cleared so the next item must bring its own weight.
                    ' Balance fields on the label use xxUltimoPeso instead.
                    C1Peso.Value = 0

                    'CriarZPL
                    Dim xValDias As Integer = 0
                    ' sFormato_Validade, xValDias and the two fields declared at the top that are
                    ' never assigned take no part in the label.
                    Dim sFormato_Validade As String = ""
                    Dim xSerialZPL As String = ""
                    ' nParcialVal walks the C1F2 rows; row 0 is the header and is skipped.
                    Dim nParcialVal As Integer

                    ' Reset for each label, so only rows of the current template with campointerno
                    ' digitoEan13 turn it on.
                    GerarDigitoEan13 = False

                    ' Each C1F2 row is one label field. Origem selects the source, campointerno
                    ' the value, and the result goes to "dados", with the raw value in
                    ' "valororig". Rows are filled top to bottom, so a combinado row sees this
                    ' cycle's valororig only for rows above it.
                    For nParcialVal = 1 To C1F2.Rows.Count - 1

                        ' The row's format string is shared by the date, validity, balance and
                        ' combined cases. An empty value means a default format.
                        sFormato = C1F2(nParcialVal, "formato")
                        '----------------producao
                        If (C1F2(nParcialVal, "origem") = "producao") Then

                            If (C1F2(nParcialVal, "campointerno") = "rgproduto") Then
                                ' Only "dados" is written here. The row's valororig keeps whatever
                                ' it held before, which matters if a SUM or SUB names this field.
                                C1F2(nParcialVal, "dados") = xSerial

                            ElseIf (C1F2(nParcialVal, "campointerno") = "diaano") Then
                                ' Day of year from GetDiasNoAno, padded to three digits. For
                                ' example, day 5 shows as "005".
                                C1F2(nParcialVal, "dados") = Format(GetDiasNoAno(Now, "d"), "000")
                                C1F2(nParcialVal, "valororig") = GetDiasNoAno(Now, "d")

                            ElseIf (C1F2(nParcialVal, "campointerno") = "serial") Then
                                ' xDScodigo is empty here when apenasImpressao is True.
                                C1F2(nParcialVal, "dados") = xDScodigo
                                C1F2(nParcialVal, "valororig") = xDScodigo

                            ElseIf (C1F2(nParcialVal, "campointerno") = "oputente") Then
                                ' The user, order number, lot and leader values come from form
                                ' fields and are copied unchanged into both columns.
                                C1F2(nParcialVal, "dados") = xxxUtente
                                C1F2(nParcialVal, "valororig") = xxxUtente

                            ElseIf (C1F2(nParcialVal, "campointerno") = "opnumeroop") Then
                                C1F2(nParcialVal, "dados") = xxxNumeroOP
                                C1F2(nParcialVal, "valororig") = xxxNumeroOP

                            ElseIf (C1F2(nParcialVal, "campointerno") = "oplote") Then
                                C1F2(nParcialVal, "dados") = xxxLote
                                C1F2(nParcialVal, "valororig") = xxxLote

                            ElseIf (C1F2(nParcialVal, "campointerno") = "liderprod") Then
                                C1F2(nParcialVal, "dados") = xxxLiderProd
                                C1F2(nParcialVal, "valororig") = xxxLiderProd

                            ElseIf (C1F2(nParcialVal, "campointerno") = "datahora") Then
                                If sFormato = "" Then
                                    ' With no format the date uses the short-date pattern "d". The
                                    ' raw value keeps the full current time.
                                    C1F2(nParcialVal, "dados") = Format(Now, "d")
                                Else
                                    C1F2(nParcialVal, "dados") = Format(Now, sFormato)
                                End If
                                C1F2(nParcialVal, "valororig") = Now

                            ElseIf (C1F2(nParcialVal, "campointerno") = "serialsscc") Then

                                ' The SSCC is built from the short code of this item.
                                xSerialZPL = xDScodigo

                                ' Supondo que strNumber seja a string que você deseja extrair os últimos 7 caracteres
                                Dim ultimoNumero As Long
                                ' The last 7 characters of the short code become a number. For
                                ' example, "1234567890" gives "4567890". A shorter code is
                                ' converted whole, and an empty or non-numeric code throws, which
                                ' ends in the Catch.
                                Dim ultimoSerialint As String
                                Dim xSerialFinal As String

                                ' Verificar se a string tem pelo menos 7 caracteres
                                If xSerialZPL.Length >= 7 Then
                                    ' Extrair os últimos 7 caracteres
                                    ultimoSerialint = Mid(xSerialZPL, xSerialZPL.Length - 6)

                                    ' Converter a substring para inteiro
                                    ultimoNumero = Convert.ToInt32(ultimoSerialint)
                                Else
                                    ' Se a string tiver menos de 7 caracteres, convertê-la para inteiro diretamente
                                    ultimoNumero = Convert.ToInt32(xSerialZPL)

                                End If

                                ' For 8 or more characters, the character just before the last
                                ' seven comes first, then xPrefixoGS1, then the number padded to 7
                                ' digits. With "1234567890" that is "4" & prefix & "4567890". A
                                ' 7-character code gets "0" as its first character instead.
                                If xSerialZPL.Length >= 8 Then

                                    xSerialFinal = Mid(xSerialZPL, xSerialZPL.Length - 6, 1) & xPrefixoGS1 & Format(ultimoNumero, "0000000")

                                Else
                                    'caso serial seja de 7 digitos
                                    xSerialFinal = "0" & xPrefixoGS1 & Format(ultimoNumero, "0000000")
                                End If


                                ' The digit returned by GetDigitoVerificadorGS1 for the built text
                                ' is appended, and the result goes to both columns.
                                xSerialFinal = xSerialFinal & GetDigitoVerificadorGS1(xSerialFinal)

                                C1F2(nParcialVal, "valororig") = xSerialFinal
                                C1F2(nParcialVal, "dados") = xSerialFinal

                            ElseIf (C1F2(nParcialVal, "campointerno") = "digitoEan13") Then

                                ' This row only raises the flag; its own cells are not written.
                                GerarDigitoEan13 = True
                            End If


                        ElseIf (C1F2(nParcialVal, "origem") = "dataatual") Then

                            ' Same formatting as the production datahora field.
                            If sFormato = "" Then
                                C1F2(nParcialVal, "dados") = Format(Now, "d")
                            Else
                                C1F2(nParcialVal, "dados") = Format(Now, sFormato)
                            End If
                            C1F2(nParcialVal, "valororig") = Now


                            '----------------produtos
                        ElseIf (C1F2(nParcialVal, "origem") = "produtos") Then

                            ' Validity is the current time plus the row's validade value in the
                            ' unit named by vTipoValidade. A unit other than horas, dias, meses or
                            ' anos leaves dados as it was.
                            If C1F2(nParcialVal, "campointerno") = "validade" Then

                                ' Option Strict Off lets the cell convert straight to Integer. A
                                ' non-numeric value throws and ends in the Catch.
                                xValidade = C1F2(nParcialVal, "validade")

                                If sFormato = "" Then
                                    If vTipoValidade = "horas" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddHours(xValidade), "d")
                                    ElseIf vTipoValidade = "dias" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddDays(xValidade), "d")
                                    ElseIf vTipoValidade = "meses" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddMonths(xValidade), "d")
                                    ElseIf vTipoValidade = "anos" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddYears(xValidade), "d")
                                    End If
                                Else
                                    If vTipoValidade = "horas" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddHours(xValidade), sFormato)
                                    ElseIf vTipoValidade = "dias" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddDays(xValidade), sFormato)
                                    ElseIf vTipoValidade = "meses" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddMonths(xValidade), sFormato)
                                    ElseIf vTipoValidade = "anos" Then
                                        C1F2(nParcialVal, "dados") = Format(Now.AddYears(xValidade), sFormato)
                                    End If
                                End If
                                C1F2(nParcialVal, "valororig") = Now.AddDays(xValidade)
                            End If
                            '----------------balanca
                        ElseIf (C1F2(nParcialVal, "origem") = "balanca") Then
                            ' Balance fields use xxUltimoPeso, because C1Peso was already zeroed.
                            ' With vTipoPeso "Gramas", a weight of 1.25 prints as "1250" in
                            ' general format; otherwise it prints as "1.25".
                            If (C1F2(nParcialVal, "campointerno") = "pesoformatado") Then

                                C1F2(nParcialVal, "valororig") = xxUltimoPeso

                                If vTipoPeso = "Gramas" Then
                                    C1F2(nParcialVal, "dados") = Format(xxUltimoPeso * 1000, "G")
                                Else
                                    C1F2(nParcialVal, "dados") = Format(xxUltimoPeso, "G")

                                End If

                            Else
                                ' Other balance fields keep the raw weight in valororig and format
                                ' it by sFormato.
                                C1F2(nParcialVal, "valororig") = xxUltimoPeso

                                ' No format gives N2, with two decimals and the culture's
                                ' separators.
                                If sFormato = "" Then

                                    C1F2(nParcialVal, "dados") = Format(xxUltimoPeso, "N2")

                                Else

                                    ' x0 to x6 multiply by 10 to the power of the digit and print
                                    ' at least six digits, zero-padded and rounded. For example,
                                    ' 1.234 with x3 gives "001234". A value over six digits prints
                                    ' all its digits.
                                    If sFormato = "x0" Then

                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso, "000000")

                                    ElseIf sFormato = "x1" Then

                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso * 10, "000000")


                                    ElseIf sFormato = "x2" Then

                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso * 100, "000000")

                                    ElseIf sFormato = "x3" Then

                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso * 1000, "000000")

                                    ElseIf sFormato = "x4" Then

                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso * 10000, "000000")


                                    ElseIf sFormato = "x5" Then
                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso * 100000, "000000")

                                    ElseIf sFormato = "x6" Then
                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso * 1000000, "000000")
                                    Else

                                        ' Any other text is used as a .NET format string as given.
                                        C1F2(nParcialVal, "dados") = Format(xxUltimoPeso, sFormato)

                                    End If
                                End If
                            End If
                            '----------------combinado
                        ElseIf (C1F2(nParcialVal, "origem") = "combinado") Then
                            ' A combinado row with an empty expression keeps its previous dados.
                            If Not (C1F2(nParcialVal, "expressao") = "") Then

                                xDadosAgrupar = C1F2(nParcialVal, "expressao")
                                'trocando as variaveis por valores
                                xDadosAgrupar = xDadosAgrupar.Replace("{J}", Format(GetDiasNoAno(Now, "d"), "000"))
                                xDadosAgrupar = xDadosAgrupar.Replace("{YY}", Format(Now, "yy"))
                                xDadosAgrupar = xDadosAgrupar.Replace("{L}", Format(vIdLinhaProd, "0"))

                                ' Each short-code token is replaced by xDScodigo passed through
                                ' Format with the six-, five- or four-zero pattern.
                                xDadosAgrupar = xDadosAgrupar.Replace("{S6}", Format(xDScodigo, "000000"))
                                xDadosAgrupar = xDadosAgrupar.Replace("{S5}", Format(xDScodigo, "00000"))
                                xDadosAgrupar = xDadosAgrupar.Replace("{S4}", Format(xDScodigo, "0000"))

                                'somar criterios de outros campos ex: SUM_campointerno1;campointerno2
                                If xDadosAgrupar.Contains("{SUM_") Then
                                    ' A SUM expression replaces the whole dados with the total.
                                    ' Any other text in the expression is not printed.
                                    Dim xSumN As Double = 0
                                    Dim xCampos1() As String
                                    Dim i As Integer
                                    Dim xLinha As Integer
                                    ' The field list is the text GetEntrePalavras returns between
                                    ' "{SUM_" and "}".
                                    xDadosAgrupar1 = GetEntrePalavras(xDadosAgrupar, "{SUM_", "}")
                                    ' The list is split only when it contains a semicolon. A
                                    ' single name without one leaves the total at 0.
                                    If xDadosAgrupar1.Contains(";") Then
                                        xCampos1 = Split(xDadosAgrupar1, ";")
                                        For i = 0 To xCampos1.Length - 1
                                            For xLinha = 1 To C1F2.Rows.Count - 1
                                                ' Each name adds the valororig of the first row
                                                ' whose campointerno matches it. A name with no
                                                ' match adds nothing, and a duplicated name is added
                                                ' twice.
                                                If C1F2(xLinha, "campointerno") = xCampos1(i) Then
                                                    xSumN = xSumN + C1F2(xLinha, "valororig")
                                                    Exit For
                                                End If
                                            Next
                                        Next
                                    End If

                                    ' The total gets the same N2 and x0 to x6 formatting as the
                                    ' balance fields. For example, 1.5 + 0.25 with x2 gives
                                    ' "000175".
                                    If sFormato = "" Then
                                        C1F2(nParcialVal, "dados") = Format(xSumN, "N2")
                                    Else
                                        If sFormato = "x0" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN, "000000")
                                        ElseIf sFormato = "x1" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN * 10, "000000")
                                        ElseIf sFormato = "x2" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN * 100, "000000")
                                        ElseIf sFormato = "x3" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN * 1000, "000000")
                                        ElseIf sFormato = "x4" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN * 10000, "000000")
                                        ElseIf sFormato = "x5" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN * 100000, "000000")
                                        ElseIf sFormato = "x6" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN * 1000000, "000000")
                                        Else
                                            C1F2(nParcialVal, "dados") = Format(xSumN, sFormato)
                                        End If
                                    End If

                                    'subtrair criterios de outros outros campos ex: SUB_campointerno1;campointerno2
                                ElseIf xDadosAgrupar.Contains("{SUB_") Then
                                    ' SUB prints the first named field's valororig minus the
                                    ' second's, with the same formatting.
                                    Dim xSumN1 As Double = 0
                                    Dim xSumN2 As Double = 0
                                    Dim xCampos1() As String
                                    Dim xLinha As Integer
                                    xDadosAgrupar1 = GetEntrePalavras(xDadosAgrupar, "{SUB_", "}")

                                    If xDadosAgrupar1.Contains(";") Then

                                        xCampos1 = Split(xDadosAgrupar1, ";")

                                        ' Names after the second are ignored. With fewer than two
                                        ' names, or a missing match, the missing term stays 0.
                                        If xCampos1.Length >= 2 Then
                                            For xLinha = 1 To C1F2.Rows.Count - 1
                                                If C1F2(xLinha, "campointerno") = xCampos1(0) Then
                                                    xSumN1 = C1F2(xLinha, "valororig")
                                                    Exit For
                                                End If
                                            Next
                                            For xLinha = 1 To C1F2.Rows.Count - 1
                                                If C1F2(xLinha, "campointerno") = xCampos1(1) Then
                                                    xSumN2 = C1F2(xLinha, "valororig")
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If


                                    ' For example, 10.5 minus 0.5 with no format prints 10.00 in
                                    ' the current culture's format.
                                    If sFormato = "" Then
                                        C1F2(nParcialVal, "dados") = Format(xSumN1 - xSumN2, "N2")
                                    Else
                                        If sFormato = "x0" Then
                                            C1F2(nParcialVal, "dados") = Format(xSumN1 - xSumN2, "000000")
                                        ElseIf sFormato = "x1" Then
                                            C1F2(nParcialVal, "dados") = Format((xSumN1 - xSumN2) * 10, "000000")
                                        ElseIf sFormato = "x2" Then
                                            C1F2(nParcialVal, "dados") = Format((xSumN1 - xSumN2) * 100, "000000")
                                        ElseIf sFormato = "x3" Then
                                            C1F2(nParcialVal, "dados") = Format((xSumN1 - xSumN2) * 1000, "000000")
                                        ElseIf sFormato = "x4" Then
                                            C1F2(nParcialVal, "dados") = Format((xSumN1 - xSumN2) * 10000, "000000")
                                        ElseIf sFormato = "x5" Then
                                            C1F2(nParcialVal, "dados") = Format((xSumN1 - xSumN2) * 100000, "000000")
                                        ElseIf sFormato = "x6" Then
                                            C1F2(nParcialVal, "dados") = Format((xSumN1 - xSumN2) * 1000000, "000000")
                                        Else
                                            C1F2(nParcialVal, "dados") = Format(xSumN1 - xSumN2, sFormato)
                                        End If
                                    End If


                                Else

                                    ' Without SUM or SUB, the expression after token replacement
                                    ' becomes the field text.
                                    C1F2(nParcialVal, "dados") = xDadosAgrupar

                                End If
                            End If
                        End If

                    Next

                    ' The label is built from the filled C1F2 rows with this item's id. The send
                    ' steps below read the result from xyCodigoZPLNew.
                    CriaZPLFromC1f2(xIdProducao)

                    ' Ck01 is checked again here, since the label is sent only while it is still
                    ' checked.
                    If Ck01.Checked Then

                        If vIsPrinterManual = 1 Then

                            ' Manual printer routing: "_IP" sends over the network to the manual
                            ' address and port, "_NOPRINT" sends nothing, and any other value is a
                            ' printer name for ImprimeZPL. Both sending cases are skipped when
                            ' vPrinterSoloPallet is not 0.
                            If vPrinterManual = "_IP" Then

                                If vPrinterSoloPallet = 0 Then

                                    EnviaZebra(xyCodigoZPLNew.ToString, vPrinterManualIP, vPrinterManualPorta)

                                End If

                            Else

                                If vPrinterManual = "_NOPRINT" Then

                                Else

                                    If vPrinterSoloPallet = 0 Then ImprimeZPL(xyCodigoZPLNew.ToString, vPrinterManual)


                                End If


                            End If

                        Else

                            ' Without a manual printer, vPrinterDireta picks the network printer
                            ' vIpZebra1 and vPortaZebra1 or the named printer vPrinterZebra1.
                            If vPrinterDireta = 1 Then
                                EnviaZebra(xyCodigoZPLNew.ToString, vIpZebra1, vPortaZebra1)

                            Else
                                ImprimeZPL(xyCodigoZPLNew.ToString, vPrinterZebra1)

                            End If

                        End If

                        ' The Mecalux data is loaded only for items that were stored, because
                        ' print-only mode has no xIdProducao.
                        If vIsCriarEtiquetaMecalux = 1 Then

                            If apenasImpressao = False Then

                                CarregaDadosParaMecalux(xIdProducao, 1, "BIN")

                            End If

                        End If

                        ' For the CLP and fixed-data balance triggers, the built ZPL is kept and
                        ' ctrlProducao1 is set. Every later call then reprints this same label
                        ' without a new serial. Nothing in this method sets the flag back to
                        ' False.
                        If (xxTrigger = "Entrada CLP" Or xxTrigger = "Balanca Dados Fixos") Then
                            ZPLTriggerEntradaCLP = xyCodigoZPLNew.ToString
                            ctrlProducao1 = True

                        End If

                        ' Elapsed time is measured from xTimeInicio. For trigger-driven calls,
                        ' that time was not set in this method.
                        xt1 = Now()
                        xt = xt1.Subtract(xTimeInicio)

                        'envio do tempo para o banco da qualidade
                        Dim x As Integer
                        Dim xMs As Double
                        If apenasImpressao = False Then

                            ' GetMediaAplicacao is called only when an item was stored.
                            x = GetMediaAplicacao(Now)

                        End If

                        xMs = xt.TotalMilliseconds
                        ' Only sends taking 500 ms or more are logged, with the start time in
                        ' milliseconds and the duration as a whole number of ms.
                        If xMs >= 500 Then
                            RegistraLog(xTimeInicio.ToString("yyyy-MM-dd HH:mm:ss.fff"), xMs.ToString("#####0"), "Tempo envio dados para impressora", vUtente)
                        End If

                        ' Once C1F8 reaches 14 rows, the oldest data row below the header is
                        ' removed and a blank row is added, so the row count stays fixed. The
                        ' newest time goes in the last row and is scrolled into view.
                        If C1F8.Rows.Count >= 14 Then
                            C1F8.RemoveItem(1)
                            C1F8.Rows.Add()
                        End If
                        ' The newest time goes in column 0 of the last row.
                        C1F8(C1F8.Rows.Count - 1, 0) = xMs
                        C1F8.TopRow = C1F8.Rows.Count - 1

                    End If

                    If apenasImpressao = False Then
                        ' The report data is refreshed only after a stored item.
                        CarregaDadosReport()
                    End If

                    ' Output 03 is pulsed through the background worker after each accepted label.
                    ' Starting it only when it is idle avoids the exception RunWorkerAsync throws
                    ' on a busy worker.
                    If IsSinalImpressao = 1 Then
                        'Saida03
                        If BackSaida03.IsBusy = False Then BackSaida03.RunWorkerAsync()
                    End If
                Catch ex As Exception
                    ' The error ends the cycle. Steps after the failing one, including printing
                    ' and the cross-thread reset, do not run.
                    LblError.Text = ex.Message
                    Exit Sub
                End Try
            Else 'ctrlProducao1 = True
                'zero o tempo da transação de produção
                Dim xServicoTrigger As New Serv

                ' Marks the start of a stored-label reprint in the service log.
                xServicoTrigger.Logging(Serv.LogNivel.DEBUG, "Inicio da impressao ZPL Armazenado", "")

                ' The same start-time rule as the full cycle: the two trigger modes keep the time
                ' that was set before the call.
                If xxTrigger <> "Entrada CLP" And xxTrigger <> "Balanca Dados Fixos" Then
                    xTimeInicio = Now
                End If

                Try

                    If Ck01.Checked Then

                        ' Routing matches the full cycle. The "_IP" case sends xyCodigoZPLNew, the
                        ' last built text; the other cases send the copy kept in
                        ' ZPLTriggerEntradaCLP.
                        If vIsPrinterManual = 1 Then

                            If vPrinterManual = "_IP" Then

                                If vPrinterSoloPallet = 0 Then

                                    EnviaZebra(xyCodigoZPLNew.ToString, vPrinterManualIP, vPrinterManualPorta)

                                End If

                            Else

                                If vPrinterManual = "_NOPRINT" Then

                                Else

                                    If vPrinterSoloPallet = 0 Then ImprimeZPL(ZPLTriggerEntradaCLP, vPrinterManual)


                                End If

                            End If

                        Else

                            If vPrinterDireta = 1 Then
                                EnviaZebra(ZPLTriggerEntradaCLP, vIpZebra1, vPortaZebra1)

                            Else
                                ImprimeZPL(ZPLTriggerEntradaCLP, vPrinterZebra1)

                            End If

                        End If

                        If vIsCriarEtiquetaMecalux = 1 Then

                            If apenasImpressao = False Then

                                ' This branch never calls CarregaDados, so xIdProducao here is the
                                ' local default 0.
                                CarregaDadosParaMecalux(xIdProducao, 1, "BIN")

                            End If

                        End If

                        ' Marks the end of the stored-label send in the service log.
                        xServicoTrigger.Logging(Serv.LogNivel.DEBUG, "fim da impressao ZPL Armazenado", "")

                        ' Timing, logging and the C1F8 history follow the same rules as the full
                        ' cycle.
                        xt1 = Now()
                        xt = xt1.Subtract(xTimeInicio)

                        'envio do tempo para o banco da qualidade
                        Dim x As Integer
                        Dim xMs As Double
                        If apenasImpressao = False Then

                            ' GetMediaAplicacao is called only when apenasImpressao is False, as
                            ' in the full cycle.
                            x = GetMediaAplicacao(Now)

                        End If

                        xMs = xt.TotalMilliseconds
                        If xMs >= 500 Then
                            ' A reprint taking 500 ms or more is logged with the same message as a
                            ' first print.
                            RegistraLog(xTimeInicio.ToString("yyyy-MM-dd HH:mm:ss.fff"), xMs.ToString("#####0"), "Tempo envio dados para impressora", vUtente)
                        End If

                        ' C1F8 keeps a fixed 14-row window of send times, as in the full cycle.
                        If C1F8.Rows.Count >= 14 Then
                            C1F8.RemoveItem(1)
                            C1F8.Rows.Add()
                        End If
                        C1F8(C1F8.Rows.Count - 1, 0) = xMs
                        C1F8.TopRow = C1F8.Rows.Count - 1

                    End If

                    ' The report and output-signal steps also run for each reprint.
                    If apenasImpressao = False Then
                        CarregaDadosReport()
                    End If

                    If IsSinalImpressao = 1 Then
                        'Saida03
                        If BackSaida03.IsBusy = False Then BackSaida03.RunWorkerAsync()
                    End If
                Catch ex As Exception
                    ' This branch also writes the message and stack trace to the service log at
                    ' debug level before showing the message.
                    xServicoTrigger.Logging(Serv.LogNivel.DEBUG, "Catch em If ctrlProducao1 = True - Impressão direta pelo trigger do CLP com ZPL Armazenado. " & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "")
                    LblError.Text = ex.Message
                    Exit Sub
                End Try
            End If
        End If

        ' Reached only by paths that do not leave early. It restores the cross-thread check for
        ' the rest of the form.
        Control.CheckForIllegalCrossThreadCalls = True
        ' Resets the shared start time to its default DateTime value. The next non-trigger cycle
        ' sets it again at its start.
        xTimeInicio = Nothing

    End Sub


End Class
