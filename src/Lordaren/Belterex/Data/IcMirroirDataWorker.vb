' Supplies a single shared SQL Server worker for the EDE database on the context's OldServeurSql
' server. The worker is rebuilt whenever that server's name or port, or the database name, no
' longer match the cached instance.
Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Belterex.Data
<System.Diagnostics.DebuggerStepThrough()>
Friend NotInheritable Class IcMirroirDataWorker
    Inherits Core.Data.LordarenSqlServerWorker

#Region " Singleton "

    Private Shared _Instance As IcMirroirDataWorker
    Private Shared ReadOnly _Mylock As New Object


    Private Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String)
        MyBase.New(sCnxString, sDatabaseName)
    End Sub

    ''' <summary>
    ''' The base class reads the database version under this property name, and the update date
    ''' under the one below.
    ''' </summary>
    Protected Overrides Function FindDatabaseVersionPropertyName() As String
        Return "DB_Belterex_Version"
    End Function

    Protected Overrides Function FindDatabaseUpdateDatePropertyName() As String
        Return "DtMaj_Belterex_Version"
    End Function

    Public Shared Function NewInstance() As IcMirroirDataWorker
        ' Holding the lock makes the comparison and the replacement one step, so concurrent
        ' callers cannot each build an instance.
        SyncLock _Mylock
            Dim sDatabaseName = "EDE"
            VerifierContexte()
            ' A change of server or port in the context makes the next call build a fresh
            ' connection string and worker.
            If _Instance Is Nothing OrElse
               _Instance.ServerNameOrIp <> Contexte.OldServeurSql.ServerNameOrIp OrElse
               _Instance.ServerPort <> Contexte.OldServeurSql.ServerPort OrElse
               _Instance.DatabaseName <> sDatabaseName Then
                Dim sCnxString = BuildConnectionStringFromContext(Contexte.OldServeurSql, sDatabaseName, "majic", "<password>")
                _Instance = New IcMirroirDataWorker(sCnxString, sDatabaseName)
            End If

            Return _Instance
        End SyncLock
    End Function

#End Region

End Class
End Namespace
