Namespace Belterex

    ''' <summary>
    ''' Identifier of a herd: country code and herd number. A herd is a third party of type 1.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class IdentifiantCheptel
        Inherits Global.Lordaren.InterServices.Objets.IdentifiantTiers

        Private Const _TYPE_TIERS_CHEPTEL As Integer = 1

        Public Sub New(ByVal codePays As String, ByVal numero As String)
            MyBase.New(_TYPE_TIERS_CHEPTEL, codePays, numero)
        End Sub

        Public Sub New(ByVal numeroTiers As Global.Lordaren.InterServices.Objets.IdentifiantTiers)
            MyBase.New(_TYPE_TIERS_CHEPTEL, numeroTiers.CodePays, numeroTiers.Numero, numeroTiers.NumeroDetenteur)
        End Sub

        Public Overrides Function ToString() As String
            Return Me.CodePays & Me.Numero
        End Function

    End Class

End Namespace
