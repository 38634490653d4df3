' Stand-in for SQL Server, which can't be had here: a provider factory registered in web.config under the
' invariant name System.Data.SqlClient that hands on to Mono.Data.Sqlite. T-SQL joins strings with +,
' SQLite with ||, so a + next to a string literal is rewritten; nothing else of the SQL is changed.
' Mono's provider table keeps its own System.Data.SqlClient entry over web.config's, so a module, also
' registered in web.config, puts web.config's entries in their place.
Public Class ProviderTableModule
    Implements IHttpModule

    Public Sub Init(application As HttpApplication) Implements IHttpModule.Init
        DbProviderFactories.GetFactoryClasses()
        Dim table = DirectCast(GetType(DbProviderFactories).GetField("_providerTable", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), DataTable)
        For Each row As DataRow In DirectCast(ConfigurationManager.GetSection("system.data"), DataSet).Tables("DbProviderFactories").Rows
            table.Rows.Remove(table.Rows.Find(row("InvariantName")))
            table.Rows.Add(row.ItemArray)
        Next
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class

Public Class SqlServerFactory
    Inherits DbProviderFactory
    Public Shared ReadOnly Instance As New SqlServerFactory

    Public Overrides Function CreateConnection() As DbConnection
        Return New SqliteConnection()
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New SqlServerCommand()
    End Function

    Public Overrides Function CreateParameter() As DbParameter
        Return New SqliteParameter()
    End Function

    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New SqlServerDataAdapter()
    End Function
End Class

Public Class SqlServerDataAdapter
    Inherits DbDataAdapter
End Class

Public Class SqlServerCommand
    Inherits DbCommand
    Private ReadOnly inner As New SqliteCommand()
    Public Overrides Property CommandTimeout As Integer
    Public Overrides Property CommandType As CommandType
    Public Overrides Property UpdatedRowSource As UpdateRowSource
    Public Overrides Property DesignTimeVisible As Boolean
    Protected Overrides Property DbTransaction As DbTransaction

    Public Overrides Property CommandText As String
        Get
            Return inner.CommandText
        End Get
        Set(value As String)
            inner.CommandText = Regex.Replace(value, "(?<=')\s*\+|\+(?=\s*')", "||")
        End Set
    End Property

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return inner.Connection
        End Get
        Set(value As DbConnection)
            inner.Connection = value
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return inner.Parameters
        End Get
    End Property

    Public Overrides Sub Cancel()
        inner.Cancel()
    End Sub

    Public Overrides Sub Prepare()
        inner.Prepare()
    End Sub

    Public Overrides Function ExecuteNonQuery() As Integer
        Return inner.ExecuteNonQuery()
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Return inner.ExecuteScalar()
    End Function

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return inner.CreateParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return inner.ExecuteReader(behavior)
    End Function
End Class
