' Holds SexeComboItem entries for a combo list. The Add overload builds the item from a value and
' a description, so callers need not create SexeComboItem themselves.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Elevage.UI

    Public NotInheritable Class SexeComboItemCollection
        Inherits GallaTor.UI.Core.ComboItemCollection(Of Objets.Belterex.Sexe, String, SexeComboItem)

        Public Sub New()
            MyBase.New(False)
        End Sub

        Public Sub Add(id As Objets.Belterex.Sexe, description As String)
            MyBase.Add(New SexeComboItem(id, description))
        End Sub

    End Class

End Namespace
