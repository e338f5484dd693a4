Namespace Global.Lordaren.Data
''' <summary>
''' Worker for the "EDE" database. It is the same worker as IcMirroirDataWorker, which it hands
''' out.
''' </summary>
Public NotInheritable Class NewEdeDataWorker

    Private Sub New()
    End Sub

    Public Shared Function NewInstance() As Core.Data.NewLordarenDataWorker
        Return Global.Lordaren.Belterex.Data.IcMirroirDataWorker.NewInstance()
    End Function

End Class
End Namespace
