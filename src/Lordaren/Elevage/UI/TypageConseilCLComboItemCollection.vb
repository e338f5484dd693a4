' Keeps TypageConseilCLComboItem entries. The Add overload wraps a code and a description in a new
' item, and the base is built with False, as in the other combo collections here.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Elevage.UI

    Public NotInheritable Class TypageConseilCLComboItemCollection
        Inherits GallaTor.UI.Core.ComboItemCollection(Of Objets.Belterex.TypageConseilCL, String, TypageConseilCLComboItem)

        Public Sub New()
            MyBase.New(False)
        End Sub

        Public Sub Add(id As Objets.Belterex.TypageConseilCL, description As String)
            MyBase.Add(New TypageConseilCLComboItem(id, description))
        End Sub

    End Class

End Namespace
