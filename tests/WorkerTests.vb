Imports Lordaren.Core.Data
Imports Lordaren.Elevage.Objets
Imports Xunit

' The tests share the context that the workers read, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class WorkerTests

    <Fact>
    Public Sub NewEdeDataWorker_GardeSonInstanceTantQueLeServeurNeChangePas()
        Db.Connecter()
        ' NewInstance returns the same worker as long as the context's server stays the same.
        Dim premier = Lordaren.Data.NewEdeDataWorker.NewInstance()
        Assert.Same(premier, Lordaren.Data.NewEdeDataWorker.NewInstance())
        Assert.Equal("EDE", premier.DatabaseName)
        Try
            ' Another server yields a new worker bound to it. A Nothing context makes NewInstance
            ' throw.
            Contexte = New ContexteExecution(New ServeurSql("localhost", 5432))
            Dim autre = Lordaren.Data.NewEdeDataWorker.NewInstance()
            Assert.NotSame(premier, autre)
            Assert.Equal("localhost", autre.ServerNameOrIp)
            Assert.NotNull(autre.GetDataRow(System.Data.CommandType.Text, "SELECT 1 AS Un"))
            Contexte = Nothing
            Assert.Throws(Of InvalidOperationException)(Function() Lordaren.Data.NewEdeDataWorker.NewInstance())
        Finally
            ' The default context is put back even if an assertion fails, so that later tests
            ' still read the expected server.
            Contexte = New ContexteExecution(Db.Serveur)
        End Try
    End Sub

End Class
