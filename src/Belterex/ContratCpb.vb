Imports GallaTor.Objets.Core
Imports GallaTor.Data.SqlServer
Imports GallaTor.Extensions

Imports Lordaren.Data
Imports GallaTor.TimeDateHelpers
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Représente un contrat C.P.B d'un cheptel ...
    ''' </summary>
    ''' 
    <Serializable()>
    Public NotInheritable Class ContratCpb
        Inherits DataEntity
        Implements ICopyable(Of ContratCpb)


#Region "|   Champs privés de la classe   |"

        Private _NumeroCheptel As IdentifiantCheptel
        Private _DtDebutCPB As DateOnly
        Private _CodeRace As String
        Private _TypeContrat As String
        Private _CodeCps As String
        Private _TypeProg As String
        Private _CodeFinContrat As String
        Private _DtFinCPB As DateOnly
        Private _LoadedDtSignatureContrat As Boolean
        Private _DtSignatureContrat As DateOnly

#End Region


#Region "|   Constructeurs de la classe   |"

        ''' <summary>
        ''' Constructeur standard
        ''' </summary>
        ''' <param name="dRow">
        ''' La ligne des données correspondant à l'identification du contrat CPB
        ''' </param>
        ''' <param name="rowPosition">
        ''' La position dans le DataSet de dRow
        ''' </param>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Constructeur utilisé pour la sérialisation (Core.Serialization)
        ''' </summary>
        ''' <param name="info">
        ''' Les informations sur les données sérialisées
        ''' </param>
        ''' <param name="context">
        ''' Le contexte de sérialisation
        ''' </param>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo,
                        context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

        End Sub

#End Region


#Region "|   Méthodes de la classe (Core : ISerializable)   |"

        ''' <summary>
        ''' Obtient les données de sérialisation de cette instance
        ''' </summary>
        ''' <param name="info">
        ''' La destination de sérialisation.
        ''' </param>
        ''' <param name="context">
        ''' Le contexte de sérialisation.
        ''' </param>
        ' Note : voir la spécification de classe / questions de sécurité.
        <System.Security.SecurityCritical> _
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
                                           context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub


        ''' <summary>
        ''' Sérialise les données de l'instance
        ''' </summary>
        ''' <param name="writer">
        ''' L'objet de gestion de la sérialisation
        ''' </param>
        ''' <param name="context">
        ''' Un éventuel contexte transmis pour la sérialisation
        ''' </param>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)

            MyBase.InternalSerializeOwnedData(writer, context)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            ' The write order is the wire format read back by InternalDeserializeOwnedData; both
            ' methods must change together.
            writer.WriteObject(_NumeroCheptel)
            writer.WriteOptimized(_DtDebutCPB)
            writer.WriteOptimized(_CodeRace)
            writer.WriteOptimized(_TypeContrat)
            writer.WriteOptimized(_CodeCps)
            writer.WriteOptimized(_TypeProg)
            writer.WriteOptimized(_CodeFinContrat)
            writer.WriteOptimized(_DtFinCPB)
            ' The flag goes through the BinaryWriter base directly, and the read side uses
            ' BinaryReader.ReadBoolean at the same position; both casts rely on the serializer
            ' types deriving from the System.IO ones.
            DirectCast(writer, System.IO.BinaryWriter).Write(_LoadedDtSignatureContrat)
            ' The signature date travels with its loaded flag, so a deserialized copy whose flag
            ' was set does not query InfoCheptel again.
            writer.WriteOptimized(_DtSignatureContrat)

        End Sub

        ''' <summary>
        ''' Charge les données désérialisées dans les données de l'instance
        ''' </summary>
        ''' <param name="reader">
        ''' L'objet de gestion de la désérialisation
        ''' </param>
        ''' <param name="context">
        ''' Un éventuel contexte transmis pour la désérialisation
        ''' </param>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)

            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _NumeroCheptel = DirectCast(.ReadObject, IdentifiantCheptel)
                _DtDebutCPB = .ReadOptimizedDateOnly
                _CodeRace = .ReadOptimizedString
                _TypeContrat = .ReadOptimizedString
                _CodeCps = .ReadOptimizedString
                _TypeProg = .ReadOptimizedString
                _CodeFinContrat = .ReadOptimizedString
                _DtFinCPB = .ReadOptimizedDateOnly
                ' Must stay between _DtFinCPB and _DtSignatureContrat to match the writer.
                _LoadedDtSignatureContrat = DirectCast(reader, System.IO.BinaryReader).ReadBoolean
                _DtSignatureContrat = .ReadOptimizedDateOnly
            End With

        End Sub

        ''' <summary>
        ''' Réalise une copie de l'objet
        ''' </summary>
        ''' <returns>
        ''' L'objet copié
        ''' </returns>
        Public Function Copy() As ContratCpb Implements ICopyable(Of ContratCpb).Copy
            Return DirectCast(MyBase.CopyCore(), ContratCpb)
        End Function

#End Region


#Region "|   Propriétés de la classe (Métier Core : Identité et requêtage de l'entité)   |"

        ''' <summary>
        ''' Accède à l'identité intrinsèque de l'entité ...
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' Identity has the form "<cheptel>-<race> [<start date>]". The date uses the
                ' current culture's short date format, so the same contract can give different
                ' strings on differently configured machines.
                Return "{0}-{1} [{2}]".ToFormatInvariant(_NumeroCheptel.ToString, _CodeRace, _DtDebutCPB.ToShortDateString)
            End Get
        End Property

        ''' <summary>
        ''' Retourne le type de l'entité métier ...
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Contrat C.P.B"
            End Get
        End Property

        ''' <summary>
        ''' Procède à l'initialisation de l'entité depuis une ligne de données
        ''' </summary>
        ''' <param name="dRow">
        ''' Les données de l'entité à gérer
        ''' </param>
        ''' <param name="rowPosition">
        ''' Le numéro de la ligne dRow dans la DataTable source
        ''' </param>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            ' Unlike the CL contract, the country code comes from the CpCheptel column instead of
            ' a fixed value.
            _NumeroCheptel = New IdentifiantCheptel(dRow("CpCheptel").ToString, dRow("Cheptel").ToString)
            _DtDebutCPB = DateOnlyHelper.FromDB(dRow, "TDDebCon")
            _CodeRace = dRow("CodeRace").ToString
            _TypeContrat = dRow("TypeContrat").ToString
            _CodeCps = If(dRow.IsNull("CodeCps"), String.Empty, dRow("CodeCps").ToString)
            ' TypeProg is trimmed; the other string columns keep whatever padding the database
            ' returns.
            _TypeProg = If(dRow.IsNull("TypeProg"), String.Empty, dRow("TypeProg").ToString.Trim())
            _CodeFinContrat = If(dRow.IsNull("CodeFinContrat"), String.Empty, dRow("CodeFinContrat").ToString())
            _DtFinCPB = DateOnlyHelper.FromDB(dRow, "TDFinCon")
            ' Resetting the flag on every fill, reloads included, makes the next
            ' DateSignatureContratCpb read fetch the date again.
            _LoadedDtSignatureContrat = False
            ' Nothing assigns the default DateOnly, which is DateOnly.MinValue.
            _DtSignatureContrat = Nothing

        End Sub

        ''' <summary>
        ''' Relit depuis la base de données la ligne de données de l'entité
        ''' afin de disposer des dernières données disponibles.
        ''' </summary>
        ''' <returns>
        ''' Les données de l'entité en cours de rechargement
        ''' </returns>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Cheptel, start date, race code and contract type together are the key used to
                ' find the row again.
                Return ReadData(_NumeroCheptel, _DtDebutCPB, _CodeRace, _TypeContrat)
            End Get
        End Property

#End Region


#Region "|   Propriétés de la classe (Informations spécialisées)   |"

        ''' <summary>
        ''' Numéro du cheptel de l'élevage
        ''' </summary>
        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
            Get
                Return _NumeroCheptel
            End Get
        End Property

        ''' <summary>
        ''' Date de début du contrat
        ''' </summary>
        Public ReadOnly Property DateDebutContrat As DateOnly
            Get
                Return _DtDebutCPB
            End Get
        End Property

        ''' <summary>
        ''' Code de la race
        ''' </summary>
        Public ReadOnly Property CodeRace As String
            Get
                Return _CodeRace
            End Get
        End Property

        ''' <summary>
        ''' Type de contrat
        ''' </summary>
        Public ReadOnly Property TypeContrat As String
            Get
                Return _TypeContrat
            End Get
        End Property

        ''' <summary>
        ''' Code du CPS
        ''' </summary>
        Public ReadOnly Property CodeCps As String
            Get
                Return _CodeCps
            End Get
        End Property

        ''' <summary>
        ''' Type de programme du contrat CPB.
        ''' </summary>
        Public ReadOnly Property TypeProg As String
            Get
                Return _TypeProg
            End Get
        End Property

        ''' <summary>
        ''' Code de la fin du contrat
        ''' </summary>
        Public ReadOnly Property CodeFinContrat As String
            Get
                Return _CodeFinContrat
            End Get
        End Property

        ''' <summary>
        ''' Date de la fin de contrat
        ''' </summary>
        Public ReadOnly Property DateFinContrat As DateOnly
            Get
                Return _DtFinCPB
            End Get
        End Property

        ''' <summary>
        ''' Accès au cheptel de l'élevage ...
        ''' </summary>
        Public ReadOnly Property Cheptel As Cheptel
            Get
                ' Not cached: every access runs Cheptel.Load again.
                Return Cheptel.Load(_NumeroCheptel)
            End Get
        End Property

        ''' <summary>
        ''' Donne l'état du contrat ...
        ''' </summary>
        Public ReadOnly Property ContratClos As Boolean
            Get
                ' Closed when the end date is anything other than DateOnly.MinValue.
                Return _DtFinCPB <> DateOnly.MinValue
            End Get
        End Property

        ''' <summary>
        ''' Donne la date de signature du Contrat CPB
        ''' </summary>
        Public ReadOnly Property DateSignatureContratCpb As DateOnly
            Get

                If Not _LoadedDtSignatureContrat Then

                    ' Lazy load: at most one lookup per instance until the next fill.
                    Dim infoChept As InfoCheptel = InfoCheptel.Load(_NumeroCheptel)
                    ' If no InfoCheptel exists the date stays at the default value and the flag is
                    ' still set, so the missing record is not looked up again for this instance.
                    _DtSignatureContrat = If(infoChept IsNot Nothing, infoChept.DateSignatureContratCpb, Nothing)
                    _LoadedDtSignatureContrat = True

                End If

                Return _DtSignatureContrat

            End Get
        End Property


        ''' <summary>
        ''' Lecteur de données ...
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' L'identifiant de l'élevage considérée.
        ''' </param>
        ''' <param name="dtDebut">
        ''' La date de début du contrat CPB.
        ''' </param>
        ''' <param name="codeRace">
        ''' Le code de la race
        ''' </param>
        ''' <param name="typeContrat">
        ''' Le type du contrat CPB
        ''' </param>
        ''' <returns>
        ''' La ligne des données de l'entité demandée
        ''' </returns>
        Private Shared Function ReadData(numeroCheptel As IdentifiantCheptel,
                                         dtDebut As DateOnly,
                                         codeRace As String,
                                         typeContrat As String
                                        ) As DataRow

            Dim dRow As DataRow = Nothing

            ' A Nothing identifier returns Nothing without touching the database; Load checks the
            ' identifier before calling, ReloadDataRow does not.
            If numeroCheptel IsNot Nothing Then

                With NewEdeDataWorker.NewInstance
                    dRow = .GetDataRow(CommandType.StoredProcedure,
                                       "belterex.sp_get_ECB",
                                       New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                       New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                       New SqlParameter("@dtDebut", dtDebut),
                                       New SqlParameter("@CodeRace", codeRace),
                                       New SqlParameter("@TypeContrat", typeContrat))
                End With

            End If

            Return dRow

        End Function

        ''' <summary>
        ''' Recherche le contrat représenté par les caractéristiques en paramètre ...
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' L'identifiant de l'élevage considéré.
        ''' </param>
        ''' <param name="dtDebut">
        ''' Date de début du contrat
        ''' </param>
        ''' <param name="codeRace">
        ''' Le code de la race de l'élevage
        ''' </param>
        ''' <param name="typeContrat">
        ''' Le type de contrat de l'élevage
        ''' </param>
        ''' <returns>
        ''' L'entité recherchée
        ''' </returns>
        Public Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                    dtDebut As DateOnly,
                                    codeRace As String,
                                    typeContrat As String
                                   ) As ContratCpb

            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

            Dim drw As DataRow = ReadData(numeroCheptel, dtDebut, codeRace, typeContrat)
            ' Nothing when no row matches the four key values.
            Return If(drw IsNot Nothing, New ContratCpb(drw, 1), Nothing)

        End Function

#End Region

    End Class

End Namespace
