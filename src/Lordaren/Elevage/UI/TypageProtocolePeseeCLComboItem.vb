' Couples a TypageProtocolePeseeCL code with a description for display, handing both unchanged to
' the GallaTor ComboItem base constructor.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Elevage.UI

    Public NotInheritable Class TypageProtocolePeseeCLComboItem
        Inherits GallaTor.UI.Core.ComboItem(Of Objets.Belterex.TypageProtocolePeseeCL, String)

        Public Sub New(id As Objets.Belterex.TypageProtocolePeseeCL, description As String)
            MyBase.New(id, description)
        End Sub

    End Class

End Namespace
