' Provides helper types for list controls and a TCP server. CaricaCombo pairs a stored value with
' the label shown for it. ConnectedClient wraps one connection: the caller passes each socket read
' to AppendData, which collects bytes until XProtocol.XMessage reports a complete message, then
' decodes it into Text and raises PropertyChanged. ConnectedClientCollection indexes clients by
' their remote endpoint.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class ClasseConferirPeso
End Class


Public Class CaricaCombo
    Public Valor As Object
    Public Descrizione As String

    Public Sub New(ByVal VValor As Object, ByVal VDescrizione As String)
        Valor = VValor
        Descrizione = VDescrizione
    End Sub

    ''' <summary>
    ''' List controls call ToString to show an item, so they display Descrizione while Valor holds
    ''' the value.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Descrizione
    End Function

End Class

Public Class ConnectedClient
    Implements INotifyPropertyChanged

    Public ReadOnly TcpClient As TcpClient
    Public ReadOnly Id As String

    Private _Task As Task
    Public Property Task As Task
        Get
            Return _Task
        End Get
        Set(value As Task)
            _Task = value
        End Set
    End Property

    Public ReadOnly Received As New List(Of Byte)

    Private _Text As String = String.Empty
    Public ReadOnly Property Text As String
        Get
            Return _Text
        End Get
    End Property

    Public Sub New(client As TcpClient)
        Me.TcpClient = client
        ' Id is the remote endpoint, so the client must already be connected. Equality, hashing
        ' and the collection key all use it.
        Me.Id = CType(TcpClient.Client.RemoteEndPoint, IPEndPoint).ToString()
    End Sub

    ''' <summary>
    ''' Only the first read bytes of buffer are used. A zero count returns without touching the
    ''' buffer or raising an event.
    ''' </summary>
    Public Sub AppendData(buffer As Byte(), read As Integer)
        If read = 0 Then Return
        Received.AddRange(buffer.Take(read))
        If XProtocol.XMessage.IsMessageComplete(Received) Then
            Dim Tmp As String = Encoding.GetEncoding(ModuloXML.xEncoding).GetString(Received.ToArray(), 0, Received.ToArray().Length)
            ' Clearing after decoding lets the next message start from an empty buffer.
            Received.Clear()
            _Text = Tmp
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Text"))
        End If
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is ConnectedClient Then
            Return Id = CType(obj, ConnectedClient).Id
        Else
            Return MyBase.Equals(obj)
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Id.GetHashCode()
    End Function

    Public Overrides Function ToString() As String
        Return Id
    End Function

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class

Public Class ConnectedClientCollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, ConnectedClient)

    ''' <summary>
    ''' Keying by Id means adding a second client with the same endpoint throws.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As ConnectedClient) As String
        Return item.Id
    End Function

End Class
