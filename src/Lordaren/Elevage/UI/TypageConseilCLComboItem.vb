' Pairs a TypageConseilCL code with its display text, forwarding both unchanged to the GallaTor
' ComboItem base constructor.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Elevage.UI

    Public NotInheritable Class TypageConseilCLComboItem
        Inherits GallaTor.UI.Core.ComboItem(Of Objets.Belterex.TypageConseilCL, String)

        Public Sub New(id As Objets.Belterex.TypageConseilCL, description As String)
            MyBase.New(id, description)
        End Sub

    End Class

End Namespace
