' Stand-in for the ADODB COM library: only the members ZenveVan calls, written from its callers.
' MySQL connection strings go to MySqlConnector, SQL Server ones (with Provider=) to System.Data.SqlClient.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports MySqlConnector

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenKeyset = 1
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
    End Enum

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Class Connection
        Public Property ConnectionString As String
        Public Property CursorLocation As CursorLocationEnum
        Friend Cn As DbConnection
        Friend Tr As DbTransaction

        Public Sub Open()
            Dim b As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            If b.ContainsKey("Provider") Then
                b.Remove("Provider")
                Cn = New SqlConnection(b.ConnectionString)
            Else
                b.Remove("Driver")
                Cn = New MySqlConnection(New MySqlConnectionStringBuilder(b.ConnectionString) With {
                    .TreatTinyAsBoolean = False, .ConvertZeroDateTime = True, .AllowUserVariables = True,
                    .GuidFormat = MySqlGuidFormat.None}.ConnectionString)
            End If
            Cn.Open()
        End Sub

        ' Setting it on an open connection switches database; it fails when the database does not exist.
        Public Property DefaultDatabase As String
            Get
                Return Cn.Database
            End Get
            Set(value As String)
                Cn.ChangeDatabase(value)
            End Set
        End Property

        Public Function Execute(CommandText As String) As Recordset
            Dim rs As New Recordset
            rs.Carica(Me, CommandText, Nothing)
            Return rs
        End Function

        Public Sub BeginTrans()
            Tr = Cn.BeginTransaction()
        End Sub

        Public Sub CommitTrans()
            Tr.Commit()
            Tr = Nothing
        End Sub

        Public Sub RollbackTrans()
            Tr.Rollback()
            Tr = Nothing
        End Sub

        Public Sub Close()
            Cn.Close()
        End Sub
    End Class

    Public Class Recordset
        Friend Nomi As New List(Of String)
        Friend Righe As New List(Of Object())
        Friend Pos As Integer

        ' All rows are read at once; a statement that returns no rows leaves the recordset empty.
        Public Sub Open(Source As String, ActiveConnection As Connection, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified)
            ' CursorType and LockType are ignored here; in ADO they choose the cursor and the
            ' locking.
            Carica(ActiveConnection, Source, Nothing)
        End Sub

        ' Runs sql on c, binding valori in order to its "?" marks; returns the rows affected.
        Friend Function Carica(c As Connection, sql As String, valori As Object()) As Integer
            Dim sqlServer = TypeOf c.Cn Is SqlConnection
            Using cmd = c.Cn.CreateCommand()
                cmd.Transaction = c.Tr
                If valori IsNot Nothing Then
                    If sqlServer Then
                        Dim parti = sql.Split("?"c)
                        sql = parti(0)
                        For i = 1 To parti.Length - 1
                            sql &= "@p" & (i - 1) & parti(i)
                        Next
                    End If
                    For i = 0 To valori.Length - 1
                        Dim p = cmd.CreateParameter()
                        If sqlServer Then p.ParameterName = "@p" & i
                        p.Value = If(valori(i), DBNull.Value)
                        cmd.Parameters.Add(p)
                    Next
                End If
                cmd.CommandText = sql
                Nomi.Clear()
                Righe.Clear()
                Pos = 0
                Using r = cmd.ExecuteReader()
                    For i = 0 To r.FieldCount - 1
                        Nomi.Add(r.GetName(i))
                    Next
                    While r.Read()
                        Dim v(r.FieldCount - 1) As Object
                        r.GetValues(v)
                        Righe.Add(v)
                    End While
                    r.Close()
                    Return r.RecordsAffected
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Always the number of buffered rows, whatever cursor was asked for; ADO gives -1 for a
        ''' forward-only cursor.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return Righe.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Pos >= Righe.Count
            End Get
        End Property

        ''' <summary>
        ''' Moving past EOF only raises Pos here, while ADO raises an error when MoveNext is called
        ''' with EOF already true.
        ''' </summary>
        Public Sub MoveNext()
            Pos += 1
        End Sub

        Public Sub Close()
            Nomi.Clear()
            Righe.Clear()
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property
    End Class

    Public Class Fields
        Private ReadOnly Rs As Recordset

        Friend Sub New(rs As Recordset)
            Me.Rs = rs
        End Sub

        ' Index is a column name (any case) or an ordinal.
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim i As Integer = If(TypeOf Index Is String, Rs.Nomi.FindIndex(Function(n) String.Equals(n, Index, StringComparison.OrdinalIgnoreCase)), CInt(Index))
                If i < 0 OrElse i >= Rs.Nomi.Count Then Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & CStr(Index))
                Return New Field(Rs.Righe(Rs.Pos)(i))
            End Get
        End Property
    End Class

    Public Class Field
        ''' <summary>
        ''' Read-only here, unlike ADO, where Value can be assigned to change the field.
        ''' </summary>
        Public ReadOnly Property Value As Object

        Friend Sub New(v As Object)
            Value = v
        End Sub
    End Class

    ' For new SQL: CommandText takes "?" marks, bound in order to the values in Parameters (an Object()).
    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String

        ''' <summary>
        ''' Options is ignored here; in ADO it tells how CommandText is to be read.
        ''' </summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Dim rs As New Recordset
            RecordsAffected = rs.Carica(ActiveConnection, CommandText, Parameters)
            Return rs
        End Function
    End Class

End Namespace
