Imports GallaTor.Data.SqlServer

Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.Belterex.DictionarySpecialized
Imports GallaTor.TimeDateHelpers
Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Représente le contrat de conseil CL d'un cheptel dans la base de données BELTEREX ...
    ''' </summary>
    ''' 
    <Serializable()>
    Public NotInheritable Class ContratConseilCL
        Inherits DataEntity
        Implements ICopyable(Of ContratConseilCL)


#Region "|   Champs privés de la classe   |"

        Private _UL As String
        Private _Cheptel As IdentifiantCheptel
        Private _CodTypAdh As String
        Private _LibTypAdh As String
        Private _DaDeb As DateOnly
        Private _DaFin As DateOnly
        Private _Departement As GallaTor.Objets.References.Departement

#End Region



#Region "|   Constructeurs de la classe   |"

        ''' <summary>
        ''' Constructeur standard
        ''' </summary>
        ''' <param name="dRow">
        ''' La ligne des données correspondant au contrat du conseil CL de l'entité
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
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)

            ' The write order here is the wire format. InternalDeserializeOwnedData reads the same
            ' fields in the same sequence after the base data, so a field added, removed or moved
            ' must change both methods together.
            writer.WriteOptimized(_UL)
            writer.WriteObject(_Cheptel)
            writer.WriteOptimized(_CodTypAdh)
            writer.WriteOptimized(_LibTypAdh)
            writer.WriteOptimized(_DaDeb)
            writer.WriteOptimized(_DaFin)
            ' Departement is stored as its Int32 value and cast back from an Int32 on read, so the
            ' two conversions must stay symmetric.
            writer.WriteOptimized(CType(_Departement, Integer))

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

            ' Must mirror InternalSerializeOwnedData field for field; one mismatch shifts every
            ' read that follows.
            With reader
                _UL = .ReadOptimizedString
                _Cheptel = DirectCast(.ReadObject, IdentifiantCheptel)
                _CodTypAdh = .ReadOptimizedString
                _LibTypAdh = .ReadOptimizedString
                _DaDeb = .ReadOptimizedDateOnly
                _DaFin = .ReadOptimizedDateOnly
                _Departement = CType(.ReadOptimizedInt32, GallaTor.Objets.References.Departement)

            End With

        End Sub

        ''' <summary>
        ''' Réalise une copie de l'objet
        ''' </summary>
        ''' <returns>
        ''' L'objet copié
        ''' </returns>
        Public Function Copy() As ContratConseilCL Implements ICopyable(Of ContratConseilCL).Copy
            Return DirectCast(CopyCore(), ContratConseilCL)
        End Function

#End Region



#Region "|   Propriétés de la classe (Métier Core : Identité et requêtage de l'entité)   |"

        ''' <summary>
        ''' Accède à l'identité intrinsèque de l'entité ...
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The UL number alone serves as the entity identity.
                Return _UL
            End Get
        End Property


        ''' <summary>
        ''' Retourne le type de l'entité métier ...
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Contrat Conseil CL"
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

            _UL = dRow("UL").ToString
            ' The country code is fixed to "FR" for these contracts; only the herd number comes
            ' from the row.
            _Cheptel = New IdentifiantCheptel("FR", dRow("Cheptel").ToString)
            ' The department is derived from the herd identifier rather than read from a column,
            ' so it always agrees with _Cheptel.
            _Departement = _Cheptel.ToDepartement
            _CodTypAdh = dRow("CodTypAdh").ToString
            ' A null label becomes an empty string. CodTypAdh is read with ToString directly,
            ' which also turns DBNull into an empty string.
            _LibTypAdh = If(dRow.IsNull("LibTypAdh"), String.Empty, dRow("LibTypAdh").ToString)
            _DaDeb = DateOnlyHelper.FromDB(dRow, "DaDeb")
            _DaFin = DateOnlyHelper.FromDB(dRow, "DaFin")

        End Sub

        ''' <summary>
        ''' Le contrat de conseil CL n'est pas destiné à être rechargé depuis la base ...
        ''' elle reste figée.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Reload is refused through the base helper; the Nothing return only satisfies the
                ' property signature.
                MyBase.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

#End Region



#Region "|   Propriétés de la classe (Informations spécialisées)   |"

        ''' <summary>
        ''' Le numéro UL de l'adhésion du Conseil des CL BELTEREX
        ''' </summary>
        Public ReadOnly Property NumeroUL As String
            Get
                Return _UL
            End Get
        End Property

        ''' <summary>
        ''' Le numéro du cheptel auquel est rattaché le contrat CL ...
        ''' </summary>
        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
            Get
                Return _Cheptel
            End Get
        End Property

        ''' <summary>
        ''' Le code du type d'adhésion CL de l'BELTEREX concernant le cheptel
        ''' </summary>
        Public ReadOnly Property CodeTypeAdhesion As String
            Get
                Return _CodTypAdh
            End Get
        End Property

        ''' <summary>
        ''' Le libellé du type d'adhésion CL de l'BELTEREX concernant le cheptel
        ''' </summary>
        Public ReadOnly Property LibelleTypeAdhesion As String
            Get
                Return _LibTypAdh
            End Get
        End Property

        ''' <summary>
        ''' La date de début de l'adhésion du Conseil des CL BELTEREX
        ''' </summary>
        Public ReadOnly Property DateDebutContrat As DateOnly
            Get
                Return _DaDeb
            End Get
        End Property

        ''' <summary>
        ''' La date de fin de l'adhésion au Conseil des CL BELTEREX
        ''' </summary>
        Public ReadOnly Property DateFinContrat As DateOnly
            Get
                Return _DaFin
            End Get
        End Property

        ''' <summary>
        ''' Le département d'affectation du cheptel cible par ce contrat du conseil CL BELTEREX
        ''' </summary>
        Public ReadOnly Property Departement As GallaTor.Objets.References.Departement
            Get
                Return _Departement
            End Get
        End Property

        ''' <summary>
        ''' Accède au cheptel titulaire du contrat
        ''' </summary>
        Public ReadOnly Property Cheptel As Cheptel
            Get
                ' Not cached: every access runs Cheptel.Load again.
                Return Cheptel.Load(_Cheptel)
            End Get
        End Property


        ''' <summary>
        ''' Donne le type de typage CL du cheptel contracté au Conseil CL BELTEREX ...
        ''' </summary>
        Public ReadOnly Property TypeConseilCL As TypageConseilCL
            Get
                ' Derived from _CodTypAdh on each call; only the code is serialized, never the
                ' derived type.
                Return TypeConseilCLDictionary.GetTypeContratCL(_CodTypAdh)
            End Get
        End Property

        ''' <summary>
        ''' Accède au libellé du type de typage CL du cheptel 
        ''' dans la signature du contrat avec le Conseil CL BELTEREX
        ''' </summary>
        Public ReadOnly Property LibelleTypeConseilCL As String
            Get
                ' A new dictionary is built on each access.
                Dim dico = New TypeConseilCLDictionary

                ' A type missing from the dictionary yields the literal "## ERROR ##" instead of
                ' an exception, so callers comparing or displaying labels must expect that marker.
                If Not dico.ContainsKey(TypeConseilCL) Then
                    Return "## ERROR ##"
                End If

                Return dico(TypeConseilCL)

            End Get
        End Property

        ''' <summary>
        ''' Donne le type de typage CL simplifié pour le cheptel contracté au Conseil CL BELTEREX ...
        ''' </summary>
        Public ReadOnly Property TypeConseilCLSimplifie As TypageConseilCL
            Get
                Return TypeConseilCLDictionary.GiveTypeAdhesionSimplifiee(TypeConseilCL)
            End Get
        End Property


        ''' <summary>
        ''' Accède au libellé du type de typage CL du cheptel 
        ''' dans la signature du contrat avec le Conseil CL BELTEREX
        ''' une fois simplifié.
        ''' </summary>
        Public ReadOnly Property LibelleTypeConseilCLSimplifie As String
            Get
                Dim dico = New TypeConseilCLDictionary

                ' Same rule as LibelleTypeConseilCL: an unknown simplified type gives "## ERROR
                ' ##".
                If Not dico.ContainsKey(TypeConseilCLSimplifie) Then
                    Return "## ERROR ##"
                End If

                Return dico(TypeConseilCLSimplifie)

            End Get
        End Property

        ''' <summary>
        ''' Indique si le contrat a été clos
        ''' </summary>
        Public ReadOnly Property ContratClos As Boolean
            Get
                ' A contract counts as closed as soon as its end date differs from
                ' DateOnly.MinValue; an end date left at MinValue means the contract is still
                ' open.
                Return _DaFin <> DateOnly.MinValue
            End Get
        End Property


        ''' <summary>
        ''' Recherche le contrat du cheptel référencé avec le Conseil CL BELTEREX
        ''' à la date référencée en paramètre ...
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel dont on cherche le contrat courant avec le Conseil CL BELTEREX
        ''' </param>
        ''' <param name="dtRech">
        ''' La date de référence pour retrouver le cheptel à cette date particulière.
        ''' </param>
        ''' <returns>
        ''' Le contrat du cheptel avec le Conseil CL à la date cible
        ''' Nothing si le cheptel n'a pas de contrat CL à cette date
        ''' </returns>
        Public Shared Function Load(chept As Cheptel, dtRech As DateOnly) As ContratConseilCL

            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return Load(chept.NumeroCheptel, dtRech)

        End Function

        ''' <summary>
        ''' Recherche le contrat du cheptel référencé avec le Conseil CL BELTEREX
        ''' à la date référencée en paramètre ...
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' L'identifiant du cheptel dont on cherche le contrat courant avec le Conseil CL BELTEREX
        ''' </param>
        ''' <param name="dtRech">
        ''' La date de référence pour retrouver le cheptel à cette date particulière.
        ''' </param>
        ''' <returns>
        ''' Le contrat du cheptel avec le Conseil CL à la date cible
        ''' Nothing si le cheptel n'a pas de contrat CL à cette date
        ''' </returns>
        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, dtRech As DateOnly) As ContratConseilCL

            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

            With NewEdeDataWorker.NewInstance

                ' Only the herd number is sent; the country code held by the identifier is not a
                ' parameter of this procedure.
                Dim dRow = .GetDataRow(CommandType.StoredProcedure,
                                       "belterex.sp_get_CL_HIS_ADHCL_ChepDtRech",
                                       New SqlParameter("@DtRech", dtRech),
                                       New SqlParameter("@Cheptel", numeroCheptel.Numero)
                                      )

                If dRow IsNot Nothing Then
                    Return New ContratConseilCL(dRow, 1)
                End If

            End With

            ' Nothing, not an exception, signals that the herd had no CL contract at dtRech.
            Return Nothing

        End Function

#End Region


    End Class

End Namespace
