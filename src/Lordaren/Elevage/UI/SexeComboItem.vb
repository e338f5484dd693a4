' Pairs an Objets.Belterex.Sexe value with a description text for a combo list, passing both
' unchanged to the GallaTor ComboItem base.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Elevage.UI

    Public NotInheritable Class SexeComboItem
        Inherits GallaTor.UI.Core.ComboItem(Of Objets.Belterex.Sexe, String)

        Public Sub New(id As Objets.Belterex.Sexe, description As String)
            MyBase.New(id, description)
        End Sub

    End Class

End Namespace
