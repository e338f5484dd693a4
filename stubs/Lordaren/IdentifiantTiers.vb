' Stand-in for Lordaren.InterServices.Objets.IdentifiantTiers (outside framework, not available):
' the number of a third party (herd, holder, ...) with its type, and the holder it is linked to.
Namespace Lordaren.InterServices.Objets

    <Serializable>
    Public Class IdentifiantTiers

        Public Sub New(typeTiers As Integer, codePays As String, numero As String)
            Me.New(typeTiers, codePays, numero, numero)
        End Sub

        Public Sub New(typeTiers As Integer, codePays As String, numero As String, numeroDetenteur As String)
            Me.TypeTiers = typeTiers
            Me.CodePays = codePays
            Me.Numero = numero
            Me.NumeroDetenteur = numeroDetenteur
        End Sub

        Public ReadOnly Property TypeTiers As Integer
        Public ReadOnly Property CodePays As String
        Public ReadOnly Property Numero As String
        Public ReadOnly Property NumeroDetenteur As String

    End Class

End Namespace
