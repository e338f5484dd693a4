Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Data
''' <summary>
''' Shared worker for the "BelterexCpb" database on the server named by Contexte.OldServeurSql.
''' </summary>
Public NotInheritable Class NewBelterexCpbDataWorker
    Inherits Core.Data.LordarenSqlServerWorker

    Private Shared _Instance As NewBelterexCpbDataWorker
    Private Shared ReadOnly _Mylock As New Object

    Private Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String)
        MyBase.New(sCnxString, sDatabaseName)
    End Sub

    Protected Overrides Function FindDatabaseVersionPropertyName() As String
        Return "DB_BelterexCpb_Version"
    End Function

    Protected Overrides Function FindDatabaseUpdateDatePropertyName() As String
        Return "DtMaj_BelterexCpb_Version"
    End Function

    ''' <summary>
    ''' Keeps one instance and rebuilds it when the context's server name or port differs from the
    ''' cached one.
    ''' </summary>
    Public Shared Function NewInstance() As NewBelterexCpbDataWorker
        SyncLock _Mylock
            Dim sDatabaseName = "BelterexCpb"
            VerifierContexte()
            If _Instance Is Nothing OrElse
               _Instance.ServerNameOrIp <> Contexte.OldServeurSql.ServerNameOrIp OrElse
               _Instance.ServerPort <> Contexte.OldServeurSql.ServerPort Then
                Dim sCnxString = BuildConnectionStringFromContext(Contexte.OldServeurSql, sDatabaseName, "majic", "<password>")
                _Instance = New NewBelterexCpbDataWorker(sCnxString, sDatabaseName)
            End If

            Return _Instance
        End SyncLock
    End Function

End Class
End Namespace
