' Stand-in for Lordaren.Core.Data (outside framework, not available): the company's data workers,
' one database each, connecting to the server that the caller's context names.
Imports Npgsql

Namespace Lordaren.Core.Data

    ''' <summary>
    ''' A database server: its name or address and its port.
    ''' </summary>
    Public Class ServeurSql
        Public Sub New(serverNameOrIp As String, serverPort As Integer)
            Me.ServerNameOrIp = serverNameOrIp
            Me.ServerPort = serverPort
        End Sub
        Public ReadOnly Property ServerNameOrIp As String
        Public ReadOnly Property ServerPort As Integer
    End Class

    ''' <summary>
    ''' Identifies a worker's database in procedure references ("db.schema.proc").
    ''' </summary>
    Public Class DatabaseId
        Public Sub New(id As String)
            Me.Id = id
        End Sub
        Public ReadOnly Property Id As String
    End Class

    Public MustInherit Class NewLordarenDataWorker
        Inherits GallaTor.Data.SqlServer.SqlServerWorker

        Protected Sub New(connectionString As String, databaseName As String)
            MyBase.New(connectionString)
            Me.DatabaseName = databaseName
            DbId = New DatabaseId(databaseName)
            Dim builder As New NpgsqlConnectionStringBuilder(connectionString)
            ServerNameOrIp = builder.Host
            ServerPort = builder.Port
        End Sub

        Public ReadOnly Property DbId As DatabaseId
        Public ReadOnly Property DatabaseName As String
        Public ReadOnly Property ServerNameOrIp As String
        Public ReadOnly Property ServerPort As Integer

    End Class

    Public MustInherit Class LordarenSqlServerWorker
        Inherits NewLordarenDataWorker

        Protected Sub New(sCnxString As String, sDatabaseName As String)
            MyBase.New(sCnxString, sDatabaseName)
        End Sub

        ''' <summary>
        ''' Names of the database properties that hold its version and its update date.
        ''' </summary>
        Protected MustOverride Function FindDatabaseVersionPropertyName() As String
        Protected MustOverride Function FindDatabaseUpdateDatePropertyName() As String

        Protected Shared Function BuildConnectionStringFromContext(server As ServeurSql, databaseName As String, userId As String, password As String) As String
            ArgumentNullException.ThrowIfNull(server, NameOf(server))
            Dim builder As New NpgsqlConnectionStringBuilder With {
                .Host = server.ServerNameOrIp,
                .Port = server.ServerPort,
                .Database = databaseName,
                .Username = userId,
                .Password = password
            }
            Return builder.ConnectionString
        End Function

    End Class

End Namespace
