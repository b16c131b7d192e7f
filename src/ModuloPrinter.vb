' Sends raw ZPL text to a named Windows printer: ImprimeZPL may first rewrite accented characters,
' checks the printer name through CheckIsPrinterValid, then hands the text to PrintRaw. Any
' failure is reported only as a False return.
Imports System.Text

Module ModuloPrinter

    Public vPrinterLacre1 As String
    Public vPrinterLacre2 As String
    Public vZPLLacre As String
    Public vServidor As String
    Public vDatabase As String

    Public Function ImprimeZPL(ByVal eptZPL As String, ByVal EptPrinter As String) As Boolean

        Dim xPrinter As New PrintRaw
        Dim stringToPrint As New StringBuilder


        ' The rewrite runs before the Try, so an exception raised by AlteraZPLAcentos is not
        ' turned into False.
        If ModuloAcentosZPL.vIsAlteraZplAcentos = 1 Then
            eptZPL = ModuloAcentosZPL.AlteraZPLAcentos(eptZPL)
        End If

        Try

            Dim PrinterName As String = EptPrinter

            'Teste Impressão
            If CheckIsPrinterValid(PrinterName) = False Then
                Return False
            End If

            stringToPrint.Append(eptZPL)

            xPrinter.Print(stringToPrint, PrinterName)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function CheckIsPrinterValid(eptPrinter As String) As Boolean
        Try
            Dim xPrintDoc As New System.Drawing.Printing.PrintDocument
            ' IsValid is True only when the assigned name matches an installed printer, so an
            ' unknown name returns False before anything is sent.
            xPrintDoc.PrinterSettings.PrinterName = eptPrinter
            If (xPrintDoc.PrinterSettings.IsValid) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
