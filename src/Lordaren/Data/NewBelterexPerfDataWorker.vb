Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Data
''' <summary>
''' Shared worker for the "BelterexPerf" database on the server named by Contexte.OldServeurSql.
''' </summary>
Public NotInheritable Class NewBelterexPerfDataWorker
    Inherits Core.Data.LordarenSqlServerWorker

    Private Shared _Instance As NewBelterexPerfDataWorker
    Private Shared ReadOnly _Mylock As New Object

    Private Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String)
        MyBase.New(sCnxString, sDatabaseName)
    End Sub

    Protected Overrides Function FindDatabaseVersionPropertyName() As String
        Return "DB_BelterexPerf_Version"
    End Function

    Protected Overrides Function FindDatabaseUpdateDatePropertyName() As String
        Return "DtMaj_BelterexPerf_Version"
    End Function

    ''' <summary>
    ''' Keeps one instance and rebuilds it when the context's server name or port differs from the
    ''' cached one.
    ''' </summary>
    Public Shared Function NewInstance() As NewBelterexPerfDataWorker
        SyncLock _Mylock
            Dim sDatabaseName = "BelterexPerf"
            VerifierContexte()
            If _Instance Is Nothing OrElse
               _Instance.ServerNameOrIp <> Contexte.OldServeurSql.ServerNameOrIp OrElse
               _Instance.ServerPort <> Contexte.OldServeurSql.ServerPort Then
                Dim sCnxString = BuildConnectionStringFromContext(Contexte.OldServeurSql, sDatabaseName, "majic", "<password>")
                _Instance = New NewBelterexPerfDataWorker(sCnxString, sDatabaseName)
            End If

            Return _Instance
        End SyncLock
    End Function

End Class
End Namespace
