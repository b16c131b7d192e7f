' Stand-in for the XProtocol library: only XMessage.IsMessageComplete, written from its caller
' (ConnectedClient.AppendData). A scale's message is complete once it holds CR or ETX (Chr(3)), the two
' frame ends the program's scale parsing uses.
Namespace XProtocol

    Public Class XMessage
        Public Shared Function IsMessageComplete(data As List(Of Byte)) As Boolean
            Return data.Contains(13) OrElse data.Contains(3)
        End Function
    End Class

End Namespace
