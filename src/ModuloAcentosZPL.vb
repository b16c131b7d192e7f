''' <summary>
''' Rewrites ZPL label text in two independent ways: AlteraZPLAcentos swaps accented Latin letters
''' for backslash-plus-two-hex-digit codes, and ConvertZPL300To202 rescales coordinates and sizes
''' line by line. The rescaling sends every numeric field it touches through ConvertPara200, which
''' multiplies by one fixed factor and rounds, so positions, font sizes, box sizes and barcode
''' dimensions all shrink by the same ratio. Only a few command combinations per line are
''' recognised; any other line is copied verbatim. If anything throws during rescaling, the error is
''' shown and the input is returned unchanged.
''' </summary>
Module ModuloAcentosZPL
    Public vIsAlteraZplAcentos As Integer = 0

    ''' <summary>
    ''' One Replace per accented letter; order does not matter because each replacement holds only a
    ''' backslash and hex digits, which no later pattern matches. Letters not listed pass through
    ''' unchanged. Example: "Ação" becomes "A\87\C6o".
    ''' </summary>
    Public Function AlteraZPLAcentos(codZPL As String) As String

        Dim CodZPLcomAcento As String = codZPL
        CodZPLcomAcento = CodZPLcomAcento.Replace("à", "\85")
        CodZPLcomAcento = CodZPLcomAcento.Replace("á", "\A0")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ã", "\C6")
        CodZPLcomAcento = CodZPLcomAcento.Replace("â", "\83")
        CodZPLcomAcento = CodZPLcomAcento.Replace("À", "\B7")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Á", "\B5")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Ã", "\C7")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Â", "\B6")
        CodZPLcomAcento = CodZPLcomAcento.Replace("è", "\8A")
        CodZPLcomAcento = CodZPLcomAcento.Replace("é", "\82")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ê", "\88")
        CodZPLcomAcento = CodZPLcomAcento.Replace("È", "\D4")
        CodZPLcomAcento = CodZPLcomAcento.Replace("É", "\90")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Ê", "\D2")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ì", "\8D")
        CodZPLcomAcento = CodZPLcomAcento.Replace("í", "\A1")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ò", "\95")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ó", "\A2")  'OK
        CodZPLcomAcento = CodZPLcomAcento.Replace("õ", "\E4")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ô", "\93")    'OK
        CodZPLcomAcento = CodZPLcomAcento.Replace("Ó", "\E0")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Õ", "\E5")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Ô", "\E2")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ù", "\97")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ú", "\A3")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Ù", "\EB")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Ú", "\E9")
        CodZPLcomAcento = CodZPLcomAcento.Replace("ç", "\87")
        CodZPLcomAcento = CodZPLcomAcento.Replace("Ç", "\80")

        ' When vISCarlValentin is nonzero, any doubled backslash in the text collapses to a single
        ' one.
        If vISCarlValentin <> 0 Then
            CodZPLcomAcento = CodZPLcomAcento.Replace("\\", "\")
        End If

        Return CodZPLcomAcento
    End Function


    ''' <summary>
    ''' The input is split through a TextBox's Lines. Each line is either rewritten or copied, and
    ''' every output line, including the last, gets vbNewLine appended.
    ''' </summary>
    Public Function ConvertZPL300To202(eptZPL As String) As String
        Dim ZPLFormatado As String

        Dim txtCodZPL As New TextBox()
        Dim TxtNovoCodZPL As New TextBox()
        TxtNovoCodZPL.Text = ""
        txtCodZPL.Text = eptZPL
        Dim Strings() As String
        Dim NovoConteudo As String = ""
        Dim linha As String
        Dim GetEntre As String = ""
        Try
            For li = 0 To txtCodZPL.Lines.Count - 1

                linha = txtCodZPL.Lines(li)
                'PW
                If linha.Contains("^PW") Then
                    ' Everything left after removing ^PW is taken as the width, and only a purely
                    ' numeric remainder is scaled. For example, ^PW900 becomes ^PW609, since 900 ×
                    ' 0.676957 = 609.26.
                    GetEntre = linha.Replace("^PW", "")
                    TxtNovoCodZPL.AppendText("^PW" + ConvertPara200(GetEntre) + vbNewLine)
                ElseIf linha.Contains("^FT") And linha.Contains("^A0B") And linha.Contains("^FS") Then
                    ' Rescales the ^FT x,y origin, then the ^A0B height and width. Only the first
                    ' two comma fields are rebuilt, so any further ^FT field is dropped. If the
                    ' fetched text does not sit literally between the two markers, Replace finds
                    ' nothing and the line keeps its old values.
                    GetEntre = GetEntrePalavras(linha, "^FT", "^A0B,")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^FT" + GetEntre + "^A0B,", "^FT" + Strings(0) + "," + Strings(1) + "^A0B,")

                    GetEntre = GetEntrePalavras(linha, "^A0B,", "^FH")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^A0B," + GetEntre + "^FH", "^A0B," + Strings(0) + "," + Strings(1) + "^FH")

                    TxtNovoCodZPL.AppendText(linha + vbNewLine)

                    ' FT
                ElseIf linha.Contains("^FT") And linha.Contains("^A0N") And linha.Contains("^FS") Then

                    ' Same two-step rescale for ^A0N text. Example: ^FT600,300^A0N,40,40^FH
                    ' becomes ^FT406,203^A0N,27,27^FH.
                    GetEntre = GetEntrePalavras(linha, "^FT", "^A0N,")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^FT" + GetEntre + "^A0N,", "^FT" + Strings(0) + "," + Strings(1) + "^A0N,")

                    GetEntre = GetEntrePalavras(linha, "^A0N,", "^FH")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^A0N," + GetEntre + "^FH", "^A0N," + Strings(0) + "," + Strings(1) + "^FH")

                    TxtNovoCodZPL.AppendText(linha + vbNewLine)

                    'FT - BY
                ElseIf linha.Contains("^BY") And linha.Contains("^BXB") Then
                    ' Scales the first two ^BY fields, then the ^FT origin just before ^BXB. Later
                    ' branches are ElseIf, so a line matching here is never checked for ^GB or
                    ' ^BCB.
                    GetEntre = GetEntrePalavras(linha, "^BY", "^FT")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^BY" + GetEntre + "^FT", "^BY" + Strings(0) + "," + Strings(1) + "^FT")

                    GetEntre = GetEntrePalavras(linha, "^FT", "^BXB")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^FT" + GetEntre + "^BXB", "^FT" + Strings(0) + "," + Strings(1) + "^BXB")

                    ' A literal text swap. Any other value after ^BXB, is kept as is, while a
                    ' value starting with 13 (such as 130) would also be hit.
                    linha = linha.Replace("^BXB,13", "^BXB,9")

                    TxtNovoCodZPL.AppendText(linha + vbNewLine)

                    'FT - BX
                ElseIf linha.Contains("^BY") And linha.Contains("^BXN") Then
                    ' Mirrors the ^BXB branch for ^BXN, including the literal 13-to-9 swap below.
                    GetEntre = GetEntrePalavras(linha, "^BY", "^FT")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^BY" + GetEntre + "^FT", "^BY" + Strings(0) + "," + Strings(1) + "^FT")

                    GetEntre = GetEntrePalavras(linha, "^FT", "^BXN")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^FT" + GetEntre + "^BXN", "^FT" + Strings(0) + "," + Strings(1) + "^BXN")

                    linha = linha.Replace("^BXN,13", "^BXN,9")

                    TxtNovoCodZPL.AppendText(linha + vbNewLine)
                    'GB
                ElseIf linha.Contains("^FO") And linha.Contains("^GB") Then
                    ' Scales the ^FO origin, then the first three ^GB fields, and rebuilds ^GB
                    ' from those three alone. Example: ^FO50,50^GB700,2,2^FS becomes
                    ' ^FO34,34^GB474,1,1^FS.
                    GetEntre = GetEntrePalavras(linha, "^FO", "^GB")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^FO" + GetEntre + "^GB", "^FO" + Strings(0) + "," + Strings(1) + "^GB")


                    GetEntre = GetEntrePalavras(linha, "^GB", "^FS")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    Strings(2) = ConvertPara200(Strings(2))
                    linha = linha.Replace("^GB" + GetEntre + "^FS", "^GB" + Strings(0) + "," + Strings(1) + "," + Strings(2) + "^FS")

                    TxtNovoCodZPL.AppendText(linha + vbNewLine)
                ElseIf linha.Contains("^BY") And linha.Contains("^BCB") Then
                    ' Here all three ^BY fields are scaled, not two, before the ^FT origin ahead
                    ' of ^BCB.
                    GetEntre = GetEntrePalavras(linha, "^BY", "^FT")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    Strings(2) = ConvertPara200(Strings(2))
                    linha = linha.Replace("^BY" + GetEntre + "^FT", "^BY" + Strings(0) + "," + Strings(1) + "," + Strings(2) + "^FT")

                    GetEntre = GetEntrePalavras(linha, "^FT", "^BCB")
                    Strings = GetEntre.Split(",")
                    Strings(0) = ConvertPara200(Strings(0))
                    Strings(1) = ConvertPara200(Strings(1))
                    linha = linha.Replace("^FT" + GetEntre + "^BCB", "^FT" + Strings(0) + "," + Strings(1) + "^BCB")

                    TxtNovoCodZPL.AppendText(linha + vbNewLine)


                Else 'Nao Tem TXTPRF. So Copia
                    ' Lines matching no branch, including blank ones, are copied unchanged.
                    TxtNovoCodZPL.AppendText(linha + vbNewLine)
                End If

            Next
            ZPLFormatado = TxtNovoCodZPL.Text
        Catch ex As Exception
            ' Any exception, such as indexing a Split result with too few fields, shows the
            ' message and returns the original input, so a half-converted label is never returned.
            MsgBox(ex.Message, vbCritical)
            ZPLFormatado = eptZPL
        End Try
        Return ZPLFormatado
    End Function
    Public vIsConvertTo203DPI As Boolean

    ''' <summary>
    ''' Non-numeric text such as "N" or "" passes through unchanged. Numeric text goes through
    ''' Convert.ToInt32, is multiplied by 0.676957 and is rounded by Math.Round, which rounds exact
    ''' halves to even. For example, 40 gives 27.08, formatted "27", and 100 gives 67.70, formatted
    ''' "68". The "##0" format keeps at least one digit, so 0 gives "0".
    ''' </summary>
    Private Function ConvertPara200(eptStringa As String) As String
        Dim vResultado As String
        If IsNumeric(eptStringa) Then
            Dim VValor As Double = Math.Round(Convert.ToInt32(eptStringa) * 0.676957, 0)
            vResultado = Format(VValor, "##0")
        Else
            vResultado = eptStringa
        End If
        ConvertPara200 = vResultado
    End Function


End Module
