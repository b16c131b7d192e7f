' Fills the label field grid C1F2 with the values to print for one product and one production
' order. CarregaDadosEtiqueta reads the product row and reloads the grid for that product's label
' through CarregaC1F2 and CarregaCodZPL. It then walks each grid row and resolves it by its
' "origem" column: from product columns or product extra attributes, from the current time, or
' from the order date and order extra attributes. Each resolved row gets a display text in
' "dados", usually a copy in "expressaopre", and an unformatted value in "valororig". The method
' also sets the form fields xQtEmbalagem and vTipoValidade, and the expiry unit it settles on
' while reading product rows carries over to later order rows in the same pass.
Imports System.IO.Ports
Imports System.Data.OleDb
Imports EasyModbus
Imports C1.Win.C1FlexGrid
Imports System.ServiceProcess


Imports System.Data.SqlClient
Imports System.Net.Mail
Imports XProtocol

Imports System.Reflection.Emit
Imports ADODB
Imports System.Data.SqlClient.SqlConnection
Imports System.Drawing.Text
Imports System.Globalization.CultureInfo

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Imprimir"

    ''' <summary>
    ''' Resolves every label field for the product eptIdProduto and the order eptIdOrdemProd and
    ''' writes the results into C1F2 in place. It opens its own connection through ConectarDB and
    ''' closes it at the end. All SQL is built by concatenation: ids go through Str and text goes
    ''' through DoubleApice. Nothing is returned, so callers read the grid afterwards. If the
    ''' product row is not found, the grid and the form fields are left as they were.
    ''' </summary>
    Private Sub CarregaDadosEtiqueta(ByVal eptIdProduto As Long, ByVal eptIdOrdemProd As Long)

        Dim cn As ADODB.Connection
        cn = ConectarDB()
        Dim strSQL As String
        Dim rs As ADODB.Recordset
        Dim nomecampo As String
        Dim origem As String
        Dim strformatdata As String
        Dim tipodadoproduto As String
        Dim Campo As String = ""
        Dim tipocampo2 As String
        Dim rs2 As ADODB.Recordset
        Dim xx As Integer
        Dim idetiq As Integer
        ' Shelf life amount and unit from the product row. Both are kept in locals so that the
        ' "validade_op" rows of the order can compute an expiry from the order date later in the
        ' loop.
        Dim tempovalidade As Integer = 0
        Dim tipovalidade As String = ""

        rs = New ADODB.Recordset


        ' Str turns the Long into text with a leading space for non-negative values, so 42 becomes
        ' " 42", which the SQL parser accepts.
        strSQL = "select * from produtos where idProduto = " & Str(eptIdProduto)
        rs.Open(strSQL, cn)

        ' Only the current record of rs is read, which is the first one the query returns.
        If rs.RecordCount > 0 Then

            ' Null database values become 0 or "" throughout this method through IIf. IIf
            ' evaluates both arms, but every arm here only reads a field, so that has no side
            ' effect.
            xQtEmbalagem = IIf(IsDBNull(rs.Fields("QtEmbalagem").Value) = True, 0, rs.Fields("QtEmbalagem").Value)

            idetiq = IIf(IsDBNull(rs.Fields("idEtiquetas").Value) = True, 0, rs.Fields("idEtiquetas").Value)

            tempovalidade = IIf(IsDBNull(rs.Fields("validade").Value) = True, 0, rs.Fields("validade").Value)

            tipovalidade = IIf(IsDBNull(rs.Fields("tipovalidade").Value) = True, "", rs.Fields("tipovalidade").Value)

            ' vTipoValidade receives the unit exactly as stored, before the fallback to "meses"
            ' below can change the local copy.
            vTipoValidade = tipovalidade

            ' A product with no label id (null or 0) skips the reload, so the loop below then
            ' works on whatever rows C1F2 already holds.
            If idetiq > 0 Then

                ' The product's label id is passed to both calls, and the loop below works on the
                ' rows these calls leave in C1F2.
                CarregaC1F2(idetiq)
                CarregaCodZPL(idetiq)

            End If

            ' Row 0 is skipped and the loop starts at 1. Rows whose origem is none of "produtos",
            ' "dataatual" or "producao" are not touched.
            For xx = 1 To C1F2.Rows.Count - 1

                ' origem decides where the value comes from, and the comparisons are exact and
                ' case sensitive.
                origem = C1F2(xx, "origem")
                If origem = "produtos" Then

                    nomecampo = C1F2(xx, "campointerno")
                    strformatdata = C1F2(xx, "formato")
                    tipodadoproduto = C1F2(xx, "tipo")
                    Campo = C1F2(xx, "Campo")

                    ' For "produtos" rows the internal name is first tried as a column of the
                    ' product recordset. If that column does not exist, or reading or formatting
                    ' throws, control falls to the Catch below, which looks the name up among the
                    ' product's extra attributes instead.
                    Try

                        ' The shelf life row prints a date: now plus the stored amount in the
                        ' product's unit. For example, validade 30 with tipovalidade "dias" and
                        ' formato "dd/MM/yyyy" gives the date 30 days from now in that pattern.
                        If nomecampo.ToLower = "validade" Then

                            If strformatdata <> "" Then

                                ' Unit names are matched exactly in lower case, so a stored "Dias"
                                ' falls through to the months branch.
                                If tipovalidade = "horas" Then

                                    ' The amount is read again from rs for each cell, and dados
                                    ' and expressaopre get the same text. A null amount adds
                                    ' nothing, which gives the current date and time.
                                    C1F2(xx, "dados") = Format(Now.AddHours(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(Now.AddHours(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)

                                ElseIf tipovalidade = "dias" Then

                                    C1F2(xx, "dados") = Format(Now.AddDays(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(Now.AddDays(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)

                                ElseIf tipovalidade = "meses" Then

                                    C1F2(xx, "dados") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)

                                ElseIf tipovalidade = "anos" Then

                                    C1F2(xx, "dados") = Format(Now.AddYears(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(Now.AddYears(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)

                                Else

                                    ' An empty or unrecognised unit is treated as months, and the
                                    ' reassignment is what later validade_op rows read.
                                    tipovalidade = "meses"
                                    C1F2(xx, "dados") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), strformatdata)

                                End If

                            Else

                                ' Without a format, the standard "d" pattern gives the culture's
                                ' short date. With "horas" the added hours therefore show only
                                ' when they cross midnight.
                                If tipovalidade = "horas" Then
                                    C1F2(xx, "dados") = Format(Now.AddHours(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")
                                    C1F2(xx, "expressaopre") = Format(Now.AddHours(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")

                                ElseIf tipovalidade = "dias" Then
                                    C1F2(xx, "dados") = Format(Now.AddDays(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")
                                    C1F2(xx, "expressaopre") = Format(Now.AddDays(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")

                                ElseIf tipovalidade = "meses" Then
                                    C1F2(xx, "dados") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")
                                    C1F2(xx, "expressaopre") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")

                                ElseIf tipovalidade = "anos" Then
                                    C1F2(xx, "dados") = Format(Now.AddYears(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")
                                    C1F2(xx, "expressaopre") = Format(Now.AddYears(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")

                                Else

                                    ' Same fallback as in the formatted branch: the unit becomes
                                    ' months for this row and for any later rows that read
                                    ' tipovalidade.
                                    tipovalidade = "meses"
                                    C1F2(xx, "dados") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")
                                    C1F2(xx, "expressaopre") = Format(Now.AddMonths(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)), "d")

                                End If

                            End If

                            ' The "validade" column keeps the raw amount rather than the computed
                            ' date, and so does valororig; null becomes 0.
                            C1F2(xx, "validade") = IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)

                            C1F2(xx, "valororig") = IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)

                        ElseIf nomecampo.ToLower = "taratotalemb" Then

                            If strformatdata <> "" Then

                                ' Nulls in either tare count as 0, so a product with only a box
                                ' tare prints that tare alone.
                                C1F2(xx, "dados") = Format(IIf(IsDBNull(rs.Fields("TaraEmbalagem").Value) = True, 0, rs.Fields("TaraEmbalagem").Value) + IIf(IsDBNull(rs.Fields("TaraCaixa").Value) = True, 0, rs.Fields("TaraCaixa").Value), strformatdata)
                                C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs.Fields("TaraEmbalagem").Value) = True, 0, rs.Fields("TaraEmbalagem").Value) + IIf(IsDBNull(rs.Fields("TaraCaixa").Value) = True, 0, rs.Fields("TaraCaixa").Value), strformatdata)

                            Else

                                C1F2(xx, "dados") = IIf(IsDBNull(rs.Fields("TaraEmbalagem").Value) = True, 0, rs.Fields("TaraEmbalagem").Value) + IIf(IsDBNull(rs.Fields("TaraCaixa").Value) = True, 0, rs.Fields("TaraCaixa").Value)
                                C1F2(xx, "expressaopre") = IIf(IsDBNull(rs.Fields("TaraEmbalagem").Value) = True, 0, rs.Fields("TaraEmbalagem").Value) + IIf(IsDBNull(rs.Fields("TaraCaixa").Value) = True, 0, rs.Fields("TaraCaixa").Value)

                            End If

                            ' valororig always gets the unformatted sum, whichever branch ran.
                            C1F2(xx, "valororig") = IIf(IsDBNull(rs.Fields("TaraEmbalagem").Value) = True, 0, rs.Fields("TaraEmbalagem").Value) + IIf(IsDBNull(rs.Fields("TaraCaixa").Value) = True, 0, rs.Fields("TaraCaixa").Value)

                        Else

                            ' Any other internal name is read directly as a product column. A
                            ' missing column raises here and sends the row to the Catch.
                            If strformatdata <> "" Then

                                C1F2(xx, "dados") = Format(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, Nothing, rs.Fields(nomecampo).Value), strformatdata)
                                C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, Nothing, rs.Fields(nomecampo).Value), strformatdata)
                            Else

                                ' A null column leaves dados and expressaopre as Nothing, while
                                ' valororig below records 0.
                                C1F2(xx, "dados") = IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, Nothing, rs.Fields(nomecampo).Value)
                                C1F2(xx, "expressaopre") = IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, Nothing, rs.Fields(nomecampo).Value)

                            End If

                            C1F2(xx, "valororig") = IIf(IsDBNull(rs.Fields(nomecampo).Value) = True, 0, rs.Fields(nomecampo).Value)

                        End If

                    Catch exx As Exception

                        ' Extra attributes are matched in up to three steps: internal name and
                        ' description together, then description alone, then internal name alone.
                        Try

                            ' Lookup order is: the product's extra attribute with this internal
                            ' name and this field description, then any attribute with this
                            ' description, then any attribute with this internal name. Each step
                            ' uses only the first returned record, and that record's tipocampo
                            ' picks the value column.
                            rs2 = New ADODB.Recordset

                            ' The description comes from the grid's "Campo" column and the
                            ' internal name from "campointerno". Both pass through DoubleApice
                            ' before they are placed between quotes.
                            strSQL = "SELECT produtosdadosadd.valortext,produtosdadosadd.valorInt,produtosdadosadd.valorDouble,produtosdadosadd.valorData,produtosdadosadd.valorlongtext,dadosadd.tipocampo,dadosadd.nomecampo, dadosadd.descricao FROM produtosdadosadd inner join dadosadd on" &
                              " produtosdadosadd.iddadosadd = dadosadd.iddadosadd where produtosdadosadd.idProduto = " & Str(eptIdProduto) & " and dadosadd.nomecampo = '" & DoubleApice(nomecampo) & "' and dadosadd.Descricao = '" & DoubleApice(Campo) & "'"

                            rs2.Open(strSQL, cn)

                            ' EOF right after Open means the combined match found nothing, so the
                            ' broader lookups run.
                            If rs2.EOF Then

                                Dim rs21 As ADODB.Recordset = New ADODB.Recordset

                                strSQL = "SELECT produtosdadosadd.valortext,produtosdadosadd.valorInt,produtosdadosadd.valorDouble,produtosdadosadd.valorData,produtosdadosadd.valorlongtext,dadosadd.tipocampo,dadosadd.nomecampo FROM produtosdadosadd inner join dadosadd on" &
                                    " produtosdadosadd.iddadosadd = dadosadd.iddadosadd where produtosdadosadd.idProduto = " & Str(eptIdProduto) & " and dadosadd.Descricao = '" & DoubleApice(Campo) & "'"

                                rs21.Open(strSQL, cn)

                                ' A match on description alone takes precedence over a match on
                                ' internal name alone.
                                If rs21.RecordCount > 0 Then

                                    ' tipocampo decides the value column: "String" reads
                                    ' valortext, "DateTime" valordata, "Int32" valorint, "Double"
                                    ' valordouble and "LongText" valorlongtext. Any other type
                                    ' writes nothing, so the cells keep what they held.
                                    tipocampo2 = IIf(IsDBNull(rs21.Fields("TipoCampo").Value) = True, "", rs21.Fields("TipoCampo").Value)

                                    If tipocampo2 = "String" Then

                                        ' Text values are used as stored, and the row's format is
                                        ' not applied to them.
                                        C1F2(xx, "dados") = IIf(IsDBNull(rs21.Fields("ValorText").Value) = True, "", rs21.Fields("ValorText").Value)
                                        C1F2(xx, "expressaopre") = IIf(IsDBNull(rs21.Fields("ValorText").Value) = True, "", rs21.Fields("ValorText").Value)

                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs21.Fields("ValorText").Value) = True, "", rs21.Fields("ValorText").Value)

                                    ElseIf tipocampo2 = "DateTime" Then

                                        If strformatdata <> "" Then

                                            ' Dates and numbers take the row's format when one is
                                            ' set. Without one, the raw value is stored and the
                                            ' grid shows it as it is.
                                            C1F2(xx, "dados") = Format(IIf(IsDBNull(rs21.Fields("ValorData").Value) = True, Nothing, rs21.Fields("ValorData").Value), strformatdata)
                                            C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs21.Fields("ValorData").Value) = True, Nothing, rs21.Fields("ValorData").Value), strformatdata)

                                        Else

                                            C1F2(xx, "dados") = IIf(IsDBNull(rs21.Fields("ValorData").Value) = True, Nothing, rs21.Fields("ValorData").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rs21.Fields("ValorData").Value) = True, Nothing, rs21.Fields("ValorData").Value)

                                        End If
                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs21.Fields("ValorData").Value) = True, Nothing, rs21.Fields("ValorData").Value)

                                    ElseIf tipocampo2 = "Int32" Then

                                        If strformatdata <> "" Then

                                            C1F2(xx, "dados") = Format(IIf(IsDBNull(rs21.Fields("ValorInt").Value) = True, 0, rs21.Fields("ValorInt").Value), strformatdata)
                                            C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs21.Fields("ValorInt").Value) = True, 0, rs21.Fields("ValorInt").Value), strformatdata)

                                        Else

                                            C1F2(xx, "dados") = IIf(IsDBNull(rs21.Fields("ValorInt").Value) = True, 0, rs21.Fields("ValorInt").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rs21.Fields("ValorInt").Value) = True, 0, rs21.Fields("ValorInt").Value)

                                        End If
                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs21.Fields("ValorInt").Value) = True, 0, rs21.Fields("ValorInt").Value)

                                    ElseIf tipocampo2 = "Double" Then

                                        If strformatdata <> "" Then

                                            C1F2(xx, "dados") = Format(IIf(IsDBNull(rs21.Fields("ValorDouble").Value) = True, 0, rs21.Fields("ValorDouble").Value), strformatdata)
                                            C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs21.Fields("ValorDouble").Value) = True, 0, rs21.Fields("ValorDouble").Value), strformatdata)

                                        Else

                                            C1F2(xx, "dados") = IIf(IsDBNull(rs21.Fields("ValorDouble").Value) = True, 0, rs21.Fields("ValorDouble").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rs21.Fields("ValorDouble").Value) = True, 0, rs21.Fields("ValorDouble").Value)

                                        End If
                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs21.Fields("ValorDouble").Value) = True, 0, rs21.Fields("ValorDouble").Value)

                                    ElseIf tipocampo2 = "LongText" Then

                                        ' For LongText a null prints as 0 in dados and
                                        ' expressaopre but is kept as "" in valororig.
                                        C1F2(xx, "dados") = IIf(IsDBNull(rs21.Fields("ValorLongText").Value) = True, 0, rs21.Fields("ValorLongText").Value)
                                        C1F2(xx, "expressaopre") = IIf(IsDBNull(rs21.Fields("ValorLongText").Value) = True, 0, rs21.Fields("ValorLongText").Value)
                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs21.Fields("ValorLongText").Value) = True, "", rs21.Fields("ValorLongText").Value)

                                    End If

                                Else

                                    ' Last step: match on internal name alone, ignoring the
                                    ' description.
                                    strSQL = "SELECT produtosdadosadd.valortext,produtosdadosadd.valorInt,produtosdadosadd.valorDouble,produtosdadosadd.valorData,produtosdadosadd.valorlongtext,dadosadd.tipocampo,dadosadd.nomecampo, dadosadd.descricao FROM produtosdadosadd inner join dadosadd on" &
                                " produtosdadosadd.iddadosadd = dadosadd.iddadosadd where produtosdadosadd.idProduto = " & Str(eptIdProduto) & " and dadosadd.nomecampo = '" & DoubleApice(nomecampo) & "'"

                                    Dim rsX As New ADODB.Recordset
                                    rsX.Open(strSQL, cn)

                                    ' rsX is read the same way as rs21, with the same type
                                    ' mapping.
                                    If rsX.RecordCount > 0 Then

                                        tipocampo2 = IIf(IsDBNull(rsX.Fields("TipoCampo").Value) = True, "", rsX.Fields("TipoCampo").Value)

                                        If tipocampo2 = "String" Then

                                            C1F2(xx, "dados") = IIf(IsDBNull(rsX.Fields("ValorText").Value) = True, "", rsX.Fields("ValorText").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rsX.Fields("ValorText").Value) = True, "", rsX.Fields("ValorText").Value)

                                            C1F2(xx, "valororig") = IIf(IsDBNull(rsX.Fields("ValorText").Value) = True, "", rsX.Fields("ValorText").Value)

                                        ElseIf tipocampo2 = "DateTime" Then

                                            If strformatdata <> "" Then

                                                C1F2(xx, "dados") = Format(IIf(IsDBNull(rsX.Fields("ValorData").Value) = True, Nothing, rsX.Fields("ValorData").Value), strformatdata)
                                                C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rsX.Fields("ValorData").Value) = True, Nothing, rsX.Fields("ValorData").Value), strformatdata)

                                            Else

                                                C1F2(xx, "dados") = IIf(IsDBNull(rsX.Fields("ValorData").Value) = True, Nothing, rsX.Fields("ValorData").Value)
                                                C1F2(xx, "expressaopre") = IIf(IsDBNull(rsX.Fields("ValorData").Value) = True, Nothing, rsX.Fields("ValorData").Value)

                                            End If

                                            C1F2(xx, "valororig") = IIf(IsDBNull(rsX.Fields("ValorData").Value) = True, Nothing, rsX.Fields("ValorData").Value)

                                        ElseIf tipocampo2 = "Int32" Then

                                            If strformatdata <> "" Then

                                                C1F2(xx, "dados") = Format(IIf(IsDBNull(rsX.Fields("ValorInt").Value) = True, 0, rsX.Fields("ValorInt").Value), strformatdata)
                                                C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rsX.Fields("ValorInt").Value) = True, 0, rsX.Fields("ValorInt").Value), strformatdata)

                                            Else

                                                C1F2(xx, "dados") = IIf(IsDBNull(rsX.Fields("ValorInt").Value) = True, 0, rsX.Fields("ValorInt").Value)
                                                C1F2(xx, "expressaopre") = IIf(IsDBNull(rsX.Fields("ValorInt").Value) = True, 0, rsX.Fields("ValorInt").Value)

                                            End If

                                            C1F2(xx, "valororig") = IIf(IsDBNull(rsX.Fields("ValorInt").Value) = True, 0, rsX.Fields("ValorInt").Value)

                                        ElseIf tipocampo2 = "Double" Then

                                            If strformatdata <> "" Then

                                                C1F2(xx, "dados") = Format(IIf(IsDBNull(rsX.Fields("ValorDouble").Value) = True, 0, rsX.Fields("ValorDouble").Value), strformatdata)
                                                C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rsX.Fields("ValorDouble").Value) = True, 0, rsX.Fields("ValorDouble").Value), strformatdata)

                                            Else

                                                C1F2(xx, "dados") = IIf(IsDBNull(rsX.Fields("ValorDouble").Value) = True, 0, rsX.Fields("ValorDouble").Value)
                                                C1F2(xx, "expressaopre") = IIf(IsDBNull(rsX.Fields("ValorDouble").Value) = True, 0, rsX.Fields("ValorDouble").Value)

                                            End If

                                            C1F2(xx, "valororig") = IIf(IsDBNull(rsX.Fields("ValorDouble").Value) = True, 0, rsX.Fields("ValorDouble").Value)

                                        ElseIf tipocampo2 = "LongText" Then

                                            C1F2(xx, "dados") = IIf(IsDBNull(rsX.Fields("ValorLongText").Value) = True, 0, rsX.Fields("ValorLongText").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rsX.Fields("ValorLongText").Value) = True, 0, rsX.Fields("ValorLongText").Value)
                                            C1F2(xx, "valororig") = IIf(IsDBNull(rsX.Fields("ValorLongText").Value) = True, "", rsX.Fields("ValorLongText").Value)

                                        End If

                                    Else

                                        ' Neither the description nor the internal name matched,
                                        ' so dados is cleared and the placeholder check below
                                        ' fills it.
                                        C1F2(xx, "dados") = Nothing

                                    End If
                                    rsX.Close()

                                End If
                                ' rs21 is closed in both branches, and rsX has already been closed
                                ' inside the Else.
                                rs21.Close()

                            Else

                                ' Reached when the first query found rows. Values are read from
                                ' this query, which matches on internal name and description too.
                                strSQL = "SELECT produtosdadosadd.valortext,produtosdadosadd.valorInt,produtosdadosadd.valorDouble,produtosdadosadd.valorData,produtosdadosadd.valorlongtext,dadosadd.tipocampo,dadosadd.nomecampo, dadosadd.descricao FROM produtosdadosadd inner join dadosadd on" &
                                " produtosdadosadd.iddadosadd = dadosadd.iddadosadd where produtosdadosadd.idProduto = " & Str(eptIdProduto) & " and dadosadd.nomecampo = '" & DoubleApice(nomecampo) & "' and dadosadd.Descricao = '" & DoubleApice(Campo) & "'"

                                Dim rs22 As New ADODB.Recordset

                                rs22.Open(strSQL, cn)

                                ' This query is the same as the one in rs2, so it finds the record
                                ' the first step already found.
                                If rs22.RecordCount > 0 Then

                                    tipocampo2 = IIf(IsDBNull(rs22.Fields("TipoCampo").Value) = True, "", rs22.Fields("TipoCampo").Value)

                                    If tipocampo2 = "String" Then

                                        C1F2(xx, "dados") = IIf(IsDBNull(rs22.Fields("ValorText").Value) = True, "", rs22.Fields("ValorText").Value)
                                        C1F2(xx, "expressaopre") = IIf(IsDBNull(rs22.Fields("ValorText").Value) = True, "", rs22.Fields("ValorText").Value)

                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs22.Fields("ValorText").Value) = True, "", rs22.Fields("ValorText").Value)

                                    ElseIf tipocampo2 = "DateTime" Then

                                        If strformatdata <> "" Then

                                            C1F2(xx, "dados") = Format(IIf(IsDBNull(rs22.Fields("ValorData").Value) = True, Nothing, rs22.Fields("ValorData").Value), strformatdata)
                                            C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs22.Fields("ValorData").Value) = True, Nothing, rs22.Fields("ValorData").Value), strformatdata)

                                        Else

                                            C1F2(xx, "dados") = IIf(IsDBNull(rs22.Fields("ValorData").Value) = True, Nothing, rs22.Fields("ValorData").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rs22.Fields("ValorData").Value) = True, Nothing, rs22.Fields("ValorData").Value)

                                        End If

                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs22.Fields("ValorData").Value) = True, Nothing, rs22.Fields("ValorData").Value)

                                    ElseIf tipocampo2 = "Int32" Then

                                        If strformatdata <> "" Then

                                            C1F2(xx, "dados") = Format(IIf(IsDBNull(rs22.Fields("ValorInt").Value) = True, 0, rs22.Fields("ValorInt").Value), strformatdata)
                                            C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs22.Fields("ValorInt").Value) = True, 0, rs22.Fields("ValorInt").Value), strformatdata)

                                        Else

                                            C1F2(xx, "dados") = IIf(IsDBNull(rs22.Fields("ValorInt").Value) = True, 0, rs22.Fields("ValorInt").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rs22.Fields("ValorInt").Value) = True, 0, rs22.Fields("ValorInt").Value)

                                        End If

                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs22.Fields("ValorInt").Value) = True, 0, rs22.Fields("ValorInt").Value)

                                    ElseIf tipocampo2 = "Double" Then

                                        If strformatdata <> "" Then

                                            C1F2(xx, "dados") = Format(IIf(IsDBNull(rs22.Fields("ValorDouble").Value) = True, 0, rs22.Fields("ValorDouble").Value), strformatdata)
                                            C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs22.Fields("ValorDouble").Value) = True, 0, rs22.Fields("ValorDouble").Value), strformatdata)

                                        Else

                                            C1F2(xx, "dados") = IIf(IsDBNull(rs22.Fields("ValorDouble").Value) = True, 0, rs22.Fields("ValorDouble").Value)
                                            C1F2(xx, "expressaopre") = IIf(IsDBNull(rs22.Fields("ValorDouble").Value) = True, 0, rs22.Fields("ValorDouble").Value)

                                        End If

                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs22.Fields("ValorDouble").Value) = True, 0, rs22.Fields("ValorDouble").Value)

                                    ElseIf tipocampo2 = "LongText" Then

                                        C1F2(xx, "dados") = IIf(IsDBNull(rs22.Fields("ValorLongText").Value) = True, 0, rs22.Fields("ValorLongText").Value)
                                        C1F2(xx, "expressaopre") = IIf(IsDBNull(rs22.Fields("ValorLongText").Value) = True, 0, rs22.Fields("ValorLongText").Value)
                                        C1F2(xx, "valororig") = IIf(IsDBNull(rs22.Fields("ValorLongText").Value) = True, "", rs22.Fields("ValorLongText").Value)

                                    End If

                                Else

                                    ' Only reached if the repeated query returns nothing even
                                    ' though rs2 did.
                                    C1F2(xx, "dados") = Nothing

                                End If
                                rs22.Close()

                            End If

                            ' An empty result is replaced by the internal name, so the printed
                            ' label shows which field could not be resolved instead of a blank.
                            ' Only dados gets the name; expressaopre and valororig keep whatever
                            ' they had.
                            If C1F2(xx, "dados") = Nothing OrElse C1F2(xx, "dados") = "" Then

                                C1F2(xx, "dados") = nomecampo

                            End If

                            rs2.Close()
                            rs2 = Nothing


                        Catch exx2 As Exception

                            ' Any failure during the lookups also prints the internal name as a
                            ' placeholder, in dados only.
                            C1F2(xx, "dados") = nomecampo

                        End Try

                    End Try

                ElseIf origem = "dataatual" Then

                    nomecampo = C1F2(xx, "campointerno")
                    strformatdata = C1F2(xx, "formato")
                    tipodadoproduto = C1F2(xx, "tipo")

                    ' valororig holds the full current date and time. dados shows it with the row
                    ' format, or with the culture's short date when none is set. expressaopre is
                    ' not written for this origin.
                    C1F2(xx, "valororig") = Now

                    If strformatdata <> "" Then

                        C1F2(xx, "dados") = Format(Now, strformatdata)

                    Else

                        C1F2(xx, "dados") = Format(Now, "d")

                    End If


                ElseIf origem = "producao" Then

                    ' For "producao" rows, two internal names are computed from the order itself.
                    ' Every production row, these two included, is then also looked up among the
                    ' order's extra attributes below.
                    nomecampo = C1F2(xx, "campointerno")
                    strformatdata = C1F2(xx, "formato")
                    tipodadoproduto = C1F2(xx, "tipo")

                    If nomecampo = "datahoraop" Then

                        Dim rsOP As ADODB.Recordset

                        rsOP = New ADODB.Recordset

                        ' Str(eptIdOrdemProd) gets the same leading space as the product id.
                        strSQL = "select DataOP from ordemprod where idordemprod = " & Str(eptIdOrdemProd)
                        rsOP.Open(strSQL, cn)

                        ' When the order is missing, this row keeps whatever dados and valororig
                        ' held before.
                        If rsOP.RecordCount > 0 Then

                            ' The order date is read once and used both formatted and raw.
                            ' valororig always takes the unformatted value. A null DataOP
                            ' formats as the default Date, and the unformatted cells get "".
                            Dim dataop As Date = IIf(IsDBNull(rsOP.Fields("DataOP").Value) = True, Nothing, rsOP.Fields("DataOP").Value)

                            If strformatdata <> "" Then

                                C1F2(xx, "dados") = Format(dataop, strformatdata)
                                C1F2(xx, "valororig") = IIf(IsDBNull(rsOP.Fields("DataOP").Value) = True, "", rsOP.Fields("DataOP").Value)
                            Else

                                ' Without a format the raw DataOP is stored, so the grid shows its
                                ' default rendering of the value.
                                C1F2(xx, "dados") = IIf(IsDBNull(rsOP.Fields("DataOP").Value) = True, "", rsOP.Fields("DataOP").Value)
                                C1F2(xx, "valororig") = IIf(IsDBNull(rsOP.Fields("DataOP").Value) = True, "", rsOP.Fields("DataOP").Value)

                            End If

                        End If

                        rsOP.Close()
                        rsOP = Nothing

                    ElseIf nomecampo = "validade_op" Then

                        Dim rsOP As ADODB.Recordset

                        rsOP = New ADODB.Recordset

                        ' The expiry is counted from the order date, not from now as in the
                        ' product "validade" rows.
                        strSQL = "select DataOP from ordemprod where idordemprod = " & Str(eptIdOrdemProd)
                        rsOP.Open(strSQL, cn)

                        ' If the order id matches no row, or its DataOP is null, dataop keeps
                        ' the default value of Date and the expiry is counted from that.
                        Dim dataop As Date

                        If rsOP.RecordCount > 0 Then

                            dataop = IIf(IsDBNull(rsOP.Fields("DataOP").Value) = True, Nothing, rsOP.Fields("DataOP").Value)

                        End If

                        rsOP.Close()
                        rsOP = Nothing

                        Dim valordata As Date

                        ' tempovalidade and tipovalidade come from the product row, and an earlier
                        ' "validade" row may already have changed tipovalidade to "meses". For
                        ' example, DataOP 10 March 08:00 with tempovalidade 2 and "anos" gives 10
                        ' March two years later; with "horas" it gives 10:00 the same day.
                        If tipovalidade = "horas" Then

                            valordata = dataop.AddHours(tempovalidade)

                        ElseIf tipovalidade = "dias" Then

                            valordata = dataop.AddDays(tempovalidade)

                        ElseIf tipovalidade = "meses" Then

                            valordata = dataop.AddMonths(tempovalidade)

                        ElseIf tipovalidade = "anos" Then

                            valordata = dataop.AddYears(tempovalidade)

                        Else

                            ' An empty or unknown unit counts as months, as in the product rows.
                            tipovalidade = "meses"

                            valordata = dataop.AddMonths(tempovalidade)

                        End If


                        If strformatdata <> "" Then

                            C1F2(xx, "dados") = Format(valordata, strformatdata)
                            ' valororig keeps the full Date with its time, whatever format the
                            ' text uses.
                            C1F2(xx, "valororig") = valordata

                        Else

                            C1F2(xx, "dados") = Format(valordata, "d")
                            C1F2(xx, "valororig") = valordata

                        End If

                    End If

                    ' Runs for every "producao" row. A matching order extra attribute overwrites
                    ' any value set above, including for "datahoraop" and "validade_op".
                    Try

                        rs2 = New ADODB.Recordset

                        ' Unlike the product lookup, this matches on internal name only and has no
                        ' fallback on the description.
                        strSQL = "SELECT OrdemProddadosadd.valortext,OrdemProddadosadd.valorInt,OrdemProddadosadd.valorDouble,OrdemProddadosadd.valorData,OrdemProddadosadd.valorlongtext,dadosadd.tipocampo,dadosadd.nomecampo FROM OrdemProddadosadd inner join dadosadd on" &
                            " OrdemProddadosadd.iddadosadd = dadosadd.iddadosadd where idOrdemProd = " & Str(eptIdOrdemProd) & " and dadosadd.nomecampo = '" & DoubleApice(nomecampo) & "'"

                        rs2.Open(strSQL, cn)

                        If rs2.RecordCount > 0 Then

                            ' Uses the same type mapping as the product extra attributes, reading
                            ' from OrdemProddadosadd. Here a null LongText gives "" in all three
                            ' cells.
                            tipocampo2 = IIf(IsDBNull(rs2.Fields("TipoCampo").Value) = True, "", rs2.Fields("TipoCampo").Value)

                            If tipocampo2 = "String" Then

                                C1F2(xx, "dados") = IIf(IsDBNull(rs2.Fields("ValorText").Value) = True, "", rs2.Fields("ValorText").Value)
                                C1F2(xx, "expressaopre") = IIf(IsDBNull(rs2.Fields("ValorText").Value) = True, "", rs2.Fields("ValorText").Value)
                                C1F2(xx, "valororig") = IIf(IsDBNull(rs2.Fields("ValorText").Value) = True, "", rs2.Fields("ValorText").Value)

                            ElseIf tipocampo2 = "DateTime" Then

                                If strformatdata <> "" Then

                                    C1F2(xx, "dados") = Format(IIf(IsDBNull(rs2.Fields("ValorData").Value) = True, Nothing, rs2.Fields("ValorData").Value), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs2.Fields("ValorData").Value) = True, Nothing, rs2.Fields("ValorData").Value), strformatdata)

                                Else

                                    C1F2(xx, "dados") = IIf(IsDBNull(rs2.Fields("ValorData").Value) = True, Nothing, rs2.Fields("ValorData").Value)
                                    C1F2(xx, "expressaopre") = IIf(IsDBNull(rs2.Fields("ValorData").Value) = True, Nothing, rs2.Fields("ValorData").Value)

                                End If
                                C1F2(xx, "valororig") = IIf(IsDBNull(rs2.Fields("ValorData").Value) = True, Nothing, rs2.Fields("ValorData").Value)

                            ElseIf tipocampo2 = "Int32" Then

                                If strformatdata <> "" Then

                                    C1F2(xx, "dados") = Format(IIf(IsDBNull(rs2.Fields("ValorInt").Value) = True, 0, rs2.Fields("ValorInt").Value), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs2.Fields("ValorInt").Value) = True, 0, rs2.Fields("ValorInt").Value), strformatdata)

                                Else

                                    C1F2(xx, "dados") = IIf(IsDBNull(rs2.Fields("ValorInt").Value) = True, 0, rs2.Fields("ValorInt").Value)
                                    C1F2(xx, "expressaopre") = IIf(IsDBNull(rs2.Fields("ValorInt").Value) = True, 0, rs2.Fields("ValorInt").Value)

                                End If
                                C1F2(xx, "valororig") = IIf(IsDBNull(rs2.Fields("ValorInt").Value) = True, 0, rs2.Fields("ValorInt").Value)

                            ElseIf tipocampo2 = "Double" Then

                                If strformatdata <> "" Then

                                    C1F2(xx, "dados") = Format(IIf(IsDBNull(rs2.Fields("ValorDouble").Value) = True, 0, rs2.Fields("ValorDouble").Value), strformatdata)
                                    C1F2(xx, "expressaopre") = Format(IIf(IsDBNull(rs2.Fields("ValorDouble").Value) = True, 0, rs2.Fields("ValorDouble").Value), strformatdata)

                                Else

                                    C1F2(xx, "dados") = IIf(IsDBNull(rs2.Fields("ValorDouble").Value) = True, 0, rs2.Fields("ValorDouble").Value)
                                    C1F2(xx, "expressaopre") = IIf(IsDBNull(rs2.Fields("ValorDouble").Value) = True, 0, rs2.Fields("ValorDouble").Value)

                                End If
                                C1F2(xx, "valororig") = IIf(IsDBNull(rs2.Fields("ValorDouble").Value) = True, 0, rs2.Fields("ValorDouble").Value)

                            ElseIf tipocampo2 = "LongText" Then

                                C1F2(xx, "dados") = IIf(IsDBNull(rs2.Fields("ValorLongText").Value) = True, "", rs2.Fields("ValorLongText").Value)
                                C1F2(xx, "expressaopre") = IIf(IsDBNull(rs2.Fields("ValorLongText").Value) = True, "", rs2.Fields("ValorLongText").Value)
                                C1F2(xx, "valororig") = IIf(IsDBNull(rs2.Fields("ValorLongText").Value) = True, "", rs2.Fields("ValorLongText").Value)

                            End If


                        Else

                            ' When no order attribute matched, the two computed names keep the
                            ' values set above, and any other name gets an empty dados.
                            If nomecampo = "datahoraop" Or nomecampo = "validade_op" Then

                            Else

                                C1F2(xx, "dados") = Nothing

                            End If

                        End If

                        rs2.Close()
                        rs2 = Nothing

                    Catch ex As Exception

                        ' A failure here clears dados even for "datahoraop" and "validade_op",
                        ' discarding the value computed above. No placeholder is written for order
                        ' rows.
                        C1F2(xx, "dados") = Nothing

                    End Try

                End If

            Next


        End If

        ' rs and the connection are closed whether or not the product was found.
        rs.Close()
        rs = Nothing

        cn.Close()
        cn = Nothing

    End Sub

#End Region

End Class
