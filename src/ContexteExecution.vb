''' <summary>
''' Where the data workers connect: the database server, by name or address and port.
''' </summary>
Public Class ContexteExecution

    Public Sub New(oldServeurSql As Lordaren.Core.Data.ServeurSql)
        Me.OldServeurSql = oldServeurSql
    End Sub

    Public ReadOnly Property OldServeurSql As Lordaren.Core.Data.ServeurSql

End Class
