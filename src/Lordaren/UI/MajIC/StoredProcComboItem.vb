' Builds a combo entry from a StoredProcs object, with Id as the key and FullName as the text, and
' passes the object itself as the third base argument.
Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.UI.MajIC

    Public Class StoredProcComboItem
        Inherits GallaTor.UI.Core.ComboItem(Of String, String)

        Public Sub New(proc As Lordaren.Elevage.Objets.MajIC.StoredProcs)
            MyBase.New(proc.Id, proc.FullName, proc)
        End Sub

    End Class

End Namespace
