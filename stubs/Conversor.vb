' Stand-in for the Conversor library: the text <-> binary-digit text that labels are stored as in the
' database (IsConverteZPL=1), written from its callers. One byte per character (Latin-1, the inverse of
' the ChrW(byte) used by CarregaCodZPL), each byte as 8 binary digits.
Public Module Conversor

    Public Function StringToBinary(text As String, separator As String) As String
        Return String.Join(separator, System.Text.Encoding.GetEncoding(28591).GetBytes(text).Select(Function(b) Convert.ToString(b, 2).PadLeft(8, "0"c)))
    End Function

    Public Function BinaryToArray(text As String) As Byte()
        Return text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(g) Convert.ToByte(g, 2)).ToArray()
    End Function

End Module
