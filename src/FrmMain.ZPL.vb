' Builds the ZPL text for one label by filling a template with the rows of the C1F2 field grid,
' optionally inserts an EAN-13 check digit, then publishes and stores the result. CriaZPLFromC1f2
' copies the xyCodigoZPL template into a StringBuilder and formats each row's value by its
' internal field kind: weight, print counter, expiry date or check-digit placeholder. It then
' replaces that row's placeholder in the builder. CalculateEan13Checksum supplies the check digit.
' CarregaEtiquetas separately fills the label-layout combo box.
Imports S7.Net
Imports EasyModbus
Imports System.IO.Ports
Imports System.ServiceProcess
Imports System.Data.SqlClient
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any failure is logged and rethrown to the caller. Database update failures are the
    ''' exception: they are logged and swallowed. eptIdProducao selects the Producao and
    ''' Producaotempzpl rows that get updated.
    ''' </summary>
    Private Sub CriaZPLFromC1f2(eptIdProducao As Long)
        Dim linha As Integer
        Dim zplfinal As String = ""
        Dim servLog As New Serv
        Dim sb = New System.Text.StringBuilder()
        sb.Clear()
        ' Replacements act on this builder and leave the xyCodigoZPL template itself unchanged.
        sb.Append(xyCodigoZPL)
        zplfinal = sb.ToString
        Dim campozpl As String
        Dim infoZPL As String
        Dim formato As String
        Dim formataEsteCampo As String
        Dim zplCorrente As String = ""
        Dim lotefinal As String = "" 'Será atualizado caso seja camporelacionamento
        Dim vencfinal As String = ""
        Dim codigoFinal As String = ""
        Dim campoRelacionamento As String = ""
        Dim idUltimaLinha As Integer
        Dim prazoValidade As Integer = 0
        Dim pz As Integer
        ' Incremented on every call. The weight-position bookkeeping below only runs while this
        ' counter equals 1.
        cntIdentificaPesoNoCodigo += 1
        ' Cleared so that a check-digit placeholder from an earlier label is not reused if the
        ' grid has no digitoEan13 row.
        ModuloSupervisorio.TagDigEan13 = ""
        Try
            zplCorrente = sb.ToString
            ' Row 0 is skipped, so values are read from row 1 onward.
            For linha = 1 To C1F2.Rows.Count - 1
                campozpl = Me.C1F2(linha, "campozpl")
                formato = Me.C1F2(linha, "formato")
                formataEsteCampo = Me.C1F2(linha, "expressao")
                ' Column 2 holds the relationship name. "Lote", "xValidade" and "xCodigo" route
                ' the value into the columns saved to Producao.
                campoRelacionamento = Me.C1F2(linha, 2)
                Dim estilo = C1F2.GetCellStyle(linha, "dados")
                If Not IsNothing(estilo) Then
                    If estilo.Format <> "" Then
                        infoZPL = Format(Me.C1F2(linha, "dados"), formato)
                    Else
                        infoZPL = Me.C1F2(linha, "dados")
                    End If
                Else
                    infoZPL = Me.C1F2(linha, "dados")
                End If
                ' The weight is printed as digits with no separators. For example, formato "N3;x6"
                ' and value 12.5 give "12.500", then "12500", then "012500". A lone "N2" pads to
                ' width 5; a format with neither N nor x pads the raw value to width 5.
                If Me.C1F2(linha, "campointerno") = "pesoformatado" Then

                    Dim arrayformato As String()
                    Dim formato1 = "N3" 'Complemento para o Format
                    If formato.Contains(";") Then
                        arrayformato = formato.Split(";"c)
                        For cont = 0 To arrayformato.Length - 1
                            If arrayformato(cont).Contains("N") Then
                                formato1 = arrayformato(cont)
                            ElseIf arrayformato(cont).Contains("x") Then
                                formato = arrayformato(cont)
                            End If
                        Next
                    Else
                        If formato.Contains("N") Then
                            formato1 = formato
                            formato = "x5"
                        End If
                    End If

                    If formato.Contains("x") Then ' 5ix = preenche com 5 zeros a esquerda. ix = sempre inteiro
                        formato = formato.Replace("x", "")
                    End If

                    If formato <> "" Then
                        infoZPL = Decimal.Parse(infoZPL).ToString(formato1)
                        infoZPL = infoZPL.Replace(",", "").Replace(".", "")
                        ' The width string such as "6" is converted to an Integer implicitly.
                        infoZPL = infoZPL.PadLeft(formato, "0"c)

                    Else
                        infoZPL = infoZPL.PadLeft(5, "0"c)
                    End If
                End If
                ' The label counter takes the number before "/" in LblProdPallet and adds one. For
                ' example, "7/20" with formato "x4" gives "0008"; an empty format gives "008".
                If Me.C1F2(linha, "origem") = "contadorimpressao" Then
                    Dim arrayImp() As Object = Split(Me.LblProdPallet.Text, "/")
                    idUltimaLinha = Integer.Parse(arrayImp(0)) + 1 ' Incluindo a que será gerada
                    If formato.Contains("x") Then ' 5ix = preenche com 5 zeros a esquerda. i = sempre inteiro
                        formato = formato.Replace("x", "")
                    End If
                    If formato <> "" Then
                        infoZPL = idUltimaLinha.ToString.PadLeft(formato, "0"c)
                    Else
                        infoZPL = idUltimaLinha.ToString.PadLeft(3, "0"c)
                    End If
                End If

                ' Adds the row's validade amount to the current time in the unit named by
                ' vTipoValidade. Any other unit leaves the grid value as it was.
                If Me.C1F2(linha, "campointerno") = "validade" AndAlso formato <> "" Then
                    'Pegamos o número de dias para validade... Exemplo 30 dias
                    prazoValidade = CInt(Me.C1F2(linha, "validade"))
                    If formato <> "" Then
                        If vTipoValidade = "horas" Then
                            infoZPL = Format(Now.AddHours(prazoValidade), formato)
                        ElseIf vTipoValidade = "dias" Then
                            infoZPL = Format(Now.AddDays(prazoValidade), formato)
                        ElseIf vTipoValidade = "meses" Then
                            infoZPL = Format(Now.AddMonths(prazoValidade), formato)
                        ElseIf vTipoValidade = "anos" Then
                            infoZPL = Format(Now.AddYears(prazoValidade), formato)
                        End If
                    End If


                End If

                ' The placeholder is kept in the template rather than replaced, so the EAN-13 step
                ' below can find where the code ends.
                If Me.C1F2(linha, "campointerno") = "digitoEan13" Then ' Quando imprimimos digito(ao invés do código)
                    ModuloSupervisorio.TagDigEan13 = campozpl

                Else
                    ' These values are captured before the MID expression runs, so the database
                    ' receives the untrimmed value.
                    If campoRelacionamento = "Lote" Then
                        lotefinal = infoZPL
                    End If
                    If campoRelacionamento = "xValidade" Then
                        vencfinal = infoZPL
                    End If
                    If campoRelacionamento = "xCodigo" Then
                        codigoFinal = infoZPL
                    End If

                    If formataEsteCampo <> "" Then
                        Try
                            ' An expression "MIDsssnnn" keeps nnn characters starting at 1-based
                            ' position sss. For example, "MID003004" turns "ABCDEFGH" into "CDEF".
                            ' Conversion errors are swallowed and the value stays unchanged.
                            If formataEsteCampo.Length > 3 Then
                                If Mid(formataEsteCampo, 1, 3).ToUpper = "MID" Then
                                    Dim inicio As Integer = Convert.ToInt32(Mid(formataEsteCampo, 4, 3))
                                    Dim tamanho As Integer = Convert.ToInt32(Mid(formataEsteCampo, 7, 3))
                                    infoZPL = Mid(infoZPL, inicio, tamanho)
                                End If
                            End If

                        Catch ex As Exception

                        End Try

                    End If



                    ' StringBuilder.Replace substitutes every occurrence of the placeholder, not
                    ' just the first.
                    If campozpl <> "" Then 'Alteramos os dados apenas qdo for infoZPL
                        zplfinal = sb.ToString
                        sb = sb.Replace(campozpl, infoZPL)
                        zplCorrente = sb.ToString
                    End If
                    ' On the first call only, the values of fields listed in
                    ' arrayCamposZPLAntesDoPeso are concatenated in grid-row order. The length of
                    ' the weight field's value is also recorded.
                    If vConferirPeso = True AndAlso cntIdentificaPesoNoCodigo = 1 Then
                        For pz = 0 To arrayCamposZPLAntesDoPeso.Count - 1
                            If campozpl <> "" Then
                                If campozpl = arrayCamposZPLAntesDoPeso(pz) Then
                                    strOutrosCampos &= infoZPL
                                End If
                            End If
                        Next

                        If campozpl = pesoNoCodigodeBarras Then
                            'Estamos alterando aqui referente a última tag de peso
                            vTamanhoPesoNoCodigo = infoZPL.Length()
                        End If
                    End If
                End If
            Next

            If vConferirPeso = True AndAlso cntIdentificaPesoNoCodigo = 1 Then
                ' The weight starts after the listed preceding fields plus the fixed characters.
                ' For example, 8 field characters plus 3 fixed characters give position 11.
                vPosicaoPesoNoCodigo = strOutrosCampos.Length + qtdCaracteresFixos
            End If


            If ModuloSupervisorio.GerarDigitoEan13 = True Then
                ' C2, sanduiche ou outro produto pode gerar Dígito verificador
                ' Calcular Dígito verificador EAN-13

                ' Referência do cálculo aqui: https://stackoverflow.com/questions/3171944/calculate-ean13-checksum-how-to

                Dim posicao As Integer = sb.ToString.LastIndexOf("^B")
                ' Takes everything from the last "^B" barcode command to the end of the label.
                Dim codigobarra As String = sb.ToString.Substring(posicao, sb.ToString.Length - posicao)

                Dim posicaotag As Integer = codigobarra.IndexOf("^FD")

                ' Sem dígito EAN-13
                Dim posicaoIndex As Integer = codigobarra.IndexOf($"{TagDigEan13}")

                Dim ean13tag As String
                ' Takes the characters from five past the start of "^FD" up to the placeholder.
                ' For example, with "^FD" at index 10 and the placeholder at 27, it takes 12
                ' characters starting at index 15.
                ean13tag = Mid(codigobarra, posicaotag + 6, posicaoIndex - posicaotag - 5)
                ' Validação - sem dígito EAN-13 deve possuir 12 dígitos (sem o tamanho "13")
                If ean13tag.Length <> 12 Then
                    MsgBox($"O código de barras formado {ean13tag} deve possuir 12 dígitos para cálculo do dígito verificador, mas possui {ean13tag.Length.ToString}. Para prosseguir, corrija o cadastro da etiqueta e/ou produto no módulo CADASTRO do CALVETO CODE.", MsgBoxStyle.Exclamation, "Calcular dígito EAN-13")
                    serv.Logging(Serv.LogNivel.ERRO, $"CriaZPLFromC1F2: tamanho inválido de EAN 13 para o código [{ean13tag}]", "")
                    Throw New FormatException("EAN-13: " & ean13tag)
                Else
                    ' The result is only a single digit or "-", so any value other than "-" is
                    ' usable.
                    Dim digitoEan13 As String = CalculateEan13Checksum(ean13tag)
                    If digitoEan13 = "-" Then
                        MsgBox($"Erro no cálculo do dígito verificador para o código de barras {ean13tag}. Para prosseguir, corrija o cadastro da etiqueta e/ou produto no módulo CADASTRO do CALVETO CODE.", MsgBoxStyle.Exclamation, "Calcular dígito EAN-13")
                        serv.Logging(Serv.LogNivel.ERRO, $"CriaZPLFromC1F2: Erro no cálculo do dígito verificador para o código de barras {ean13tag}", "")
                        Throw New FormatException("EAN-13: " & ean13tag)
                    End If
                    'CalculateEan13Checksum que está ok
                    sb = sb.Replace(TagDigEan13, digitoEan13)
                End If


            End If
            ' Not reached on any failure: the Catch below hands it to the caller, so the previous
            ' label is not sent again.
            xyCodigoZPLNew = sb

            ' Both branches write identical Producao updates. They differ only in whether the ZPL
            ' text passes through Conversor.StringToBinary with a space separator before storage.
            If ModuloSupervisorio.apenasImpressao = False Then
                Dim CnLinha As ADODB.Connection = Nothing
                Try

                    ' Deixei uma propriedade no módulo para informar se Imprime ou não
                    ' No caso em que apenas imprimimos, precisa haver essa info
                    CnLinha = ModuloSupervisorio.ConectarDB()

                    Dim sSQL As String
                    Dim strZPLSQL As String

                    If ModuloSupervisorio.vIsConvertZPL = 1 Then

                        sSQL = "update Producao set " &
                            "xLinhaMecalux = " & Str(vIdLinhaProd) & "," &
                            "LoteProd = '" & ModuloSupervisorio.DoubleApice(lotefinal) & "'," &
                            "VencProd = '" & ModuloSupervisorio.DoubleApice(vencfinal) & "'," &
                            "xCodigo = '" & ModuloSupervisorio.DoubleApice(codigoFinal) & "'" &
                        " where idProducao = " & Str(eptIdProducao)

                        strZPLSQL = "update Producaotempzpl set " &
                            "codZPL = '" & ModuloSupervisorio.DoubleApice(Conversor.StringToBinary(sb.ToString(), " ")) & "'" &
                        " where idProducao = " & Str(eptIdProducao)

                    Else


                        sSQL = "update Producao set " &
                            "xLinhaMecalux = " & Str(vIdLinhaProd) & "," &
                            "LoteProd = '" & ModuloSupervisorio.DoubleApice(lotefinal) & "'," &
                            "VencProd = '" & ModuloSupervisorio.DoubleApice(vencfinal) & "'," &
                            "xCodigo = '" & ModuloSupervisorio.DoubleApice(codigoFinal) & "'" &
                        " where idProducao = " & Str(eptIdProducao)

                        strZPLSQL = "update Producaotempzpl set " &
                            "codZPL = '" & ModuloSupervisorio.DoubleApice(sb.ToString) & "'" &
                        " where idProducao = " & Str(eptIdProducao)

                    End If

                    ' The two statements run separately and in this order. If the second fails,
                    ' the first stays applied; either failure is only logged at DEBUG level.
                    CnLinha.Execute(sSQL)
                    CnLinha.Execute(strZPLSQL)


                    CnLinha.Close()
                    CnLinha = Nothing


                Catch ex As Exception
                    If CnLinha IsNot Nothing Then CnLinha.Close()
                    servLog.Logging(Serv.LogNivel.DEBUG, "Catch em CriaZPLFromC1f2: Final(Update Producao)." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "")
                End Try
            End If
            servLog.Logging(Serv.LogNivel.DEBUG, "CriaZPLFromC1f2: Valor de vConferirPeso: " & vConferirPeso.ToString, "")


        Catch ex As Exception
            ' The label is never published here, because the rethrow skips the assignment to
            ' xyCodigoZPLNew.
            servLog.Logging(Serv.LogNivel.ERRO, "Catch em CriaZPLFromC1f2: Geral" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & vConferirPeso.ToString, "")
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Non-numeric characters are skipped and do not advance the position counter. Digits in odd
    ''' positions count once and those in even positions count three times. For example,
    ''' "400638133393" gives 20 + 23×3 = 89, so the digit is 1. A sum that is a multiple of 10
    ''' yields 0. Any exception returns "-", which the caller checks for.
    ''' </summary>
    Public Function CalculateEan13Checksum(ean13 As String) As String

        Dim sum As Integer
        Try
            Dim j As Integer = 1
            Dim checksum As Integer
            For Each constituent As Char In ean13
                If Not IsNumeric(constituent) Then
                    Continue For
                End If

                If j Mod 2 <> 0 Then
                    sum = sum + Int32.Parse(constituent)
                Else
                    sum = sum + Int32.Parse(constituent) * 3
                End If

                j = j + 1
            Next

            checksum = 10 - (sum Mod 10)

            If checksum = 10 Then
                checksum = 0
            End If

            Return checksum.ToString()
        Catch MException As Exception
            serv.Logging(Serv.LogNivel.DEBUG, "CalculateEan13Checksum: EAN13=" + ean13 + vbCrLf + MException.Message + vbCrLf + MException.StackTrace + vbCrLf, "")
            Return "-"
        End Try

    End Function

    ''' <summary>
    ''' Lists layouts of TipoEtiqueta 0 sorted by name, preceded by a "SELECIONAR LAYOUT" entry with
    ''' value 0. Null ids become 0 and null names become "".
    ''' </summary>
    Private Sub CarregaEtiquetas()
        Dim Cn As ADODB.Connection = ModuloSupervisorio.ConectarDB()
        Dim sSQL As String
        Dim listaEtiquetas As New ArrayList
        listaEtiquetas.Add(New CaricaCombo(0, "SELECIONAR LAYOUT"))
        Dim rs As New ADODB.Recordset
        sSQL = "select nome,idEtiquetas from etiquetas where TipoEtiqueta = 0 order by nome"
        rs.Open(sSQL, Cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
        ' With the keyset cursor opened above, RecordCount gives a real count, so an empty result
        ' skips the loop.
        If rs.RecordCount > 0 Then
            Do While Not rs.EOF
                listaEtiquetas.Add(New CaricaCombo(IIf(IsDBNull(rs.Fields("idEtiquetas").Value), 0, rs.Fields("idEtiquetas").Value), IIf(IsDBNull(rs.Fields("nome").Value), "", rs.Fields("nome").Value)))
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        rs = Nothing
        Cn.Close()
        Cn = Nothing
        ' The member names must match the CaricaCombo properties. They are set before DataSource
        ' so the binding uses them as soon as the list attaches.
        CbEtiqueta.DisplayMember = "Descrizione"
        CbEtiqueta.ValueMember = "Valor"
        CbEtiqueta.DataSource = listaEtiquetas
    End Sub
End Class
