Imports ADODB
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Records one label read as a Producao row and returns its new idProducao. It returns 0 when
    ''' the run is stopped, when the id cannot be read back, or when any step throws. Each call
    ''' opens its own connection and closes it on both the success and the error path. With only
    ''' code, temperature and serial given, the defaults record an unchecked read on applicator 1.
    ''' </summary>
    Private Function CarregaDados(ByVal eptCodigoLido As String, ByVal eptTemperatura As String, ByVal eptSerialLido As String, Optional ByVal eptConferido As Int32 = 0, Optional ByVal eptAplicador As Int32 = 1, Optional ByVal eptIdOrdemProd As Long = 0, Optional ByVal eptPeso As Double = 0, Optional ByVal eptCodZP As String = "", Optional ByVal eptIdProduto As Long = 0) As Long
        ' The button shows "Start" while production is stopped, so nothing is written and 0 comes
        ' back.
        If BtStart.Text = "Start" Then Return 0
        Dim vSQL As String = ""
        Dim eCn As Connection = Nothing
        Dim eRs As Recordset
        Dim vExpedido As Boolean = False
        Dim vIdProducao As Long
        Dim vAgora As Date = Now
        Try
            eCn = ConectarDB()
            ' This runs on every call, unread labels included, and sets the status before any row
            ' is written. It uses xIdOrdemProdSel, while the Producao rows below use
            ' eptIdOrdemProd.
            vSQL = "update OrdemProd set idstatusop = 2 where idOrdemProd = " & Str(xIdOrdemProdSel)
            eCn.Execute(vSQL)
            ' An unread label gets a minimal row with NoLeitura 1 and no temperature, weight,
            ' pallet or product. It also gets no label script row and no stock row.
            If eptCodigoLido = "NO LEIDO" Then
                vSQL = "insert into Producao (DataHora,Etiqueta,NoLeitura,SerialLido,IdOrdemProd,Quant,PalletFechado,Vendido,IdClientes,IdLocale,idTerminal,utente) values (" & _
                "'" & Format(vAgora, "yyyy-MM-dd HH:mm:ss") & "','" & DoubleApice(eptCodigoLido) & "',1,'NO LEIDO'," & Str(eptIdOrdemProd) & ",1,0,0,0,0," & xxTag & ",'" & DoubleApice(vUtente) & "')"
                eCn.Execute(vSQL)

                eRs = New Recordset

                ' This reads back the newest id for this terminal (xxTag). The SQL Server form
                ' differs only in using top 1 instead of limit 1, and any other database type
                ' falls back to the MySQL form.
                If vDataBaseTipo = "MySQL" Then
                    vSQL = "select idProducao from producao where idTerminal = " & xxTag & " order by idProducao desc limit 1"
                ElseIf vDataBaseTipo = "SQLServer" Then
                    vSQL = "select top 1 idProducao from producao where idTerminal = " & xxTag & " order by idProducao desc"
                Else
                    vSQL = "select idProducao from producao where idTerminal = " & xxTag & " order by idProducao desc limit 1"
                End If

                eRs.Open(vSQL, eCn, CursorTypeEnum.adOpenKeyset)
                If eRs.RecordCount > 0 Then
                    ' A null id becomes 0, and the caller receives that 0 as the result.
                    vIdProducao = IIf(IsDBNull(eRs.Fields("idProducao").Value), 0, eRs.Fields("idProducao").Value)
                Else
                    vIdProducao = 0
                End If
                eRs.Close()
                eRs = Nothing
            Else

                ' The temperature is checked before any insert is built. Text such as "abc" or
                ' "NaN" throws, and the handler then returns 0, after the order status update has
                ' already run.
                Dim vTemperatura As String = NumeroSQL(eptTemperatura)

                ' QtEmbalagem is xQtEmbalagem only when stock movement is 1 and xEmbalagemProd is
                ' not 0. In every other case it is stored as 1, and the three statements are
                ' otherwise alike.
                If xIsMovEstoque = 1 Then
                    If xEmbalagemProd = 0 Then
                        vSQL = "insert into Producao (DataHora,Etiqueta,Temperatura,SerialLido,Conferido,Aplicador,IdOrdemProd,QtEmbalagem,IdPallet,PesoBalanca,IdProduto,Quant,PalletFechado,Vendido,IdClientes,IdLocale,idTerminal,utente) values (" & _
                    "'" & Format(vAgora, "yyyy-MM-dd HH:mm:ss") & "','" & DoubleApice(eptCodigoLido) & "'," & vTemperatura & ",'" & DoubleApice(eptSerialLido) & "'," & Str(eptConferido) & "," & Str(eptAplicador) & "," & Str(eptIdOrdemProd) & "," & Str(1) & "," & Str(xIdPalletSel) & "," & Str(eptPeso) & "," & Str(eptIdProduto) & ",1,0,0,0," & Str(xxIdLocale) & "," & xxTag & ",'" & DoubleApice(vUtente) & "')"
                    Else
                        vSQL = "insert into Producao (DataHora,Etiqueta,Temperatura,SerialLido,Conferido,Aplicador,IdOrdemProd,QtEmbalagem,IdPallet,PesoBalanca,IdProduto,Quant,PalletFechado,Vendido,IdClientes,IdLocale,idTerminal,utente) values (" & _
                    "'" & Format(vAgora, "yyyy-MM-dd HH:mm:ss") & "','" & DoubleApice(eptCodigoLido) & "'," & vTemperatura & ",'" & DoubleApice(eptSerialLido) & "'," & Str(eptConferido) & "," & Str(eptAplicador) & "," & Str(eptIdOrdemProd) & "," & Str(xQtEmbalagem) & "," & Str(xIdPalletSel) & "," & Str(eptPeso) & "," & Str(eptIdProduto) & ",1,0,0,0," & Str(xxIdLocale) & "," & xxTag & ",'" & DoubleApice(vUtente) & "')"
                    End If
                Else
                    vSQL = "insert into Producao (DataHora,Etiqueta,Temperatura,SerialLido,Conferido,Aplicador,IdOrdemProd,QtEmbalagem,IdPallet,PesoBalanca,IdProduto,Quant,PalletFechado,Vendido,IdClientes,IdLocale,idTerminal,utente) values (" & _
                    "'" & Format(vAgora, "yyyy-MM-dd HH:mm:ss") & "','" & DoubleApice(eptCodigoLido) & "'," & vTemperatura & ",'" & DoubleApice(eptSerialLido) & "'," & Str(eptConferido) & "," & Str(eptAplicador) & "," & Str(eptIdOrdemProd) & "," & Str(1) & "," & Str(xIdPalletSel) & "," & Str(eptPeso) & "," & Str(eptIdProduto) & ",1,0,0,0," & Str(xxIdLocale) & "," & xxTag & ",'" & DoubleApice(vUtente) & "')"
                End If

                eCn.Execute(vSQL)

                eRs = New Recordset

                ' The id this connection's insert just made, whatever other terminals insert meanwhile.
                If vDataBaseTipo = "MySQL" Then
                    vSQL = "select LAST_INSERT_ID() as idProducao"
                ElseIf vDataBaseTipo = "SQLServer" Then
                    vSQL = "select @@IDENTITY as idProducao"
                Else
                    vSQL = "select LAST_INSERT_ID() as idProducao"
                End If

                eRs.Open(vSQL, eCn, CursorTypeEnum.adOpenKeyset)
                If eRs.RecordCount > 0 Then
                    vIdProducao = IIf(IsDBNull(eRs.Fields("idProducao").Value), 0, eRs.Fields("idProducao").Value)
                Else
                    vIdProducao = 0
                End If
                eRs.Close()
                eRs = Nothing

                ' The label script is keyed by the id just read, so when that id came back as 0
                ' the script row is still written with idproducao 0.
                vSQL = "insert into producaotempzpl (idproducao,CodZPL) values (" & Str(vIdProducao) & ",'" & DoubleApice(eptCodZP) & "')"
                eCn.Execute(vSQL)


                ' The stock row uses a fresh Now, so its time can differ slightly from the
                ' Producao row. Its product comes from the product combo, not from eptIdProduto.
                ' When vIsConfereRG is 1 the Conferido column is left out; otherwise Conferido 1
                ' is written.
                If vIsEstocar = 1 Then
                    If vIsConfereRG = 1 Then
                        vSQL = "insert into Estoque (datahora,Etiqueta,Peso,IdProduto,IdLocale,idPallet,Quant) values ('" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','" & DoubleApice(eptCodigoLido) & "'," & Str(eptPeso) & "," & DirectCast(CbProduto.SelectedItem, CaricaCombo).Valor & "," & Str(xxIdLocale) & "," & Str(xIdPalletSel) & ",1)"
                    Else
                        vSQL = "insert into Estoque (datahora,Etiqueta,Peso,IdProduto,IdLocale,idPallet,Conferido,Quant) values ('" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','" & DoubleApice(eptCodigoLido) & "'," & Str(eptPeso) & "," & DirectCast(CbProduto.SelectedItem, CaricaCombo).Valor & "," & Str(xxIdLocale) & "," & Str(xIdPalletSel) & ",1,1)"
                    End If
                    eCn.Execute(vSQL)
                End If

            End If

            eCn.Close()
            eCn = Nothing
            Return vIdProducao
        Catch ex As Exception
            ' The message is shown and 0 returned, and statements already executed stay applied.
            LblError.Text = ex.Message
            If IsNothing(eCn) = False Then
                eCn.Close()
                eCn = Nothing
                Return 0
            Else
                Return 0
            End If
        End Try
    End Function

    ''' <summary>
    ''' This turns text into an invariant-culture number literal for SQL. For example, "36.5" gives
    ''' 36.5 and "1e3" gives 1000. A comma decimal such as "36,5" is rejected, because the float
    ''' style used here allows no thousands separator.
    ''' </summary>
    Private Function NumeroSQL(ByVal eptValor As String) As String
        Dim vValor As Double
        ' Text such as "NaN" or "Infinity" parses successfully, so those values are rejected here
        ' explicitly, since they would not form a numeric literal.
        If Not Double.TryParse(eptValor, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, vValor) OrElse Double.IsNaN(vValor) OrElse Double.IsInfinity(vValor) Then
            Throw New FormatException(eptValor)
        End If
        ' The "R" format keeps enough digits that the value reads back as the same double.
        Return vValor.ToString("R", System.Globalization.CultureInfo.InvariantCulture)
    End Function


End Class
