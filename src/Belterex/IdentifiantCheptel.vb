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

        ''' <summary>
        ''' The herd number without the country code in front.
        ''' </summary>
        Public ReadOnly Property NumeroSansEntete As String
            Get
                Return Me.Numero
            End Get
        End Property

        ''' <summary>
        ''' The department, from the first two digits of the herd number ("67123456" gives 67).
        ''' </summary>
        Public Function ToDepartement() As GallaTor.Objets.References.Departement
            Return CType(CInt(Me.Numero.Substring(0, 2)), GallaTor.Objets.References.Departement)
        End Function

        Public Overrides Function ToString() As String
            Return Me.CodePays & Me.Numero
        End Function

    End Class

End Namespace
