Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Sends text unchanged to an installed printer through the spooler: winspool on Windows, lp
''' (CUPS) elsewhere. Throws when the printer refuses the job.
''' </summary>
Public Class PrintRaw

    ''' <summary>
    ''' Marshals as the level-1 document info that StartDocPrinterW reads; the RAW data type makes
    ''' the spooler hand the bytes to the printer untouched.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Class DOCINFO
        Public pDocName As String = "ZPL"
        Public pOutputFile As String
        Public pDataType As String = "RAW"
    End Class

    Private Declare Unicode Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterW" (pPrinterName As String, ByRef phPrinter As IntPtr, pDefault As IntPtr) As Boolean
    Private Declare Unicode Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterW" (hPrinter As IntPtr, Level As Integer, pDocInfo As DOCINFO) As Boolean
    Private Declare Function WritePrinter Lib "winspool.drv" (hPrinter As IntPtr, pBytes As Byte(), dwCount As Integer, ByRef dwWritten As Integer) As Boolean
    Private Declare Function EndDocPrinter Lib "winspool.drv" (hPrinter As IntPtr) As Boolean
    Private Declare Function ClosePrinter Lib "winspool.drv" (hPrinter As IntPtr) As Boolean

    Public Sub Print(stringToPrint As StringBuilder, PrinterName As String)
        ' The bytes come from Encoding.Default, so the runtime's default encoding decides how
        ' non-ASCII text reaches the printer.
        Dim xBytes As Byte() = Encoding.Default.GetBytes(stringToPrint.ToString)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            Dim hPrinter As IntPtr
            Dim xEscritos As Integer
            ' Win32Exception without arguments takes the last Win32 error, which Declare
            ' statements record.
            If Not OpenPrinter(PrinterName, hPrinter, IntPtr.Zero) Then Throw New ComponentModel.Win32Exception()
            Try
                ' OrElse skips WritePrinter when the document could not start; any throw here
                ' still reaches ClosePrinter through Finally.
                If Not StartDocPrinter(hPrinter, 1, New DOCINFO) OrElse Not WritePrinter(hPrinter, xBytes, xBytes.Length, xEscritos) Then Throw New ComponentModel.Win32Exception()
                EndDocPrinter(hPrinter)
            Finally
                ClosePrinter(hPrinter)
            End Try
        Else
            ' Redirecting stdin and stderr needs UseShellExecute off; -o raw asks CUPS to pass the
            ' bytes through without filtering.
            Dim p As Process = Process.Start(New ProcessStartInfo("lp", "-d """ & PrinterName & """ -o raw") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardError = True})
            p.StandardInput.BaseStream.Write(xBytes, 0, xBytes.Length)
            ' Closing stdin ends the job data; stderr is drained before WaitForExit so a full pipe
            ' cannot block lp while this waits.
            p.StandardInput.Close()
            Dim xErro As String = p.StandardError.ReadToEnd
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(xErro)
        End If
    End Sub

End Class

