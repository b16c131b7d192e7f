' Loads one station's configuration from the database into FrmMain's form-level fields and
' controls. GetConfiguracao reads a single OpcoesForm row by id, then uses the printer, scale and
' reader ids found there to read one row each from printers, balancas and Leitores. All queries
' share one ADODB connection, which is opened at the start and closed at the end. Results land in
' shared fields such as vIpZebra1, vPortaBalanca and vIsIPBarcode. Some values go straight into
' controls (caption, Num1, Num2, group box sizes), so the controls must already exist when this
' runs, and the method may start timerS71200.
Imports ADODB

Imports System.Net.Sockets
Imports S7.Net

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads configuration row eptIdOpcoesForm and every device it references. Str turns the id
    ''' into text with a leading space for non-negative values (Str(5) gives " 5"), which the SQL
    ''' text tolerates. Whenever a lookup finds no row, the fields it would set keep whatever values
    ''' they already held.
    ''' </summary>
    Private Sub GetConfiguracao(ByVal eptIdOpcoesForm As Integer)
        Dim CnnED As ADODB.Connection
        Dim rst As ADODB.Recordset
        Dim SQLStatment As String
        Dim vIdPrinter1 As Integer
        Dim vIdPrinter2 As Integer
        Dim vIdBalanca As Integer
        Dim vIdPrinterPallet As Integer
        Dim vIdLeitor1 As Integer
        Dim vIdLeitor2 As Integer
        Dim vTipoProducao As String

        ' This one connection serves all six queries and is closed only at the end of the method.
        CnnED = ModuloSupervisorio.ConectarDB()
        rst = New Recordset
        SQLStatment = "select * from OpcoesForm where idOpcoesForm = " & Str(eptIdOpcoesForm)
        ' A keyset cursor is used so that RecordCount reports the real row count. A forward-only
        ' cursor would report -1, and the checks below would then treat a found row as missing.
        rst.Open(SQLStatment, CnnED, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        ' With no matching row, the local device ids stay 0, so each later lookup queries id 0.
        ' vConferirPeso also keeps its previous value for the layout switch below.
        If rst.RecordCount > 0 Then
            ' Every column follows the same pattern: a database NULL becomes "" or 0, and any
            ' other value is converted implicitly to the target's type.
            Me.Text = IIf(IsDBNull(rst.Fields("Texto").Value) = True, "", rst.Fields("Texto").Value)
            vIsMonitorExterno = IIf(IsDBNull(rst.Fields("MonitorExterno").Value) = True, 0, rst.Fields("MonitorExterno").Value)
            vIdLinhaProd = IIf(IsDBNull(rst.Fields("IdLinhaProd").Value) = True, 0, rst.Fields("IdLinhaProd").Value)

            vIdPrinter1 = IIf(IsDBNull(rst.Fields("IdPrinter1").Value) = True, 0, rst.Fields("IdPrinter1").Value)
            vIdPrinter2 = IIf(IsDBNull(rst.Fields("IdPrinter2").Value) = True, 0, rst.Fields("IdPrinter2").Value)
            vIdPrinterPallet = IIf(IsDBNull(rst.Fields("IdPrinterPallet").Value) = True, 0, rst.Fields("IdPrinterPallet").Value)

            vIdBalanca = IIf(IsDBNull(rst.Fields("IdBalanca").Value) = True, 0, rst.Fields("IdBalanca").Value)

            vIdLeitor1 = IIf(IsDBNull(rst.Fields("IdLeitor1").Value) = True, 0, rst.Fields("IdLeitor1").Value)
            vIdLeitor2 = IIf(IsDBNull(rst.Fields("IdLeitor2").Value) = True, 0, rst.Fields("IdLeitor2").Value)

            vTipoProducao = IIf(IsDBNull(rst.Fields("TipoProducao").Value) = True, "", rst.Fields("TipoProducao").Value)
            vIsRejeitoLeitor = IIf(IsDBNull(rst.Fields("SaidaRejeito").Value) = True, 0, rst.Fields("SaidaRejeito").Value)
            vAtrasoRejeito = IIf(IsDBNull(rst.Fields("AtrasoRejeito").Value) = True, 0, rst.Fields("AtrasoRejeito").Value)
            vTempoRejeito = IIf(IsDBNull(rst.Fields("TempoRejeito").Value) = True, 0, rst.Fields("TempoRejeito").Value)
            vTempoBigBag = IIf(IsDBNull(rst.Fields("TempoBigBag").Value) = True, 0, rst.Fields("TempoBigBag").Value)
            ' DivisorBag goes straight into the Num1 control rather than into a field, so the
            ' operator sees it and can change it.
            Num1.Value = IIf(IsDBNull(rst.Fields("DivisorBag").Value) = True, 0, rst.Fields("DivisorBag").Value)

            vAtrasoBigBag = IIf(IsDBNull(rst.Fields("AtrasoBigBag").Value) = True, 0, rst.Fields("AtrasoBigBag").Value)

            Num2.Value = IIf(IsDBNull(rst.Fields("DivisorBalanca50KG").Value) = True, 0, rst.Fields("DivisorBalanca50KG").Value)

            vAtrasoSinalizador = IIf(IsDBNull(rst.Fields("AtrasoSinalizador").Value) = True, 0, rst.Fields("AtrasoSinalizador").Value)
            vTempoSinalizador = IIf(IsDBNull(rst.Fields("TempoSinalizador").Value) = True, 0, rst.Fields("TempoSinalizador").Value)

            ' Whatever is loaded here is overwritten a few steps later by the SinalTrigger test,
            ' so this column has no lasting effect.
            vIsProducaoBalanca = IIf(IsDBNull(rst.Fields("IsProducaoBalanca").Value) = True, 0, rst.Fields("IsProducaoBalanca").Value)
            vIsControlaPeso = IIf(IsDBNull(rst.Fields("IsControlaPeso").Value) = True, 0, rst.Fields("IsControlaPeso").Value)
            vIsConfereRG = IIf(IsDBNull(rst.Fields("IsConfereRG").Value) = True, 0, rst.Fields("IsConfereRG").Value)

            xSaidaLigada = IIf(IsDBNull(rst.Fields("SaidaAtiva").Value) = True, "", rst.Fields("SaidaAtiva").Value)
            xxTrigger = IIf(IsDBNull(rst.Fields("SinalTrigger").Value) = True, "", rst.Fields("SinalTrigger").Value)
            xSaidaSinalizador = IIf(IsDBNull(rst.Fields("SaidaSinalizador").Value) = True, "", rst.Fields("SaidaSinalizador").Value)

            ' If short-circuits, unlike IIf, so the "= 0" comparison runs only on a non-null
            ' value. NULL and 0 both give False, and any other number gives True.
            vConferirPeso = If(IsDBNull(rst.Fields("conferir_peso").Value) = True, False, IIf(rst.Fields("conferir_peso").Value = 0, False, True))

        End If
        rst.Close()
        rst = Nothing
        ' With weight checking on, the grid shrinks from 290 to 130 inside a box reduced from 312
        ' to 151, and the weight FIFO box and clear-queue button become visible. With it off, the
        ' larger sizes return and both are hidden.
        If vConferirPeso = True Then
            gbC1F8.Height = 151
            C1F8.Height = 130
            gbFIFOPeso.Visible = True
            btnLimparFila.Visible = True
        Else
            gbC1F8.Height = 312
            C1F8.Height = 290
            gbFIFOPeso.Visible = False
            btnLimparFila.Visible = False
        End If

        ' Option 0 and any unrecognised value both leave the reject output empty. Options 1 to 15
        ' map to A through O.
        If vIsRejeitoLeitor = 0 Then
            vSaidaRejeito = ""
        ElseIf vIsRejeitoLeitor = 1 Then
            vSaidaRejeito = "A"
        ElseIf vIsRejeitoLeitor = 2 Then
            vSaidaRejeito = "B"
        ElseIf vIsRejeitoLeitor = 3 Then
            vSaidaRejeito = "C"
        ElseIf vIsRejeitoLeitor = 4 Then
            vSaidaRejeito = "D"
        ElseIf vIsRejeitoLeitor = 5 Then
            vSaidaRejeito = "E"
        ElseIf vIsRejeitoLeitor = 6 Then
            vSaidaRejeito = "F"
        ElseIf vIsRejeitoLeitor = 7 Then
            vSaidaRejeito = "G"
        ElseIf vIsRejeitoLeitor = 8 Then
            vSaidaRejeito = "H"
        ElseIf vIsRejeitoLeitor = 9 Then
            vSaidaRejeito = "I"
        ElseIf vIsRejeitoLeitor = 10 Then
            vSaidaRejeito = "J"
        ElseIf vIsRejeitoLeitor = 11 Then
            vSaidaRejeito = "K"
        ElseIf vIsRejeitoLeitor = 12 Then
            vSaidaRejeito = "L"
        ElseIf vIsRejeitoLeitor = 13 Then
            vSaidaRejeito = "M"
        ElseIf vIsRejeitoLeitor = 14 Then
            vSaidaRejeito = "N"
        ElseIf vIsRejeitoLeitor = 15 Then
            vSaidaRejeito = "O"
        Else
            vSaidaRejeito = ""
        End If

        ' Production by scale depends only on an exact, case-sensitive match of the trigger text
        ' "Balanca". "Balanca Dados Fixos" or NULL (loaded as "") gives 0.
        If xxTrigger = "Balanca" Then
            vIsProducaoBalanca = 1
        Else
            vIsProducaoBalanca = 0
        End If

        ' The S7-1200 polling timer starts only for the two CLP-driven trigger texts, and only
        ' when isCLPS71200 is 1. Or evaluates both sides, which is harmless here.
        If (xxTrigger = "Entrada CLP" Or xxTrigger = "Balanca Dados Fixos") And isCLPS71200 = 1 Then
            timerS71200.Start()
        End If

        'PRINTER 1
        Dim tipoPrinter As String

        rst = New Recordset
        ' vIdPrinter1 is 0 when the column was NULL. If no printer has that id, every printer-1
        ' field is left untouched.
        SQLStatment = "select * from printers where idPrinter = " & Str(vIdPrinter1)
        rst.Open(SQLStatment, CnnED, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If rst.RecordCount > 0 Then
            tipoPrinter = IIf(IsDBNull(rst.Fields("TipoPrinter").Value) = True, "", rst.Fields("TipoPrinter").Value)

            ' "Rede" means a network printer addressed by IP and port, with port 9100 when the
            ' column is NULL. Any other type, including NULL, uses a Windows printer name. The
            ' fields of the mode not chosen keep their previous contents.
            If tipoPrinter = "Rede" Then
                vPrinterDireta = 1
                vIpZebra1 = IIf(IsDBNull(rst.Fields("IP").Value) = True, "", rst.Fields("IP").Value)
                vPortaZebra1 = IIf(IsDBNull(rst.Fields("Porta").Value) = True, 9100, rst.Fields("Porta").Value)
            Else
                vPrinterZebra1 = IIf(IsDBNull(rst.Fields("PrinterWindows").Value) = True, "", rst.Fields("PrinterWindows").Value)
                vPrinterDireta = 0
            End If

        End If

        rst.Close()
        rst = Nothing

        'PRINTER 2
        rst = New Recordset
        ' Same scheme as printer 1, writing the fields that end in 2 and the vPrinterDireta2 flag.
        SQLStatment = "select * from printers where idPrinter = " & Str(vIdPrinter2)
        rst.Open(SQLStatment, CnnED, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If rst.RecordCount > 0 Then
            tipoPrinter = IIf(IsDBNull(rst.Fields("TipoPrinter").Value) = True, "", rst.Fields("TipoPrinter").Value)

            If tipoPrinter = "Rede" Then
                vPrinterDireta2 = 1
                vIpZebra2 = IIf(IsDBNull(rst.Fields("IP").Value) = True, "", rst.Fields("IP").Value)
                vPortaZebra2 = IIf(IsDBNull(rst.Fields("Porta").Value) = True, 9100, rst.Fields("Porta").Value)
            Else
                vPrinterZebra2 = IIf(IsDBNull(rst.Fields("PrinterWindows").Value) = True, "", rst.Fields("PrinterWindows").Value)
                vPrinterDireta2 = 0
            End If
        End If
        rst.Close()
        rst = Nothing

        'PRINTER PALLET
        rst = New Recordset
        ' Same scheme again for the pallet label printer, writing the Pallet fields.
        SQLStatment = "select * from printers where idPrinter = " & Str(vIdPrinterPallet)
        rst.Open(SQLStatment, CnnED, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If rst.RecordCount > 0 Then
            tipoPrinter = IIf(IsDBNull(rst.Fields("TipoPrinter").Value) = True, "", rst.Fields("TipoPrinter").Value)
            If tipoPrinter = "Rede" Then
                vPrinterDiretaPallet = 1
                vIpZebraPallet = IIf(IsDBNull(rst.Fields("IP").Value) = True, "", rst.Fields("IP").Value)
                vPortaZebraPallet = IIf(IsDBNull(rst.Fields("Porta").Value) = True, 9100, rst.Fields("Porta").Value)
            Else
                vPrinterZebraPallet = IIf(IsDBNull(rst.Fields("PrinterWindows").Value) = True, "", rst.Fields("PrinterWindows").Value)
                vPrinterDiretaPallet = 0
            End If
        End If
        rst.Close()
        rst = Nothing

        ' Scale id 0 means no scale at all: no query runs, and apart from IsBalancaPresente every
        ' scale field keeps its value.
        If vIdBalanca = 0 Then
            IsBalancaPresente = 0
        Else
            IsBalancaPresente = 1

            'BALANCA
            Dim tipoBalanca As String
            Dim tipoCom As String
            Dim tipoSocket As String

            rst = New Recordset
            SQLStatment = "select * from balancas where idBalanca = " & Str(vIdBalanca)
            rst.Open(SQLStatment, CnnED, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
            If rst.RecordCount > 0 Then
                tipoSocket = IIf(IsDBNull(rst.Fields("tipoSocket").Value) = True, "", rst.Fields("tipoSocket").Value)
                ' The socket type is also stored in the form field tipoSocketBalanca so other code
                ' can read it after this method returns.
                tipoSocketBalanca = tipoSocket
                tipoCom = IIf(IsDBNull(rst.Fields("TipoCom").Value) = True, "", rst.Fields("TipoCom").Value)
                tipoBalanca = IIf(IsDBNull(rst.Fields("TipoBalanca").Value) = True, "", rst.Fields("TipoBalanca").Value)
                vStringaBalancaIni = IIf(IsDBNull(rst.Fields("StringaINI").Value) = True, "", rst.Fields("StringaINI").Value)
                vStringaBalancaFin = IIf(IsDBNull(rst.Fields("StringaFIN").Value) = True, "", rst.Fields("StringaFIN").Value)

                ' "Rede" selects a TCP scale, with port 9100 when NULL. Any other value selects
                ' serial, clears the IP and port, and defaults the port name to "COM1" and the
                ' speed to the text "9600".
                If tipoCom = "Rede" Then
                    vIsIPBalanca = 1
                    vIsPortaSerialBalanca = 0
                    vIpBalanca = IIf(IsDBNull(rst.Fields("IP").Value) = True, "", rst.Fields("IP").Value)
                    vPortaBalanca = IIf(IsDBNull(rst.Fields("Porta").Value) = True, 9100, rst.Fields("Porta").Value)
                Else
                    vIsPortaSerialBalanca = 1
                    vIsIPBalanca = 0
                    vIpBalanca = ""
                    vPortaBalanca = 0
                    vPortaSerialBalanca = IIf(IsDBNull(rst.Fields("PortaSerial").Value) = True, "COM1", rst.Fields("PortaSerial").Value)
                    vSpeedSerialBalanca = IIf(IsDBNull(rst.Fields("PortaSpeed").Value) = True, "9600", rst.Fields("PortaSpeed").Value)
                    ' DataBits, Parity and StopBits default to 0 when NULL; how 0 is applied is up
                    ' to the code that opens the port.
                    vBalancaSerialDataBitsBalanca = IIf(IsDBNull(rst.Fields("DataBits").Value) = True, 0, rst.Fields("DataBits").Value)
                    vBalancaSerialParityBalanca = IIf(IsDBNull(rst.Fields("Parity").Value) = True, 0, rst.Fields("Parity").Value)
                    vBalancaSerialStopBitsBalanca = IIf(IsDBNull(rst.Fields("StopBits").Value) = True, 0, rst.Fields("StopBits").Value)
                End If
                ' When the column is NULL, the weight unit text defaults to "Gramas".
                vTipoPeso = IIf(IsDBNull(rst.Fields("pesagem").Value) = True, "Gramas", rst.Fields("pesagem").Value)
                ' The scale type decides which connection flag stays set. "Dinamica" leaves
                ' vIsPortaSerialBalanca as the Rede/serial branch set it. "Estatica" and "Big-Bag"
                ' copy the current port and speed into their own fields, raise their own flag and
                ' clear the generic serial flag. For example, Estatica on serial "COM3" yields
                ' vPortaSerialBalanca50KG = "COM3", vIsPortaSerialBalanca50KG = 1 and
                ' vIsPortaSerialBalanca = 0. "Sacaria" sets only the intermittent flag. Any other
                ' text clears all four flags.
                If tipoBalanca = "Dinamica" Then
                    vIsBalancaIntermitente = 0
                    vIsPortaSerialBag = 0
                    vIsPortaSerialBalanca50KG = 0
                    vIsPortaSerialBag = 0
                    vIsBalancaIntermitente = 0
                ElseIf tipoBalanca = "Estatica" Then
                    ' The copy reads vPortaSerialBalanca and vSpeedSerialBalanca as they stand
                    ' now, so on a serial scale these are the values loaded just above.
                    vPortaSerialBalanca50KG = vPortaSerialBalanca
                    vIsPortaSerialBalanca = 0
                    vIsPortaSerialBalanca50KG = 1
                    vSpeedSerialBalanca50KG = vSpeedSerialBalanca
                    vIsBalancaIntermitente = 0
                    vIsPortaSerialBag = 0
                ElseIf tipoBalanca = "Big-Bag" Then
                    vIsPortaSerialBag = 1
                    vIsPortaSerialBalanca = 0
                    vPortaSerialBag = vPortaSerialBalanca
                    vSpeedSerialBag = vSpeedSerialBalanca
                    vIsPortaSerialBalanca50KG = 0
                    vIsBalancaIntermitente = 0
                ElseIf tipoBalanca = "Sacaria" Then
                    vIsPortaSerialBag = 0
                    vIsBalancaIntermitente = 1
                    vIsPortaSerialBalanca50KG = 0
                    vIsPortaSerialBalanca = 0
                Else
                    vIsBalancaIntermitente = 0
                    vIsPortaSerialBalanca50KG = 0
                    vIsPortaSerialBag = 0
                    vIsPortaSerialBalanca = 0
                End If
            End If
            rst.Close()
            rst = Nothing
        End If

        'LEITOR1
        Dim tipoComBarcode As String
        rst = New Recordset
        ' Unlike the scale, reader 1 has no zero check, so id 0 is still queried and simply
        ' matches no row.
        SQLStatment = "select * from Leitores where idLeitor = " & Str(vIdLeitor1)
        rst.Open(SQLStatment, CnnED, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If rst.RecordCount > 0 Then
            tipoComBarcode = IIf(IsDBNull(rst.Fields("TipoCom").Value) = True, "", rst.Fields("TipoCom").Value)

            ' "Rede" means a TCP reader, with port 9100 when NULL. Anything else means serial,
            ' defaulting to "COM1" and the numeric speed 9600. The fields of the other mode are
            ' not cleared.
            If tipoComBarcode = "Rede" Then
                vIsIPBarcode = 1
                vIsPortaSerialBarcode = 0
                vIPBarcode = IIf(IsDBNull(rst.Fields("IP").Value) = True, "", rst.Fields("IP").Value)
                vPortaIPBarcode = IIf(IsDBNull(rst.Fields("Porta").Value) = True, 9100, rst.Fields("Porta").Value)
            Else
                vIsIPBarcode = 0
                vIsPortaSerialBarcode = 1
                vPortaSerialBarcode = IIf(IsDBNull(rst.Fields("PortaSerial").Value) = True, "COM1", rst.Fields("PortaSerial").Value)
                vSpeedSerialBarcode = IIf(IsDBNull(rst.Fields("PortaSpeed").Value) = True, 9600, rst.Fields("PortaSpeed").Value)
                vLeitorSerialDataBitsBalanca = IIf(IsDBNull(rst.Fields("DataBits").Value) = True, 0, rst.Fields("DataBits").Value)
                vLeitorSerialParityBalanca = IIf(IsDBNull(rst.Fields("Parity").Value) = True, 0, rst.Fields("Parity").Value)
                vLeitorSerialStopBitsBalanca = IIf(IsDBNull(rst.Fields("StopBits").Value) = True, 0, rst.Fields("StopBits").Value)
            End If
        End If
        rst.Close()
        rst = Nothing

        rst = New Recordset
        ' The second reader follows the same rules, writing the fields that end in 2.
        SQLStatment = "select * from Leitores where idLeitor = " & Str(vIdLeitor2)
        rst.Open(SQLStatment, CnnED, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockUnspecified)
        If rst.RecordCount > 0 Then
            tipoComBarcode = IIf(IsDBNull(rst.Fields("TipoCom").Value) = True, "", rst.Fields("TipoCom").Value)

            If tipoComBarcode = "Rede" Then
                vIsIPBarcode2 = 1
                vIsPortaSerialBarcode2 = 0
                vIPBarcode2 = IIf(IsDBNull(rst.Fields("IP").Value) = True, "", rst.Fields("IP").Value)
                vPortaIPBarcode2 = IIf(IsDBNull(rst.Fields("Porta").Value) = True, 9100, rst.Fields("Porta").Value)
            Else
                vIsIPBarcode2 = 0
                vIsPortaSerialBarcode2 = 1
                vPortaSerialBarcode2 = IIf(IsDBNull(rst.Fields("PortaSerial").Value) = True, "COM1", rst.Fields("PortaSerial").Value)
                vSpeedSerialBarcode2 = IIf(IsDBNull(rst.Fields("PortaSpeed").Value) = True, 9600, rst.Fields("PortaSpeed").Value)
                vLeitorSerialDataBitsBalanca2 = IIf(IsDBNull(rst.Fields("DataBits").Value) = True, 0, rst.Fields("DataBits").Value)
                vLeitorSerialParityBalanca2 = IIf(IsDBNull(rst.Fields("Parity").Value) = True, 0, rst.Fields("Parity").Value)
                vLeitorSerialStopBitsBalanca2 = IIf(IsDBNull(rst.Fields("StopBits").Value) = True, 0, rst.Fields("StopBits").Value)
            End If
        End If
        rst.Close()
        rst = Nothing

        ' Each recordset was already closed after its own query, so only the shared connection is
        ' left to close here.
        CnnED.Close()
        CnnED = Nothing
    End Sub

End Class
