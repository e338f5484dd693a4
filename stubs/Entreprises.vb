' Stand-in for Octagri.Objets and Bellemex.Objets (frameworks of the group's companies, not
' available): the company a third party belongs to in each of them, known by its identifier.
Namespace Octagri.Objets

    ''' <summary>
    ''' The Octagri company a third party belongs to.
    ''' </summary>
    <Serializable>
    Public Class EntrepriseOctagri

        Public Sub New(idEntreprise As Integer)
            Me.IdEntreprise = idEntreprise
        End Sub

        Public ReadOnly Property IdEntreprise As Integer

    End Class

End Namespace

Namespace Bellemex.Objets

    ''' <summary>
    ''' The Bellemex company a third party belongs to.
    ''' </summary>
    <Serializable>
    Public Class EntrepriseBellemex

        Public Sub New(idEntreprise As Integer)
            Me.IdEntreprise = idEntreprise
        End Sub

        Public ReadOnly Property IdEntreprise As Integer

    End Class

End Namespace
