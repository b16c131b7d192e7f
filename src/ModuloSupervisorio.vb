Imports System.Text

Module ModuloSupervisorio

    'Conexao com banco de dados (Configuracao.xml, secao Conexoes)
    Public vDataBaseTipo As String
    Public xIpServidor As String
    Public xUserServidor As String
    Public xBancoDeDados As String
    Public xPortaMySQL As String
    Public xDriverMySQL As String
    Public xPasswordMySQL As String
    Public vPastaEtiquetas As String
    Public vTerminalNome As String
    Public vSairConfig As Boolean
    Public vIsSelvoto As Boolean
    Public vSerialNumerico As Integer
    Public vTolPesoVar As Double
    Public vUnidadeLog As Integer
    Public vIsConvertZPL As Integer
    Public vISCarlValentin As Integer
    Public apenasImpressao As Boolean

    'Placa de I/O e CLP
    Public xEntradas(16) As Boolean
    Public xSaidas(16) As Boolean
    Public serialPort3 As New System.IO.Ports.SerialPort
    Public vIsPortaSerialPlaca As Integer
    Public vPortaSerialPlaca As String
    Public vSpeedSerialPlaca As Integer
    Public vIpCLP As String
    Public vPortaCLP As Integer
    Public IPCLP As String
    Public vAddressEntradaCLP As Integer
    Public vAddressSaidaCLP As Integer
    Public isCLPS71200 As Integer
    Public TempoPulsoCLP As Integer
    Public vCoilsPLC As Object

    'Utente e estacao
    Public vUtente As String
    Public vNivel As Integer
    Public vIsBalancaUDP As Integer
    Public vIsNewSerial As Integer
    Public vIsCriarEtiquetaMecalux As Integer
    Public vPastaMecalux As String
    Public vXMLPalletIncompleto As String
    Public vZPLEtiquetaPallet As String
    Public vCabecalhoZPL As String
    Public vBoolBalancaDadosFixos As Boolean
    Public vIpBalanca As String
    Public vPortaBalanca As Integer
    Public VisMecaLux As Integer
    Public TagDigEan13 As String
    Public GerarDigitoEan13 As Boolean

    'Producao manual (FrmProducaoManual) e pallet escolhido (FrmSelecionaPallet)
    Public vPesoManual As Double
    Public vQuantManual As Integer
    Public vQuantMaxManual As Integer
    Public vIsPrinterManual As Integer
    Public vPrinterManual As String
    Public vPrinterManualIP As String
    Public vPrinterManualPorta As Integer
    Public vPrinterSoloPallet As Integer
    Public vIdPalletSelecionado As Long

    Private Const SQLUltimoRG As String = "select max(Etiqueta) as Ultimo from (select Etiqueta from Producao union all select Etiqueta from ProducaoArc) t where Etiqueta like ?"
    Private Const SQLUltimoPallet As String = "select max(RGPallet) as Ultimo from Pallet where RGPallet like ?"

    ''' <summary>
    ''' Opens a connection with the same strings FrmIngresso_Load tests. Throws if it cannot connect.
    ''' </summary>
    Public Function ConectarDB() As ADODB.Connection
        Dim con As New ADODB.Connection
        If vDataBaseTipo = "SQLServer" Then
            con.ConnectionString = "Provider=" & xDriverMySQL & ";Data Source=" & xIpServidor & ";Initial Catalog=" & xBancoDeDados &
                ";User Id=" & xUserServidor & ";Password=" & xPasswordMySQL & ";"
        Else
            con.ConnectionString = "Driver=" & xDriverMySQL & ";port=" & xPortaMySQL & ";server=" & xIpServidor & ";uid=" & xUserServidor &
                ";password=" & xPasswordMySQL & ";"
        End If
        con.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        con.Open()
        If vDataBaseTipo <> "SQLServer" Then con.DefaultDatabase = xBancoDeDados
        Return con
    End Function

    'Executa o SQL com os valores como parametros (?)
    Public Function Consulta(con As ADODB.Connection, sql As String, ParamArray valores() As Object) As ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = sql
        Return cmd.Execute(, valores)
    End Function

    Public Function DoubleApice(xString As Object) As String
        Return New Serv().DoubleApice(xString)
    End Function

    ''' <summary>
    ''' Text between the first inicio and the next fim after it, or "" if either is missing.
    ''' </summary>
    Public Function GetEntrePalavras(texto As String, inicio As String, fim As String) As String
        Dim i As Integer = texto.IndexOf(inicio)
        If i < 0 Then Return ""
        i += inicio.Length
        Dim f As Integer = texto.IndexOf(fim, i)
        If f < 0 Then Return ""
        Return texto.Substring(i, f - i)
    End Function

    ''' <summary>
    ''' Output letter to its xSaidas index: "A" (or "a") = 1 ... "O" = 15, "P" = 16.
    ''' </summary>
    Public Function TransformaSaida(saida As String) As Integer
        Return Asc(saida.ToUpper) - Asc("A") + 1
    End Function

    Public Function IsCampo(campo As String, tabela As String) As Boolean
        Dim con As ADODB.Connection = ConectarDB()
        Dim sql As String = "select column_name from information_schema.columns where table_name = ? and column_name = ?"
        If vDataBaseTipo <> "SQLServer" Then sql &= " and table_schema = database()"
        Dim rs As ADODB.Recordset = Consulta(con, sql, tabela, campo)
        IsCampo = Not rs.EOF
        rs.Close()
        con.Close()
    End Function

    ''' <summary>
    ''' Day of the year (1 January = 1) when intervalo is "d".
    ''' </summary>
    Public Function GetDiasNoAno(data As Date, intervalo As String) As Integer
        Return DateDiff(intervalo, New Date(data.Year, 1, 1), data) + 1
    End Function

    ''' <summary>
    ''' Average seconds between the units produced on the day of data up to data; 0 with fewer than two.
    ''' </summary>
    Public Function GetMediaAplicacao(data As Date) As Integer
        Try
            Dim con As ADODB.Connection = ConectarDB()
            Dim rs As ADODB.Recordset = Consulta(con, "select count(*) as Qt, min(DataHora) as Inicio, max(DataHora) as Fim from Producao where DataHora >= ? and DataHora <= ?", data.Date, data)
            Dim qt As Integer = IIf(IsDBNull(rs.Fields("Qt").Value), 0, rs.Fields("Qt").Value)
            Dim media As Integer = 0
            If qt > 1 Then media = DateDiff(DateInterval.Second, rs.Fields("Inicio").Value, rs.Fields("Fim").Value) \ (qt - 1)
            rs.Close()
            con.Close()
            Return media
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' GS1 mod-10 check digit: weights 3,1,3,... from the rightmost digit.
    ''' </summary>
    Public Function GetDigitoVerificadorGS1(codigo As String) As String
        Dim soma As Integer = 0
        Dim peso As Integer = 3
        For i = codigo.Length To 1 Step -1
            soma += Val(Mid(codigo, i, 1)) * peso
            peso = 4 - peso
        Next
        Return ((10 - soma Mod 10) Mod 10).ToString
    End Function

    ''' <summary>
    ''' prefixo + (highest existing counter of that prefix + 1, digitos wide) + sufixo; "00000" on a database error.
    ''' </summary>
    Private Function ProximoSerial(sql As String, prefixo As String, digitos As Integer, Optional sufixo As String = "") As String
        Try
            Dim con As ADODB.Connection = ConectarDB()
            Dim rs As ADODB.Recordset = Consulta(con, sql, prefixo & New String("_"c, digitos) & sufixo)
            Dim n As Long = 0
            If Not rs.EOF Then
                If Not IsDBNull(rs.Fields("Ultimo").Value) Then n = CLng(Mid(rs.Fields("Ultimo").Value, prefixo.Length + 1, digitos))
            End If
            rs.Close()
            con.Close()
            Return prefixo & Format(n + 1, New String("0"c, digitos)) & sufixo
        Catch ex As Exception
            Return "00000"
        End Try
    End Function

    'RG da unidade: 19 caracteres, contador nas posicoes 13-19
    Public Function GetProgressivo(data As Date, tipo As Integer) As String
        Return ProximoSerial(SQLUltimoRG, Format(data, "yyyyMMdd") & Format(tipo, "0000"), 7)
    End Function

    'RG numerico de 9 digitos, unico em todas as linhas (o SSCC usa os ultimos 7)
    Public Function GetProgressivo09(idLinhaProd As Long, idTerminal As Integer) As String
        Return ProximoSerial(SQLUltimoRG, "", 9)
    End Function

    'RG de 13 caracteres: yyMMdd + linha + contador de 5 digitos (posicoes 9-13)
    Public Function GetProgressivo12(data As Date, idLinhaProd As Long) As String
        Return ProximoSerial(SQLUltimoRG, Format(data, "yyMMdd") & Format(idLinhaProd, "00"), 5)
    End Function

    'RG de 23 caracteres: yyyyMMdd + produto + contador de 5 digitos (posicoes 17-21) + tipo
    Public Function GetProgressivoGarritix(data As Date, tipo As Integer, idProduto As Object) As String
        Return ProximoSerial(SQLUltimoRG, Format(data, "yyyyMMdd") & Format(CLng(idProduto), "00000000"), 5, Format(tipo, "00"))
    End Function

    Public Function GetProgressivoGarritix2(data As Date, tipo As Integer, idProduto As Object) As String
        Return GetProgressivoGarritix(data, tipo, idProduto)
    End Function

    Public Function GetProgressivoPallet(data As Date, idLinha As Integer) As String
        Return ProximoSerial(SQLUltimoPallet, Format(data, "yyyyMMdd") & Format(idLinha, "0000"), 7)
    End Function

    'RG pallet de 9 digitos: yy + dia do ano + contador de 4 digitos
    Public Function GetProgressivoPallet_09(data As Date) As String
        Return ProximoSerial(SQLUltimoPallet, Format(data, "yy") & Format(GetDiasNoAno(data, "d"), "000"), 4)
    End Function

    'RG pallet de 12 digitos: yyMMdd + contador de 6 digitos
    Public Function GetProgressivoPallet_12(data As Date) As String
        Return ProximoSerial(SQLUltimoPallet, Format(data, "yyMMdd"), 6)
    End Function

    Public Sub RegistraLog(tipo As String, evento As String, descricao As String, utente As String)
        Try
            Dim con As ADODB.Connection = ConectarDB()
            Consulta(con, "insert into Logs (DataHora,Tipo,Evento,Descricao,Utente) values (?,?,?,?,?)", Now, tipo, evento, descricao, utente)
            con.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub RegistraRejeito(motivo As String, lido As String)
        Try
            Dim con As ADODB.Connection = ConectarDB()
            Consulta(con, "insert into Rejeitadas (DataHora,CodigoPequeno,MotivoRejeito) values (?,?,?)", Now, lido, motivo)
            con.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' RG check of a read label: NOT EXIST, JA VENDIDO, PALLET FECHADO, JA CONFERIDO, OP FECHADA (order status 3),
    ''' ERRO on a database error, else OK after marking it Conferido in Producao and Estoque.
    ''' </summary>
    Public Function ConfereRG(codigo As String) As String
        Try
            Dim con As ADODB.Connection = ConectarDB()
            Dim rs As ADODB.Recordset = Consulta(con, "select Producao.Conferido,Producao.Vendido,Producao.PalletFechado,OrdemProd.idStatusOP from Producao left join OrdemProd on OrdemProd.idOrdemProd = Producao.IdOrdemProd where Producao.Etiqueta = ?", codigo)
            ConfereRG = "OK"
            If rs.EOF Then
                ConfereRG = "NOT EXIST"
            ElseIf Val(rs.Fields("Vendido").Value & "") = 1 Then
                ConfereRG = "JA VENDIDO"
            ElseIf Val(rs.Fields("PalletFechado").Value & "") = 1 Then
                ConfereRG = "PALLET FECHADO"
            ElseIf Val(rs.Fields("Conferido").Value & "") = 1 Then
                ConfereRG = "JA CONFERIDO"
            ElseIf Val(rs.Fields("idStatusOP").Value & "") = 3 Then
                ConfereRG = "OP FECHADA"
            End If
            rs.Close()
            If ConfereRG = "OK" Then
                Consulta(con, "update Producao set LeituraBarcode = ?,DataHoraLeitura = ?,Conferido = 1 where Etiqueta = ?", codigo, Now, codigo)
                Consulta(con, "update Estoque set Conferido = 1 where Etiqueta = ?", codigo)
            End If
            con.Close()
        Catch ex As Exception
            Return "ERRO"
        End Try
    End Function

    ''' <summary>
    ''' Pallet label from the vZPLEtiquetaPallet template: 999999999999999999 = RGPallet as 18 digits,
    ''' @barcode@ = RGPallet, @quant@ = QtCaixas, @produto@ / @produto2@ as in BackPrinter, then every
    ''' campozpl of the grid replaced by its dados, as on the unit label.
    ''' </summary>
    Public Function CriaZPLPallet(idOrdemProd As Long, idPallet As Long, grid As C1.Win.C1FlexGrid.C1FlexGrid) As StringBuilder
        Dim sb As New StringBuilder(vZPLEtiquetaPallet)
        Dim con As ADODB.Connection = ConectarDB()
        Dim rs As ADODB.Recordset = Consulta(con, "select RGPallet,QtCaixas from Pallet where idPallet = ?", idPallet)
        If Not rs.EOF Then
            Dim rg As String = IIf(IsDBNull(rs.Fields("RGPallet").Value), "", rs.Fields("RGPallet").Value)
            sb.Replace("999999999999999999", rg.PadLeft(18, "0"c)).Replace("@barcode@", rg)
            sb.Replace("@quant@", IIf(IsDBNull(rs.Fields("QtCaixas").Value), "0", rs.Fields("QtCaixas").Value).ToString)
        End If
        rs.Close()
        rs = Consulta(con, "select Produtos.Codigo,Produtos.Descricao,Produtos.Descricao2 from OrdemProd inner join Produtos on Produtos.IdProduto = OrdemProd.IdProduto where OrdemProd.IdOrdemProd = ?", idOrdemProd)
        If Not rs.EOF Then
            sb.Replace("@produto@", IIf(IsDBNull(rs.Fields("Codigo").Value), "", rs.Fields("Codigo").Value) & " - " & IIf(IsDBNull(rs.Fields("Descricao").Value), "", rs.Fields("Descricao").Value))
            sb.Replace("@produto2@", IIf(IsDBNull(rs.Fields("Descricao2").Value), "", rs.Fields("Descricao2").Value))
        End If
        rs.Close()
        con.Close()
        For linha = 1 To grid.Rows.Count - 1
            If grid(linha, "campozpl") & "" <> "" Then sb.Replace(grid(linha, "campozpl"), grid(linha, "dados") & "")
        Next
        Return sb
    End Function

End Module
