' Stores StoredProcComboItem entries. Its Add overload accepts a StoredProcs object directly and
' wraps it in a new item; a Nothing argument fails when proc.Id is read.
Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.UI.MajIC

    Public NotInheritable Class StoredProcComboItemCollection
        Inherits GallaTor.UI.Core.ComboItemCollection(Of String, String, StoredProcComboItem)

        Public Sub New()
            MyBase.New(False)
        End Sub

        Public Sub Add(proc As Lordaren.Elevage.Objets.MajIC.StoredProcs)
            MyBase.Add(New StoredProcComboItem(proc))
        End Sub

    End Class

End Namespace
