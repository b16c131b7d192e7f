' Groups helpers for label and weight printing: a file logger, tag extraction from XML text, ZPL
' accent escaping, line splitting, substring and decimal formatting, and quote doubling for SQL
' literals. Logging reads LogDalnovio.xml from the log folder on every call to decide whether and
' at which level to write, and writes a default file when it cannot be read. quebraLinha and
' TrataDecimalPeso write TRACE entries through Logging, but their results do not depend on it.
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq

Public Class Serv

    ''' <summary>
    ''' Folder for both the daily log files and LogDalnovio.xml; Logging sets it on every call
    ''' before the configuration is read.
    ''' </summary>
    Private LocalPasta As String

    Public Sub New()
        LocalPasta = ""
    End Sub


    Public Sub Logging(nivelSolicitado As LogNivel, mensagem As String, Optional local As String = "")
        Try

            ' An empty argument falls back to the fixed default folder, so a custom folder given
            ' on one call is not kept for later calls.
            If local <> "" Then
                LocalPasta = local
            Else
                LocalPasta = "C:\Dalnovio\Logs\"
            End If

            Dim ativo As Boolean = BuscarConfiguracaoAtivo()
            Dim nivel As LogNivel = BuscarConfiguracaoNivel()

            ' Lower enum values are more severe, so a message is written when its level is at or
            ' below the configured one: with WARN (3) configured, FATAL, ERRO and WARN are written
            ' and INFO, DEBUG and TRACE are dropped.
            If ativo AndAlso nivel >= nivelSolicitado Then
                ' Each call appends one line: a timestamp on a 12-hour clock with AM/PM marker,
                ' the level name, then the message in braces.
                Dim array() As String = {DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss.fff tt") + " - " + nivelSolicitado.ToString() + "{" + mensagem + "}"}
                PastaCriar(local)
                ' One file per day, named log_ followed by day, month and four-digit year.
                Dim caminhoLog As String = LocalPasta + "\log_" + DateTime.Now.ToString("ddMMyyyy") + ".log"

                File.AppendAllLines(caminhoLog, array)
            End If
        Catch
        End Try
    End Sub

    'Verifica se existe uma pasta caso não exista cria a pasta
    Private Sub PastaCriar(local As String)
        If Not Directory.Exists(LocalPasta) Then
            Directory.CreateDirectory(LocalPasta)
        End If
    End Sub

    'Faz a busca se o log é ativado
    Protected Function BuscarConfiguracaoAtivo() As Boolean
        Try

            ' A missing, malformed or incomplete configuration writes the default file and returns
            ' False, so that call logs nothing; later calls read Ativo as True from the new file.
            Dim xml As XElement = XElement.Load(LocalPasta + "\LogDalnovio.xml")
            Return Convert.ToBoolean(xml.Element("Ativo").Value)
        Catch ex As Exception
            CriarConfig()
        End Try
        Return False
    End Function

    'Verifica o nivel do log
    Protected Function BuscarConfiguracaoNivel() As LogNivel
        Try
            Dim xml As XElement = XElement.Load(LocalPasta + "\LogDalnovio.xml")
            Dim nivel As String = xml.Element("Nivel").Value
            ' Parsing ignores case, so "debug" is accepted; an unknown name throws, which rewrites
            ' the default file and uses INFO for this call.
            Return [Enum].Parse(GetType(LogNivel), nivel, True)
        Catch ex As Exception
            CriarConfig()
            Return LogNivel.INFO
        End Try
    End Function

    'Cria configuração caso não exista
    Private Sub CriarConfig()
        ' Overwrites any existing LogDalnovio.xml with logging on at TRACE, the most verbose
        ' level, so every message passes the level check.
        Dim file As New XmlTextWriter(LocalPasta + "\LogDalnovio.xml", System.Text.Encoding.UTF8)


        file.WriteStartElement("LogDalnovio")

        file.WriteElementString("Ativo", "True")
        file.WriteComment("FATAL, ERRO, WARN, INFO, DEBUG, TRACE")
        file.WriteElementString("Nivel", "TRACE")
        file.WriteEndElement()

        file.Close()

    End Sub

    Public Enum LogNivel
        FATAL = 1
        ERRO = 2
        WARN = 3
        INFO = 4
        DEBUG = 5
        TRACE = 6
    End Enum

#Region "XML"
    'Entra String XML, Tag do Valor a buscar(Ex.: CONS_xMsg, RETORNO = 1 Será o conteudo de RETORNO | E LastIndex Será para buscar o ultimo index True ou False)
    Public Function TratamentoXML(XMLRecebido As String, Tag As String, LastIndex As Boolean) As String
        Try
            Dim RetornoValor As String = ""
            ' Returns the text between the first opening and closing tag, or between the last ones
            ' when LastIndex is True; for "<A>12</A>" and Tag "A", LenTag is 3, the start is 0 + 3
            ' and the length 5 - 3, giving "12". An empty XML or tag gives "" without searching,
            ' and any Substring error is also returned as "".
            If XMLRecebido.Length > 0 And Tag.Length > 0 And LastIndex = False Then
                Dim LenTag As Integer = Tag.Length + 2
                RetornoValor = XMLRecebido.Substring(XMLRecebido.IndexOf("<" & Tag & ">") + LenTag, XMLRecebido.IndexOf("</" & Tag & ">") - (XMLRecebido.IndexOf("<" & Tag & ">") + LenTag))
            ElseIf XMLRecebido.Length > 0 And Tag.Length > 0 And LastIndex = True Then
                Dim LenTag As Integer = Tag.Length + 2
                RetornoValor = XMLRecebido.Substring(XMLRecebido.LastIndexOf("<" & Tag & ">") + LenTag, XMLRecebido.LastIndexOf("</" & Tag & ">") - (XMLRecebido.LastIndexOf("<" & Tag & ">") + LenTag))
            Else
                RetornoValor = ""
            End If

            Return RetornoValor
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region

#Region "Função Zbarcode"

    'Função para derubar caracteres da Zbarcode causados por  acentuação
    Public Function AlteraZPLAcentos(ByVal codZPL As String) As String
        ' The listed accented letters and the degree sign are each replaced by an underscore and
        ' two hex digits, which ZPL reads as one encoded byte in fields that use ^FH with its
        ' default underscore indicator; no replacement produces a character that a later Replace
        ' matches, so the order of the calls does not change the result.
        Dim NovoZPL As String

        NovoZPL = codZPL

        'minusculo
        NovoZPL = NovoZPL.Replace("à", "_85")   'à 
        NovoZPL = NovoZPL.Replace("á", "_a0")   'á
        NovoZPL = NovoZPL.Replace("ã", "_c6")   'ã
        NovoZPL = NovoZPL.Replace("â", "_83")   'â
        'maisculo
        NovoZPL = NovoZPL.Replace("À", "_b7")    'À
        NovoZPL = NovoZPL.Replace("Á", "_b5")    'Á
        NovoZPL = NovoZPL.Replace("Ã", "_c7")    'Ã
        NovoZPL = NovoZPL.Replace("Â", "_b6")    'Â

        'minusculo
        NovoZPL = NovoZPL.Replace("è", "_8a")   'è
        NovoZPL = NovoZPL.Replace("é", "_82")   'é
        NovoZPL = NovoZPL.Replace("ê", "_88")   'ê
        'maisculo
        NovoZPL = NovoZPL.Replace("È", "_d4")   'È
        NovoZPL = NovoZPL.Replace("É", "_90")   'É
        NovoZPL = NovoZPL.Replace("Ê", "_d2")   'Ê

        'minusculo
        NovoZPL = NovoZPL.Replace("ì", "_8d") 'ì
        NovoZPL = NovoZPL.Replace("í", "_a1")   'í

        'minusculo
        NovoZPL = NovoZPL.Replace("ò", "_95") 'ò 
        NovoZPL = NovoZPL.Replace("ó", "_a2")   'ó
        NovoZPL = NovoZPL.Replace("õ", "_e4")   'õ 
        NovoZPL = NovoZPL.Replace("ô", "_93")   'ô 
        'maisculo
        NovoZPL = NovoZPL.Replace("Ó", "_e0")   'Ó
        NovoZPL = NovoZPL.Replace("Õ", "_e5")   'Õ
        NovoZPL = NovoZPL.Replace("Ô", "_e2")   'Ô

        'minusculo
        NovoZPL = NovoZPL.Replace("ù", "_97")    'ù
        NovoZPL = NovoZPL.Replace("ú", "_a3")   'ú
        'maisculo
        NovoZPL = NovoZPL.Replace("Ù", "_eB")   'Ù
        NovoZPL = NovoZPL.Replace("Ú", "_e9")   'Ú

        'minusculo
        NovoZPL = NovoZPL.Replace("ç", "_87")   'ç

        'maisculo
        NovoZPL = NovoZPL.Replace("Ç", "_80")   'Ç

        'extras
        NovoZPL = NovoZPL.Replace("°", "_f8")   '°


        Return NovoZPL


    End Function

#End Region

#Region "Quebra de Linha ZBarcode"
    Public Function SplitatLength(LineLength As Integer, InputString As String) As String
        Dim StringBuilder As New Text.StringBuilder
        Dim sl As Integer = InputString.Length
        ' With length 7 and LineLength 3, i takes 0, 3 and 6, giving "ABC", "DEF" and "G", each
        ' followed by a line break; with length 6, i also reaches 6 and a final empty line is
        ' appended.
        For i = 0 To sl Step LineLength
            If (i + LineLength) <= InputString.Length Then
                StringBuilder.AppendLine(InputString.Substring(i, LineLength))
            Else
                StringBuilder.AppendLine(InputString.Substring(i, (InputString.Length - i)))
            End If
        Next

        Return StringBuilder.ToString
    End Function
#End Region

#Region "Função quebrar Peso"
    Public Function quebraLinha(ByVal sString As String, ByVal posini As Integer, ByVal tam As Integer) As String

        Logging(LogNivel.TRACE, "Tamanho String [" & Len(sString) & "] Posição inicial [" & posini & "] Tamanho [" & tam & "]")

        ' posini is zero-based; when fewer than tam characters remain, the rest of the string is
        ' returned, so "ABCDE" with posini 3 and tam 5 gives "DE".
        If posini <= Len(sString) Then
            If Len(sString) - posini < tam Then
                quebraLinha = sString.Substring(posini)
            Else
                Logging(LogNivel.TRACE, "Tamanho [" & tam & "]")
                ' A zero or negative tam is raised to 1, so one character is taken.
                If tam <= 0 Then tam = 1
                quebraLinha = sString.Substring(posini, tam)
            End If
        Else
            quebraLinha = ""
            Logging(LogNivel.TRACE, "SERV:quebraLinha:Posição inicial maior que o tamanho da string:Tamanho String [" & Len(sString) & "] Posição inicial [" & posini & "]")
        End If


    End Function

#End Region

#Region "Peso Total"

    Public Function TrataDecimalPeso(Peso As String) As String
        Dim PesoTotalString As String = Peso

        Logging(LogNivel.TRACE, String.Format("PesoTotalString [{0}] - 1", PesoTotalString))
        ' Pads the part after the comma to at least three digits: "12,5" has a suffix of length 1,
        ' so index is 2 and two passes give "12,500"; "12,3456" is returned unchanged, and "12"
        ' gets ",000".
        If (PesoTotalString.Contains(",")) Then

            Dim zerosString = PesoTotalString.Substring(PesoTotalString.IndexOf(",") + 1)
            Logging(LogNivel.TRACE, String.Format("PesoTotalString2 [{0}] - 1", zerosString))
            Dim index As Integer = zerosString.Length + 1

            For ix = index To 3
                PesoTotalString = PesoTotalString + "0"
            Next
            Logging(LogNivel.TRACE, String.Format("PesoTotalString [{0}] - 2", PesoTotalString))
        Else
            PesoTotalString = PesoTotalString + ",000"
            Logging(LogNivel.TRACE, String.Format("PesoTotalString [{0}] - 3", PesoTotalString))
        End If
        Return PesoTotalString

    End Function
#End Region

#Region "Trater Valores decimais"

    Public Function TrataDecimal(Valor As String, QuantidadeCasas As Integer)
        ' Treats a dot as the decimal separator by turning it into a comma, then rounds to
        ' QuantidadeCasas decimals with FormatNumber, which parses and formats with the current
        ' culture; the function has no declared return type, so it returns Object.
        Valor = FormatNumber(Valor.Replace(".", ","), QuantidadeCasas)
        Return Valor
    End Function

#End Region

#Region "Double Apice"
    '*************************************************************************
    '* Objetivo : Formatar strings para critério de busca no banco de dados  *
    '*************************************************************************
    Function DoubleApice(xString)
        Dim x As String = xString.ToString()
        Dim strRetorno
        Dim nTamanho As Integer
        Dim j As Integer


        If IsDBNull(xString) Then
            Return ""
        Else
            nTamanho = Len(x)
            strRetorno = ""
            ' Walks the text one character at a time and doubles each single quote, so "d'agua"
            ' becomes "d''agua", the escaping used inside SQL string literals.
            For j = 1 To nTamanho
                If Mid(x, j, 1) = "'" Then
                    strRetorno = strRetorno & "''"
                Else
                    strRetorno = strRetorno + Mid(x, j, 1)
                End If
            Next
            Return (strRetorno)
        End If

    End Function 'FIM FUNÇÃO DOUBLEAPICE
#End Region


End Class
