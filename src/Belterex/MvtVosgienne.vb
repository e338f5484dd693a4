Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports GallaTor.Domain.Entities

Namespace Belterex

    ''' <summary>
    ''' Mouvement EDE d'un bovin de race Vosgienne
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class MvtVosgienne
        Inherits BaseMouvement
        Implements ICopyable(Of MvtVosgienne)

#Region " SERIALISATION "

        ''' <summary>
        ''' The serialization runtime uses this constructor. BaseMouvement restores all the state.
        ''' </summary>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Retourne les données de l'entité sous forme (0609-SECUR)
        ''' </summary>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' This type holds no extra fields, so only the base data is written. The writer is checked
        ''' before the base call.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            'appel de la méthode parente

            MyBase.InternalSerializeOwnedData(writer,
                                   context)
        End Sub

#End Region

        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' This relies on CopyCore returning an MvtVosgienne; otherwise the cast throws.
        ''' </summary>
        Public Overloads Function Copy() As MvtVosgienne Implements ICopyable(Of MvtVosgienne).Copy
            Return CType(Me.CopyCore(), MvtVosgienne)
        End Function

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Mouvement d'un bovin (Race Vosgienne)"
            End Get
        End Property

        ''' <summary>
        ''' This maps one result row. Every column read below must exist in the table.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            'Le Numéro et et national du bovin
            MyBase.SetNumAnimal(dRow.Item("COPAIP").ToString, dRow.Item("NUNATI").ToString)

            'Le numero de cheptel
            MyBase.SetCheptel(dRow.Item("COPACH").ToString, dRow.Item("CHEIPG").ToString)

            'La date de l'entrée du mouvement
            MyBase.SetDateEntree(DateOnlyHelper.FromDB(dRow, "DAENCH"))

            'Le type d'entrée
            MyBase.SetCauseEntree(dRow.Item("CAENTR").ToString)

            'Si c'est une sortie, la date est valorisée
            If Not dRow.IsNull("DASORT") Then MyBase.SetDateSortie(DateOnlyHelper.FromDB(dRow, "DASORT")) Else MyBase.SetDateSortie(Nothing)

            'Le type de sortie
            If Not dRow.IsNull("CASORT") Then MyBase.SetCauseSortie(dRow.Item("CASORT").ToString) Else MyBase.SetCauseSortie(String.Empty)

            'La commune du vendeur
            If Not dRow.IsNull("COOVEN") Then MyBase.SetNomVendeur(dRow.Item("COOVEN").ToString) Else MyBase.SetNomVendeur(String.Empty)

            'Les données d'identification du vendeur (cheptel d'origine)
            If Not dRow.IsNull("COPAVE") And Not dRow.IsNull("NUCHVE") Then
                ' This is reached only when both the country code and the number are present.
                MyBase.SetCheptVendeur(dRow.Item("COPAVE").ToString, dRow.Item("NUCHVE").ToString)
            Else
                ' A partial seller identifier is discarded, and both parts become empty.
                MyBase.SetCheptVendeur(String.Empty, String.Empty)
            End If

            'La commune de l'acheteur
            If Not dRow.IsNull("COOACH") Then MyBase.SetNomAcheteur(dRow.Item("COOACH").ToString) Else MyBase.SetNomAcheteur(String.Empty)

            'Les données d'identificaiton de l'acheteur (cheptel de destination)
            If Not dRow.IsNull("COPAAC") And Not dRow.IsNull("NUCHAC") Then
                ' The buyer follows the same rule: both parts must be present.
                MyBase.SetCheptAcheteur(dRow.Item("COPAAC").ToString, dRow.Item("NUCHAC").ToString)
            Else
                MyBase.SetCheptAcheteur(String.Empty, String.Empty)
            End If

        End Sub

        ''' <summary>
        ''' Supprimer les rechargement depuis la source des données de la donnée de départ
        ''' car l'entité métier est un historique en lecture seule
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' This history is read-only, so its rows are never reloaded from the source.
                ' Asking for one raises the no-reload exception.
                MyBase.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        Protected Overrides Function LoadCoordonneesCheptel(chep As IdentifiantCheptel) As IAdresse
            ' A Nothing identifier returns Nothing without any load.
            Return If(chep Is Nothing, Nothing, CheptelVosgienne.Load(chep))
        End Function

        ''' <summary>
        ''' Le bovin concerné par le mouvement
        ''' </summary>
        Public ReadOnly Property Bovin As BovinVosgienne
            Get
                ' BovinVosgienne.Load is called on every read and nothing is kept on this
                ' instance, so each read repeats the load.
                Return BovinVosgienne.Load(MyBase.NumeroBovin)
            End Get
        End Property

        ''' <summary>
        ''' Le cheptel lié au mouvement
        ''' </summary>
        Public ReadOnly Property Cheptel As CheptelVosgienne
            Get
                ' CheptelVosgienne.Load is likewise called on every read.
                Return CheptelVosgienne.Load(MyBase.NumeroCheptel)
            End Get
        End Property

    End Class

End Namespace
