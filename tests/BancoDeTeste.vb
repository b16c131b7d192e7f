Imports ZenveVan

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the program's connection settings at a fresh database built from db/schema.sql on the
''' local MariaDB (ZV_TEST_DB names it; zenvevan_test by default) and opens it with ConectarDB.
''' </summary>
Public Module BancoDeTeste
    Private pronto As Boolean

    Public Function Banco() As ADODB.Connection
        If Not pronto Then
            vDataBaseTipo = "MySQL" : xIpServidor = "127.0.0.1" : xPortaMySQL = "3306"
            xUserServidor = "root" : xPasswordMySQL = "<DB_PASSWORD>" : xDriverMySQL = "{mysql odbc 5.1 driver}"
            xBancoDeDados = If(Environment.GetEnvironmentVariable("ZV_TEST_DB"), "zenvevan_test")
            Dim c As New ADODB.Connection
            c.ConnectionString = "server=127.0.0.1;port=3306;uid=root;password=<DB_PASSWORD>;"
            c.Open()
            c.Execute("drop database if exists " & xBancoDeDados)
            c.Execute("create database " & xBancoDeDados)
            c.DefaultDatabase = xBancoDeDados
            Dim schema = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "db", "schema.sql")
            Dim linhas = IO.File.ReadAllLines(schema).Where(Function(l) Not l.TrimStart.StartsWith("--"))
            For Each s In String.Join(vbLf, linhas).Split(";"c)
                If s.Trim <> "" Then c.Execute(s)
            Next
            c.Close()
            pronto = True
        End If
        Return ConectarDB()
    End Function

    ''' <summary>Runs each statement on a fresh connection (test data).</summary>
    Public Sub Sql(ParamArray comandos() As String)
        Dim c = Banco()
        For Each s In comandos
            c.Execute(s)
        Next
        c.Close()
    End Sub

    ''' <summary>Calls a member of the program's own code that is not public (a form's handler, say).</summary>
    Public Function Chama(alvo As Object, nome As String, ParamArray args() As Object) As Object
        Dim f = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
        Return alvo.GetType.GetMethod(nome, f).Invoke(alvo, args)
    End Function

    ''' <summary>Reads a field of the program's own code that is not public (a form's thread, say).</summary>
    Public Function Campo(alvo As Object, nome As String) As Object
        Return alvo.GetType.GetField(nome, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(alvo)
    End Function

    ''' <summary>Sets a key of Configuracao.xml as the program reads it, adding it when missing.</summary>
    Public Sub Conf(chave As String, valor As Object, Optional tabela As String = "Conexoes")
        LeggeStr(tabela, chave)
        If Not SalvaImp(tabela, chave, valor) Then ScriveStr(tabela, chave, valor, "System.String")
    End Sub

    ''' <summary>The first column of the first row, or Nothing.</summary>
    Public Function Valor(sql As String) As Object
        Dim c = Banco(), rs As New ADODB.Recordset
        rs.Open(sql, c, 1, -1)
        Valor = If(rs.EOF, Nothing, rs.Fields(0).Value)
        rs.Close() : c.Close()
    End Function

    ''' <summary>Sessions open on the test database once the idle pooled ones are closed: a connection never closed stays counted.</summary>
    Public Function Conexoes() As Integer
        MySqlConnector.MySqlConnection.ClearAllPools()
        Return CInt(Valor("select count(*) from information_schema.processlist where db = database()"))
    End Function

    ''' <summary>Pumps the forms' messages until cond holds, for at most segundos.</summary>
    Public Function Espera(cond As Func(Of Boolean), Optional segundos As Integer = 5) As Boolean
        Dim fim = Now.AddSeconds(segundos)
        While Not cond() AndAlso Now < fim
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return cond()
    End Function
End Module
