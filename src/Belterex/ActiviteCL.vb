Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports GallaTor.TimeDateHelpers
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets
Imports GallaTor.Extensions

Namespace Belterex

    ''' <summary>
    ''' Classe représentant une activité CL.
    ''' </summary>
    ''' <remarks>Les activités CL sont obtenues depuis Arsoé et concernent exclusivement les types A2, A4, A5.</remarks>
    <Serializable()>
    Public NotInheritable Class ActiviteCL
        Inherits DataEntity
        Implements ICopyable(Of ActiviteCL)


#Region "Constructeurs"

        ''' <summary>
        ''' Private, so instances come only from the loading paths, for example Load below.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub


        ''' <summary>
        ''' Deserialization constructor used by the runtime for ISerializable types; the base class
        ''' restores the state.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region


#Region "Serialization"

        ''' <summary>
        ''' Only the base data is written here; this class's own fields go through
        ''' InternalSerializeOwnedData.
        ''' </summary>
        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub


        ''' <summary>
        ''' Every field is written in a fixed order that InternalDeserializeOwnedData reads back one
        ''' for one. A field added, removed or moved here must change at the same place there, and
        ''' each writer must pair with its reader: WriteOptimized with ReadOptimized of the same
        ''' type, Write with ReadBoolean or ReadByte, WriteObject with ReadObject.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter,
                                                       ByVal context As Object)

            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            ' The base data goes first, matching the base read that comes first in
            ' InternalDeserializeOwnedData.
            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_CalculTemps)
            writer.WriteOptimized(_Controleur)
            writer.WriteOptimized(_TypeActivite)
            writer.WriteOptimized(_Libelle)
            writer.WriteOptimized(_DateActivite)
            writer.WriteOptimized(_NbJour)
            ' The Boolean uses plain Write because its reader is ReadBoolean.
            writer.Write(_OrdreMission)
            writer.WriteOptimized(_Preparation)
            writer.WriteOptimized(_Lieu)
            writer.WriteOptimized(_Note1)
            writer.WriteOptimized(_Note2)
            writer.WriteOptimized(_Validation)
            writer.WriteOptimized(_Km)
            writer.WriteOptimized(_HeureDebut)
            writer.WriteOptimized(_HeureFin)
            writer.WriteOptimized(_Vehicule)
            writer.WriteOptimized(_NumeroUL)
            writer.WriteOptimized(_Nombre)
            writer.WriteOptimized(_HeureRef)
            ' WriteObject is used because the herd identifier is Nothing when the Cheptel column
            ' was null.
            writer.WriteObject(_NumeroCheptel)
            writer.WriteOptimized(_FraisForfait)
            writer.WriteOptimized(_FraisNombre)
            writer.WriteOptimized(_FraisReel)
            writer.WriteOptimized(_LP_Nb_Agent)
            writer.WriteOptimized(_LP_Effectif)
            writer.WriteOptimized(_LP_ResponsableMesure)
            writer.WriteOptimized(_LP_TraiteObservee)
            writer.WriteObject(_Annee)
            ' The month is a Byte written with plain Write, read back with ReadByte.
            writer.Write(_Mois)
            writer.WriteOptimized(_AnneeMois)
            writer.WriteOptimized(_NbMinutes)
            writer.Write(_DonneeCorrigee)
            writer.WriteObject(_UL)

        End Sub


        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader,
                                                             ByVal context As Object)

            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

            ' The base state is read before the own fields, mirroring the write order.
            MyBase.InternalDeserializeOwnedData(reader, context)


            With reader
                _CalculTemps = .ReadOptimizedTimeSpan()
                _Controleur = .ReadOptimizedString()
                _TypeActivite = .ReadOptimizedString()
                _Libelle = .ReadOptimizedString()
                _DateActivite = .ReadOptimizedDateOnly()
                _NbJour = .ReadOptimizedDecimal()
                _OrdreMission = .ReadBoolean()
                _Preparation = .ReadOptimizedString()
                _Lieu = .ReadOptimizedString()
                _Note1 = .ReadOptimizedString()
                _Note2 = .ReadOptimizedString()
                _Validation = .ReadOptimizedString()
                _Km = .ReadOptimizedInt16()
                _HeureDebut = .ReadOptimizedTimeOnly()
                _HeureFin = .ReadOptimizedTimeOnly()
                _Vehicule = .ReadOptimizedString()
                _NumeroUL = .ReadOptimizedString()
                _Nombre = .ReadOptimizedInt16()
                _HeureRef = .ReadOptimizedTimeSpan()
                ' DirectCast of Nothing gives Nothing, so an activity without a herd deserializes
                ' back without one.
                _NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
                _FraisForfait = .ReadOptimizedDecimal()
                _FraisNombre = .ReadOptimizedDecimal()
                _FraisReel = .ReadOptimizedDecimal()
                _LP_Nb_Agent = .ReadOptimizedString()
                _LP_Effectif = .ReadOptimizedInt16()
                _LP_ResponsableMesure = .ReadOptimizedString()
                _LP_TraiteObservee = .ReadOptimizedString()
                _Annee = DirectCast(.ReadObject(), Annee)
                _Mois = .ReadByte()
                _AnneeMois = .ReadOptimizedString()
                _NbMinutes = .ReadOptimizedInt32()
                _DonneeCorrigee = .ReadBoolean()
                _UL = DirectCast(.ReadObject(), UniteLaitiere)

            End With

        End Sub


        ''' <summary>
        ''' Shadows the base Copy so callers get an ActiviteCL without casting; the copy itself is
        ''' done by CopyCore.
        ''' </summary>
        Public Shadows Function Copy() As ActiviteCL Implements ICopyable(Of ActiviteCL).Copy

            Return DirectCast(MyBase.CopyCore(), ActiviteCL)

        End Function

#End Region

#Region "Propriétés"

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The text is the short date, '-', the agent number, ':' and the activity type.
                ' ToShortDateString follows the current culture, so the same activity yields
                ' different text under different cultures.
                Return "{0}-{1}:{2}".ToFormatInvariant(_DateActivite.ToShortDateString(), _Controleur, _TypeActivite)
            End Get
        End Property


        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Activité d'un agent CL"
            End Get
        End Property


        ''' <summary>
        ''' Nullable columns fall back to an empty string, zero or Nothing. Controleur, Type,
        ''' OrdreDeMission, Annee, Mois, AnneeMois, IdActivite and DonneeCorrigee are read without a
        ''' null check: a DBNull in one of the CBool, CByte, CShort or CInt conversions throws
        ''' InvalidCastException. ToString on DBNull gives an empty string.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            ' The column holds a date and time; only the time of day is kept. A stored time of
            ' 02:30 gives 2 h 30 min, and null gives zero.
            _CalculTemps = If(dRow.IsNull("CalculTemps"), TimeSpan.Zero, CDate(dRow("CalculTemps")).TimeOfDay())
            _Controleur = dRow("Controleur").ToString()
            _TypeActivite = dRow("Type").ToString()
            _Libelle = If(dRow.IsNull("Libelle"), String.Empty, dRow("Libelle").ToString())

            _DateActivite = DateOnlyHelper.FromDB(dRow, "Date")

            _NbJour = If(dRow.IsNull("NbJour"), 0, CDec(dRow("NbJour")))
            _OrdreMission = CBool(dRow("OrdreDeMission"))
            _Preparation = If(dRow.IsNull("Preparation"), String.Empty, dRow("Preparation").ToString())
            _Lieu = If(dRow.IsNull("Lieu"), String.Empty, dRow("Lieu").ToString())
            _Note1 = If(dRow.IsNull("Note1"), String.Empty, dRow("Note1").ToString())
            _Note2 = If(dRow.IsNull("Note2"), String.Empty, dRow("Note2").ToString())
            _Validation = If(dRow.IsNull("Validation"), String.Empty, dRow("Validation").ToString())
            ' Both branches are typed Short so that the If expression stays Short.
            _Km = If(dRow.IsNull("Km"), CType(0, Short), CType(dRow("Km"), Short))

            _HeureDebut = TimeOnlyHelper.FromDB(dRow, "HeureDebut")

            _HeureFin = TimeOnlyHelper.FromDB(dRow, "HeureFin")

            _Vehicule = If(dRow.IsNull("Vehicule"), String.Empty, dRow("Vehicule").ToString())
            _NumeroUL = If(dRow.IsNull("UL"), String.Empty, dRow("UL").ToString())
            _Nombre = If(dRow.IsNull("Nb"), CType(0, Short), CType(dRow("Nb"), Short))
            _HeureRef = If(dRow.IsNull("HeureRef"), TimeSpan.Zero, CDate(dRow("HeureRef")).TimeOfDay())
            ' The herd number is stored without a country, so the "FR" prefix is added here. A
            ' null column leaves the identifier Nothing, and Cheptel then returns Nothing.
            _NumeroCheptel = If(dRow.IsNull("Cheptel"), Nothing, New IdentifiantCheptel("FR", dRow("Cheptel").ToString()))
            _FraisForfait = If(dRow.IsNull("FraisForfait"), 0, CDec(dRow("FraisForfait")))
            _FraisNombre = If(dRow.IsNull("FraisNombre"), 0, CDec(dRow("FraisNombre")))
            _FraisReel = If(dRow.IsNull("FraisReel"), 0, CDec(dRow("FraisReel")))
            _LP_Nb_Agent = If(dRow.IsNull("LP_Nb_Agent"), String.Empty, dRow("LP_Nb_Agent").ToString())
            _LP_Effectif = If(dRow.IsNull("LP_Effectif"), CType(0, Short), CType(dRow("LP_Effectif"), Short))
            _LP_ResponsableMesure = If(dRow.IsNull("LP_ResponsableMesure"), String.Empty, dRow("LP_ResponsableMesure").ToString())
            _LP_TraiteObservee = If(dRow.IsNull("LP_TraiteObservee"), String.Empty, dRow("LP_TraiteObservee").ToString())
            ' The year goes through Short first, so a value outside the Short range throws
            ' OverflowException.
            _Annee = New Annee(CInt(CShort(dRow("Annee"))))
            ' CByte throws OverflowException for a month outside 0 to 255.
            _Mois = CByte(dRow("Mois"))
            _AnneeMois = dRow("AnneeMois").ToString()
            _NbMinutes = If(dRow.IsNull("NbMinutes"), 0, CInt(dRow("NbMinutes")))

            ' The key set here is what IdActivite returns and what ReloadDataRow uses to fetch the
            ' row again.
            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdActivite")))
            _DonneeCorrigee = CBool(dRow("DonneeCorrigee"))

        End Sub


        ''' <summary>
        ''' Re-reads this activity's row by its key through the same stored procedure as Load.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(IdActivite)
            End Get
        End Property


        Public ReadOnly Property IdActivite() As Integer
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Obtient le temps de travail réel calculé.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="TimeSpan">TimeSpan</see>.</returns>
        Public ReadOnly Property CalculTemps() As TimeSpan
            Get
                Return _CalculTemps
            End Get
        End Property


        ''' <summary>
        ''' Obtient le numéro du contrôleur ayant réalisé cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see> ou une chaîne de caractères vide.</returns>
        Public ReadOnly Property NumeroControleur() As String
            Get
                Return _Controleur
            End Get
        End Property

        ''' <summary>
        ''' Obtient le numéro du secteur sur lequel la prestation a été effectuée.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see> ou une chaîne de caractères vide.</returns>
        Public ReadOnly Property NumeroSecteur() As String
            Get
                ' A missing agent number gives no sector instead of an exception.
                If (String.IsNullOrEmpty(_Controleur)) Then
                    Return String.Empty
                Else
                    ' A 3-character number is already a sector number.
                    If (_Controleur.Length = 3) Then
                        Return _Controleur
                    ElseIf (_Controleur.Length = 5) Then
                        ' A 5-character number keeps its last three characters, so "12345" gives
                        ' "345". Any other length gives an empty string.
                        Return _Controleur.Substring(2, 3)
                    Else
                        Return String.Empty
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Obtient une référence sur le secteur sur lequel la prestation a été effectuée.
        ''' </summary>
        ''' <value>Une référence sur un objet de type <see cref="Secteur">Secteur</see>.</value>
        ''' <returns>Une référence sur un objet de type <see cref="Secteur">Secteur</see>.</returns>
        Public ReadOnly Property Secteur() As Secteur
            Get
                ' The lookup runs on every read and can return Nothing, which NomControleur and
                ' NomControleurComplet handle.
                Return Secteur.GetSecteur(NumeroSecteur)
            End Get
        End Property

        ''' <summary>
        ''' Obtient le nom du contrôleur.
        ''' </summary>
        ''' <returns>Le nom sous la forme NOM Prénom (toutes les lettres en majuscule) du contrôleur
        ''' ou <code>String.Empty</code> (chaîne vide) si celui-ci n'est pas trouvé ou référencé.</returns>
        ''' <remarks>Le nom court est normalement obtenu depuis la table REF_LAIT2 de la base ALI2. Il est normalement renseigné
        ''' par l'agent CL lors de ses saisies, dans le champ "Controleur" ou nous l'avons renommé "NomControleur".</remarks>
        Public ReadOnly Property NomControleur() As String
            Get
                ' Read once into a local so the sector is looked up only once per call.
                Dim secteurActivite As Secteur = Me.Secteur()

                If (secteurActivite IsNot Nothing) Then
                    Return secteurActivite.NomControleur
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Obtient le nom complet du contrôleur.
        ''' </summary>
        ''' <returns>Le nom sous la forme NOM FAMILLE Prénom (le nom de famille est en majuscule)
        ''' du contrôleur ou <code>String.Empty</code> (chaîne vide) si celui-ci n'est pas trouvé ou référencé.</returns>
        ''' <remarks>Le nom court est normalement obtenu depuis la table REF_LAIT2 de la base ALI2. Il est normalement renseigné
        ''' par l'agent CL lors de ses saisies, dans le champ "Controleur" ou nous l'avons renommé "NomControleur".</remarks>
        Public ReadOnly Property NomControleurComplet() As String
            Get
                Dim secteurActivite As Secteur = Me.Secteur()

                If (secteurActivite IsNot Nothing) Then
                    Return secteurActivite.NomControleurComplet
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Obtient le type d'activité (A2, A4 ou A5) de l'agent CL lors de cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property TypeActivite() As String
            Get
                Return _TypeActivite
            End Get
        End Property

        ''' <summary>
        ''' Obtient le libellé de l'activité.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property Libelle() As String
            Get
                Return _Libelle
            End Get
        End Property

        ''' <summary>
        ''' Obtient la date de la prestation
        ''' </summary>
        ''' <returns>Un objet de type <see cref="DateOnly">DateOnly</see>.</returns>
        ''' <remarks>Obtient la date de la prestation.</remarks>
        Public ReadOnly Property DateActivite() As DateOnly
            Get
                Return _DateActivite
            End Get
        End Property

        ''' <summary>
        ''' Obtient le nombre de jours de cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="Decimal">Decimal</see>
        ''' présentant la quotité de travail nécessaire à la réalisation de cette activité.</returns>
        Public ReadOnly Property NombreJours() As Decimal
            Get
                Return _NbJour
            End Get
        End Property

        ''' <summary>
        ''' Détermine si cette activité est en lien avec un Ordre de mission.
        ''' </summary>
        ''' <returns>la valeur <c>True</c> (vrai) si la prestation est en lien avec un ordre de mission ou <c>False</c> (faux) dans tous les autres cas.</returns>
        Public ReadOnly Property OrdreMission() As Boolean
            Get
                Return _OrdreMission
            End Get
        End Property

        ''' <summary>
        ''' Obtient les remarques de préparation de travaux liés à cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property Preparation() As String
            Get
                Return _Preparation
            End Get
        End Property

        ''' <summary>
        ''' Précise le lieu de déroulement de cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property Lieu() As String
            Get
                Return _Lieu
            End Get
        End Property

        ''' <summary>
        ''' Obtient la première note liée à cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property Note1() As String
            Get
                Return _Note1
            End Get
        End Property

        ''' <summary>
        ''' Obtient la deuxième note liée à cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property Note2() As String
            Get
                Return _Note2
            End Get
        End Property

        ''' <summary>
        ''' Obtient les commentaires de validation de cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property Validation() As String
            Get
                Return _Validation
            End Get
        End Property

        ''' <summary>
        ''' Obtient le kilométrage effectué pour réaliser cette prestation.
        ''' </summary>
        ''' <returns>Un type primitif de type <see cref="Short">Short</see></returns>
        Public ReadOnly Property KM() As Short
            Get
                Return _Km
            End Get
        End Property

        ''' <summary>
        ''' Obtient l'heure de début de réalisation de cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="TimeOnly">TimeOnly</see></returns>
        Public ReadOnly Property HeureDebut() As TimeOnly
            Get
                Return _HeureDebut
            End Get
        End Property

        ''' <summary>
        ''' Obtient l'heure de fin de réalisation de cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="TimeOnly">TimeOnly</see></returns>
        Public ReadOnly Property HeureFin() As TimeOnly
            Get
                Return _HeureFin
            End Get
        End Property

        ''' <summary>
        ''' Obtient le numéro d'identification du véhicule utilisé pour réaliser cette prestation.
        ''' </summary>
        ''' <returns>Un objet de type <see cref="String">String</see>.</returns>
        Public ReadOnly Property Vehicule() As String
            Get
                Return _Vehicule
            End Get
        End Property

        ''' <summary>
        ''' Obtient le numéro de l'unité laitière sur laquelle cette activité de contrôle laitier a été réalisée.
        ''' </summary>
        ''' <returns>Un élément de type <see cref="String">String</see> comme par exemple 02002-01</returns>
        Public ReadOnly Property NumeroUL() As String
            Get
                Return _NumeroUL
            End Get
        End Property

        ''' <summary>
        ''' Obtient l'Unité Laitière pour laquelle cette prestation a été réalisée.
        ''' </summary>
        ''' <value>Une référence sur un objet de type <see cref="UniteLaitiere">UniteLaitiere</see>.</value>
        ''' <returns>Une référence sur un objet de type <see cref="UniteLaitiere">UniteLaitiere</see>.</returns>
        Public ReadOnly Property UniteLaitiere() As UniteLaitiere
            Get
                ' An empty unit number gives Nothing and no load is attempted.
                If (String.IsNullOrEmpty(_NumeroUL)) Then
                    Return Nothing
                Else
                    ' Only the first 8 characters, prefixed with "FR", identify the unit, so a
                    ' number shorter than 8 characters throws ArgumentOutOfRangeException. The
                    ' unit is loaded again on every read, with no caching here.
                    Return Belterex.UniteLaitiere.Load(New IdentifiantCheptel("FR", _NumeroUL.Substring(0, 8)))
                End If
            End Get
        End Property

        Public ReadOnly Property Nombre() As Short
            Get
                Return _Nombre
            End Get
        End Property

        ''' <summary>
        ''' Obtient le temps de réalisation pour cette prestation.
        ''' </summary>
        ''' <returns>Un élément de type <see cref="TimeSpan">TimeSpan</see></returns>
        Public ReadOnly Property HeureRef() As System.TimeSpan
            Get
                Return _HeureRef
            End Get
        End Property

        Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
            Get
                Return _NumeroCheptel
            End Get
        End Property

        Public ReadOnly Property Cheptel() As Cheptel
            Get
                ' No herd number means no load and a Nothing result.
                If (_NumeroCheptel Is Nothing) Then
                    Return Nothing
                Else
                    Return Belterex.Cheptel.Load(_NumeroCheptel)
                End If
            End Get
        End Property

        Public ReadOnly Property FraisForfait() As Decimal
            Get
                Return _FraisForfait
            End Get
        End Property


        Public ReadOnly Property FraisNombre() As Decimal
            Get
                Return _FraisNombre
            End Get
        End Property


        Public ReadOnly Property FraisReel() As Decimal
            Get
                Return _FraisReel
            End Get
        End Property

        ''' <summary>
        ''' Obtient le numéro de l'agent CL confiant des travaux à réaliser par le contrôleur laitier.
        ''' </summary>
        ''' <value>Une référence sur un objet de type <see cref="String">String</see> vide ou non.</value>
        ''' <returns>Une référence sur un objet de type <see cref="String">String</see> vide ou non.</returns>
        Public ReadOnly Property LPNombreAgent() As String
            Get
                Return _LP_Nb_Agent
            End Get
        End Property


        Public ReadOnly Property LPEffectif() As Short
            Get
                Return _LP_Effectif
            End Get
        End Property

        ''' <summary>
        ''' Obtient le numéro de l'agent CL responsable de ces mesures laitières de contrôle.
        ''' </summary>
        ''' <value>Une référence sur un objet de type <see cref="String">String</see> vide ou non.</value>
        ''' <returns>Une référence sur un objet de type <see cref="String">String</see> vide ou non.</returns>
        Public ReadOnly Property LPResponsableMesure() As String
            Get
                Return _LP_ResponsableMesure
            End Get
        End Property


        Public ReadOnly Property LPTraiteObservee() As String
            Get
                Return _LP_TraiteObservee
            End Get
        End Property

        ''' <summary>
        ''' Obtient l'année de référence de cette activité.
        ''' </summary>
        ''' <value>Une référence de type <see cref="Annee">Annee</see>.</value>
        ''' <returns>Une référence de type <see cref="Annee">Annee</see>.</returns>
        Public ReadOnly Property Annee() As Annee
            Get
                Return _Annee
            End Get
        End Property

        ''' <summary>
        ''' Obtient le mois de référence.
        ''' </summary>
        ''' <value>Une valeur typée <see cref="Short">Short</see>.</value>
        ''' <returns>Une valeur typée <see cref="Short">Short</see>.</returns>
        Public ReadOnly Property Mois() As Short
            Get
                ' The stored Byte is widened to Short.
                Return _Mois
            End Get
        End Property


        Public ReadOnly Property AnneeMois() As String
            Get
                Return _AnneeMois
            End Get
        End Property

        ''' <summary>
        ''' Obtient la valeur du nombre de minutes imputables à cette prestation.
        ''' </summary>
        ''' <value>Une valeur typée <see cref="Integer">Integer</see>.</value>
        ''' <returns>Une valeur typée <see cref="Integer">Integer</see>.</returns>
        ''' <remarks>Le nombre de minute est normalement calculé à partir des champs heure de début et heure de fin
        ''' saisies par le contrôleur laitier lui-même.</remarks>
        Public ReadOnly Property NombreMinutes() As Integer
            Get
                Return _NbMinutes
            End Get
        End Property


        Public ReadOnly Property DonneeCorrigee() As Boolean
            Get
                Return _DonneeCorrigee
            End Get
        End Property


#End Region

#Region "Chargement"

        ''' <summary>
        ''' The worker is cast to SqlServerWorker, so a worker of another type throws
        ''' InvalidCastException.
        ''' </summary>
        Private Shared Function ReadData(ByVal id As Integer) As DataRow

            Return CType(NewEdeDataWorker.NewInstance(), SqlServerWorker).GetDataRow(CommandType.StoredProcedure,
                                              "ref.sp_get_CL_ACTIVITE",
                                              New Microsoft.Data.SqlClient.SqlParameter("@IdActivite", id))

        End Function


        ''' <summary>
        ''' Builds the activity from the single row returned for this key, or Nothing when there is
        ''' none.
        ''' </summary>
        Public Shared Function Load(ByVal id As Integer) As ActiviteCL

            Dim dRow As DataRow = ReadData(id)
            If dRow IsNot Nothing Then Return New ActiviteCL(dRow, 1)
            Return Nothing

        End Function

#End Region

#Region "Variables membres"

        Private _CalculTemps As TimeSpan
        Private _Controleur As String
        Private _TypeActivite As String
        Private _Libelle As String
        Private _DateActivite As DateOnly
        Private _NbJour As Decimal
        Private _OrdreMission As Boolean
        Private _Preparation As String
        Private _Lieu As String
        Private _Note1 As String
        Private _Note2 As String
        Private _Validation As String
        Private _Km As Short
        Private _HeureDebut As TimeOnly
        Private _HeureFin As TimeOnly
        Private _Vehicule As String
        Private _NumeroUL As String
        Private _Nombre As Short
        Private _HeureRef As TimeSpan

        Private _NumeroCheptel As IdentifiantCheptel

        Private _FraisForfait As Decimal
        Private _FraisNombre As Decimal

        Private _FraisReel As Decimal
        Private _LP_Nb_Agent As String
        Private _LP_Effectif As Short
        Private _LP_ResponsableMesure As String
        Private _LP_TraiteObservee As String
        Private _Annee As Annee
        Private _Mois As Byte
        Private _AnneeMois As String
        Private _NbMinutes As Integer
        Private _DonneeCorrigee As Boolean
        Private _UL As UniteLaitiere

#End Region

    End Class


End Namespace
