' Represents a herd as a tiers entity: its row comes from stored procedures, and most related data
' is loaded only on first access. Each related value is cached in a field paired with a _Loaded_
' flag, so a lookup that found nothing is not repeated. The flags and values are written and read
' back in one fixed order by the fast serializer, and FillEntityFromDataRow clears them so that a
' newly filled row queries its related data again. Display labels combine the detenteur number
' with activity dates and with a name from a Detenteur loaded on each call. The shared Load
' overloads choose the latest row, the latest link with a given detenteur, or the row active at a
' date, and each rejects rows whose TypeTiers is not 1.
Imports Lordaren.Elevage.Objets.Belterex.Statistiques
Imports GallaTor.Extensions
Imports CBF = GallaTor.FastSerializer
Imports CBOM = GallaTor.Objets
Imports CBSQL = GallaTor.Data.SqlServer

Namespace Belterex
    ''' <summary>
    ''' Représente un cheptel.
    ''' </summary>
    <Serializable()> _
    Public Class Cheptel
        Inherits InterServices.Objets.Tiers
        Implements CBOM.Core.ICopyable(Of Cheptel)

        ''' <summary>
        ''' Builds a herd from its identifier alone. The number must be set before Reload runs,
        ''' because ReloadDataRow in this class builds its query from NumeroCheptel, which is
        ''' derived from the base NumeroTiers set here.
        ''' </summary>
        Protected Sub New(chept As IdentifiantCheptel)
            ' A Nothing identifier fails here, before any state is set on the base.
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            MyBase.SetNumeroTiers(chept)
            SetPersistentDataLoaded()
            MyBase.Reload()
        End Sub
        ''' <summary>
        ''' Row-based constructor used by every shared Load overload, which always passes row
        ''' position 1.
        ''' </summary>
        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#Region "Serialisation"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="Cheptel"></see> class.
        ''' </summary>
        ''' <param name="info">An instance of <see cref="Runtime.Serialization.SerializationInfo" /> that contains the object data.</param>
        ''' <param name="context">An instance of <see cref="Runtime.Serialization.StreamingContext" /> that represents the serialization context.</param>
        ''' <remarks>Called by the .NET Framework during deserialization.</remarks>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, _
                          context As Runtime.Serialization.StreamingContext)
            ' Runtime deserialization is handled entirely by the base; the fields of this class
            ' are restored through InternalDeserializeOwnedData.
            MyBase.New(info, context)
        End Sub
        ''' <summary>
        ''' Populates the <see cref="Runtime.Serialization.SerializationInfo" /> instance with the data needed to serialize the target object.
        ''' </summary>
        ''' <param name="info">An instance of <see cref="Runtime.Serialization.SerializationInfo" /> to populate with the serialized data.</param>
        ''' <param name="context">An instance of <see cref="Runtime.Serialization.StreamingContext" /> that represents the serialization context.</param>
        ''' <remarks>Called during serialization.</remarks>
        <Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, _
                                           context As Runtime.Serialization.StreamingContext)
            ' Adds nothing of its own; the owned fields travel through InternalSerializeOwnedData.
            MyBase.GetObjectData(info, context)
        End Sub
        ''' <summary>Serializes the owned data members in the inherited class.</summary>
        ''' <param name="writer">The BinaryWriter object used to serialize the data.</param>
        ''' <param name="context">The serialization context instance.</param>
        Protected Overrides Sub InternalSerializeOwnedData(writer As CBF.SerializationWriter, context As Object)
            ' Writes base data first and then, for each lazily loaded member, its flag followed by
            ' its value. InternalDeserializeOwnedData must read in exactly this order, so a new
            ' cached member has to be added to both methods at the same position. Otherwise every
            ' later field is read from the wrong bytes.
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)
            ' The country has no loaded flag; it is always present and is read back with
            ' ReadOptimizedString.
            writer.WriteOptimized(_PaysDetenteurActuel)
            writer.Write(_Loaded_AdresseSite)
            writer.WriteObject(_AdresseSite)
            writer.Write(_Loaded_EtatStockN98)
            writer.WriteObject(_EtatStockN98)
            writer.Write(_Loaded_EditionsBelterex)
            writer.WriteObject(_EditionsBelterex)
            writer.Write(_Loaded_EntiteRattachement)
            writer.WriteObject(_EntiteRattachement)
            writer.Write(_Loaded_PeriodesPrd)
            writer.WriteObject(_PeriodesPrd)
            writer.Write(_Loaded_CheptActivite)
            writer.WriteObject(_CheptActivite)
            writer.Write(_Loaded_IndicatifsOC)
            writer.WriteObject(_IndicatifsOC)
            writer.Write(_Loaded_AboNotifElectronique)
            writer.WriteObject(_AboNotifElectronique)
            writer.Write(_Loaded_UniteLaitiere)
            writer.WriteObject(_UniteLaitiere)

            writer.Write(_Loaded_StatsTypeNotif)
            writer.WriteObject(_StatsTypeNotif)

            writer.Write(_Loaded_ContratsCL)
            writer.WriteObject(_ContratsCL)
            writer.Write(_Loaded_TaureauxPotentiels)
            writer.WriteObject(_TaureauxPotentiels)

            writer.Write(_Loaded_EffectifBovinsPresents)
            writer.WriteObject(_EffectifBovinsPresents)
            writer.Write(_Loaded_MaxDtSortieBovin)
            ' The date is written with the optimized date writer, not as an object, so the reader
            ' must use ReadOptimizedDateTime for it.
            writer.WriteOptimized(_MaxDtSortieBovin)

            writer.Write(_Loaded_StockN98Disponible)
            writer.WriteObject(_StockN98Disponible)

            writer.Write(_Loaded_CheptConduite)
            writer.WriteObject(_CheptConduite)

            writer.Write(_Loaded_DetenteurActuel)
            writer.WriteObject(_DetenteurActuel)
        End Sub
        ''' <summary>Deserializes the owned data members in the inherited class.</summary>
        ''' <param name="reader">The reader containing the serialized object data.</param>
        ''' <param name="context">The deserialization context instance.</param>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As CBF.SerializationReader, context As Object)
            ' Mirrors the write order of InternalSerializeOwnedData field by field, so that a
            ' cache that was filled before serialization stays filled afterwards and is not
            ' queried again.
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            ' Base data comes first on the stream, so it must be consumed before the fields of
            ' this class.
            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                ' Paired with WriteOptimized on the write side; the two must stay matched for the
                ' string type.
                _PaysDetenteurActuel = .ReadOptimizedString()
                _Loaded_AdresseSite = .ReadBoolean()
                _AdresseSite = .ReadObject()
                _Loaded_EtatStockN98 = .ReadBoolean()
                _EtatStockN98 = .ReadObject()
                _Loaded_EditionsBelterex = .ReadBoolean()
                _EditionsBelterex = .ReadObject()
                _Loaded_EntiteRattachement = .ReadBoolean()
                _EntiteRattachement = .ReadObject()
                _Loaded_PeriodesPrd = .ReadBoolean()
                _PeriodesPrd = .ReadObject()
                _Loaded_CheptActivite = .ReadBoolean()
                _CheptActivite = .ReadObject()
                _Loaded_IndicatifsOC = .ReadBoolean()
                _IndicatifsOC = .ReadObject()
                _Loaded_AboNotifElectronique = .ReadBoolean()
                _AboNotifElectronique = .ReadObject()
                _Loaded_UniteLaitiere = .ReadBoolean()
                _UniteLaitiere = .ReadObject()
                _Loaded_StatsTypeNotif = .ReadBoolean()
                _StatsTypeNotif = .ReadObject()

                _Loaded_ContratsCL = .ReadBoolean()
                _ContratsCL = .ReadObject()
                _Loaded_TaureauxPotentiels = .ReadBoolean()
                _TaureauxPotentiels = .ReadObject()

                _Loaded_EffectifBovinsPresents = .ReadBoolean()
                _EffectifBovinsPresents = .ReadObject()
                _Loaded_MaxDtSortieBovin = .ReadBoolean()
                ' Paired with WriteOptimized of a Date; reading it as an object would misalign
                ' every later field.
                _MaxDtSortieBovin = .ReadOptimizedDateTime()

                _Loaded_StockN98Disponible = .ReadBoolean()
                _StockN98Disponible = .ReadObject()

                _Loaded_CheptConduite = .ReadBoolean()
                _CheptConduite = .ReadObject()

                _Loaded_DetenteurActuel = .ReadBoolean()
                _DetenteurActuel = .ReadObject()
            End With
        End Sub
#End Region

#Region "Copyable"
        ''' <summary>
        ''' Creates a copy from the current object.
        ''' </summary>
        ''' <returns>The copy of the current object.</returns>
        Public Shadows Function Copy() As Cheptel Implements CBOM.Core.ICopyable(Of Cheptel).Copy
            ' Shadows the base Copy so that callers get a typed Cheptel. The copy itself comes
            ' from the base CopyCore.
            Return CType(MyBase.CopyCore(), Cheptel)
        End Function
#End Region

#Region "Private fields"
        ''' <summary>
        ''' Country used together with NumeroDetenteurActuel to load the detenteur and to build
        ''' NumeroDetenteurActuelComplet. It is set to "FR" in FillEntityFromDataRow, not read from
        ''' the row.
        ''' </summary>
        Dim _PaysDetenteurActuel As String
        ''' <summary>
        ''' Each _Loaded_ flag below tells "not queried yet" apart from "queried and found Nothing",
        ''' so a missing record is cached as Nothing rather than fetched again on every access.
        ''' </summary>
        Dim _Loaded_AdresseSite As Boolean
        Dim _AdresseSite As AdresseSite
        Dim _Loaded_EtatStockN98 As Boolean
        Dim _EtatStockN98 As EtatStockN98
        Dim _Loaded_EditionsBelterex As Boolean
        Dim _EditionsBelterex As HistoBelterexEditCollection
        Dim _Loaded_EntiteRattachement As Boolean
        Dim _EntiteRattachement As RatachementEntiteCollection
        Dim _Loaded_PeriodesPrd As Boolean
        Dim _PeriodesPrd As PeriodeProductionCollection
        Dim _Loaded_CheptActivite As Boolean
        Dim _CheptActivite As PeriodeActiviteCheptelCollection
        Dim _Loaded_IndicatifsOC As Boolean
        Dim _IndicatifsOC As IndicatifOvinCaprinCollection
        Dim _Loaded_AboNotifElectronique As Boolean
        Dim _AboNotifElectronique As AboNotifElecCollection
        Dim _Loaded_UniteLaitiere As Boolean
        Dim _UniteLaitiere As UniteLaitiere
        Dim _Loaded_StatsTypeNotif As Boolean
        Dim _StatsTypeNotif As Statistiques.StatTypeNotifCollection
        Dim _Loaded_ContratsCL As Boolean
        Dim _ContratsCL As ContratPeseeCLCollection
        Dim _Loaded_TaureauxPotentiels As Boolean
        Dim _TaureauxPotentiels As Statistiques.TaureauPotentielCollection

        Dim _Loaded_EffectifBovinsPresents As Boolean
        Dim _EffectifBovinsPresents As EffectifBovinPresent
        Dim _Loaded_MaxDtSortieBovin As Boolean
        ''' <summary>
        ''' Holds the default Date when the herd has no recorded exit, because GetMaxDateSortieBovin
        ''' maps a database null to Nothing.
        ''' </summary>
        Dim _MaxDtSortieBovin As Date
        Dim _Loaded_StockN98Disponible As Boolean
        Dim _StockN98Disponible As BoucleNaissBovinCollection

        Dim _Loaded_CheptConduite As Boolean
        Dim _CheptConduite As PeriodeConduiteCheptelCollection

        Dim _Loaded_DetenteurActuel As Boolean
        Dim _DetenteurActuel As Detenteur
#End Region

#Region "Specialized properties"
        ''' <summary>
        ''' Constant business type name for this entity.
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Cheptel"
            End Get
        End Property
#End Region

#Region "Persistent properties"
        ''' <summary>
        ''' Runs after the base has read the row. It resets the country and drops every cached
        ''' related value, so data loaded for an earlier row is never served with a new one. Any new
        ''' lazy field must be reset here too.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
            ' Hard-coded country. Every detenteur lookup and NumeroDetenteurActuelComplet depend
            ' on it.
            _PaysDetenteurActuel = "FR"
            _Loaded_AdresseSite = False
            _AdresseSite = Nothing
            _Loaded_EtatStockN98 = False
            _EtatStockN98 = Nothing

            _Loaded_EditionsBelterex = False
            _EditionsBelterex = Nothing

            _Loaded_EntiteRattachement = False
            _EntiteRattachement = Nothing
            _Loaded_PeriodesPrd = False
            _PeriodesPrd = Nothing
            _Loaded_CheptActivite = False
            _CheptActivite = Nothing
            _Loaded_IndicatifsOC = False
            _IndicatifsOC = Nothing
            _Loaded_AboNotifElectronique = False
            _AboNotifElectronique = Nothing
            _Loaded_UniteLaitiere = False
            _UniteLaitiere = Nothing
            _Loaded_StatsTypeNotif = False
            _StatsTypeNotif = Nothing
            _Loaded_ContratsCL = False
            _ContratsCL = Nothing
            _Loaded_TaureauxPotentiels = False
            _TaureauxPotentiels = Nothing

            _Loaded_EffectifBovinsPresents = False
            _EffectifBovinsPresents = Nothing
            _Loaded_MaxDtSortieBovin = False
            ' Nothing on a Date is its default value, which MaximumDateSortieBovin also uses to
            ' mean "no exit".
            _MaxDtSortieBovin = Nothing
            _Loaded_StockN98Disponible = False
            _StockN98Disponible = Nothing

            _Loaded_CheptConduite = False
            _CheptConduite = Nothing

            _Loaded_DetenteurActuel = False
            _DetenteurActuel = Nothing
        End Sub
#End Region

#Region "Entity loading"
        ''' <summary>
        ''' Re-reads the latest row for this herd through ReadData. It yields Nothing when that row
        ''' is not of TypeTiers 1.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                Return ReadData(NumeroCheptel)
            End Get
        End Property
#End Region

#Region "Libellés d'édition"
        ''' <summary>
        ''' Loads the detenteur on every call instead of using the cached DetenteurActuel, so each
        ''' read queries again. The ?. operators pass Nothing for the name and commune when no
        ''' detenteur is found, instead of throwing. A set DateFinActivite gives "(start-end)"; an
        ''' unset one gives "(start- Pas de fin)". The prefix is the literal FR, not
        ''' _PaysDetenteurActuel. Dates follow the current culture, while the surrounding format is
        ''' invariant.
        ''' </summary>
        Public Overrides ReadOnly Property LibelleTiersComplet As String
            Get
                Dim det As Detenteur = Belterex.Detenteur.Load(_PaysDetenteurActuel, NumeroDetenteurActuel)
                If DateFinActivite <> Nothing Then
                    Return _
                        "{0} [FR {1}] - {2} {3} ({4}-{5})".ToFormatInvariant(FormattedNumeroTiers, NumeroDetenteurActuel, det?.NomComplet, det?.Commune, DateDebutActivite.ToShortDateString, DateFinActivite.ToShortDateString)
                Else
                    Return _
                       "{0} [FR {1}] - {2} {3} ({4}- Pas de fin)".ToFormatInvariant(FormattedNumeroTiers, NumeroDetenteurActuel, det?.NomComplet, det?.Commune, DateDebutActivite.ToShortDateString)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Needs no data access: a detenteur number of 12345 gives "FR 12345".
        ''' </summary>
        Public Overrides ReadOnly Property LibelleNumeroDetenteurSeul As String
            Get
                Return "FR {0}".ToFormatInvariant(NumeroDetenteurActuel)
            End Get
        End Property
        ''' <summary>
        ''' Same date rule as LibelleTiersComplet, without any detenteur lookup. For example, 12345
        ''' with no end date gives "FR 12345 (start- Pas de fin)".
        ''' </summary>
        Public Overrides ReadOnly Property LibelleNumeroDetenteurDate As String
            Get
                If DateFinActivite <> Nothing Then
                    Return _
                        "FR {0} ({1}-{2})".ToFormatInvariant(NumeroDetenteurActuel, DateDebutActivite.ToShortDateString, DateFinActivite.ToShortDateString)
                Else
                    Return _
                        "FR {0} ({1}- Pas de fin)".ToFormatInvariant(NumeroDetenteurActuel, DateDebutActivite.ToShortDateString)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Queries the detenteur on each call; a missing detenteur passes Nothing as the name
        ''' instead of throwing.
        ''' </summary>
        Public Overrides ReadOnly Property LibelleNumeroDetenteurNom As String
            Get
                Dim det As Detenteur = Belterex.Detenteur.Load(_PaysDetenteurActuel, NumeroDetenteurActuel)
                Return _
                    "FR {0} - {1}".ToFormatInvariant(NumeroDetenteurActuel, det?.NomComplet)
            End Get
        End Property
        ''' <summary>
        ''' Combines the name lookup of LibelleNumeroDetenteurNom with the end-date choice of
        ''' LibelleNumeroDetenteurDate.
        ''' </summary>
        Public Overrides ReadOnly Property LibelleNumeroDetenteurNomDate As String
            Get
                Dim det As Detenteur = Belterex.Detenteur.Load(_PaysDetenteurActuel, NumeroDetenteurActuel)
                If DateFinActivite <> Nothing Then
                    Return _
                        "FR {0} - {1} ({2}-{3})".ToFormatInvariant(NumeroDetenteurActuel, det?.NomComplet, DateDebutActivite.ToShortDateString, DateFinActivite.ToShortDateString)
                Else
                    Return _
                        "FR {0} - {1} ({2}- Pas de fin)".ToFormatInvariant(NumeroDetenteurActuel, det?.NomComplet, DateDebutActivite.ToShortDateString)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Returns String.Empty when either the detenteur or its NomComplet is Nothing, because If
        ''' coalesces the whole ?. chain.
        ''' </summary>
        Public Overrides ReadOnly Property LibelleDenominationSeul As String
            Get
                Return _
                    If(Belterex.Detenteur.Load(_PaysDetenteurActuel, NumeroDetenteurActuel)?.NomComplet, String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' Name with the activity period only. The detenteur number is left out, and the name is
        ''' Nothing when no detenteur is found.
        ''' </summary>
        Public Overrides ReadOnly Property LibelleDenominationDate As String
            Get
                Dim det As Detenteur = Belterex.Detenteur.Load(_PaysDetenteurActuel, NumeroDetenteurActuel)
                If DateFinActivite <> Nothing Then
                    Return _
                        "{0} ({1}-{2})".ToFormatInvariant(det?.NomComplet, DateDebutActivite.ToShortDateString, DateFinActivite.ToShortDateString)
                Else
                    Return _
                        "{0} ({1}- Pas de fin)".ToFormatInvariant(det?.NomComplet, DateDebutActivite.ToShortDateString)
                End If
            End Get
        End Property
#End Region

#Region "InterServices mapping"
        ''' <inheritdoc />
        Protected Overrides Function GiveNomAgentCL() As String
            ' Prefers the controller name of the active dairy unit. Ceased units are already
            ' turned into Nothing by UniteLaitiereActive, so they fall through to the base value.
            If UniteLaitiereActive IsNot Nothing Then
                Return UniteLaitiereActive.NomControleurComplet
            End If
            Return MyBase.GiveNomAgentCL()
        End Function
        ''' <summary>
        ''' Lit le tiers applicable par rapport à la date d'activité.
        ''' </summary>
        ''' <returns>Le tiers ou nothing s'il n'existe pas.</returns>
        Protected Overrides Function GiveTiersActuel() As InterServices.Objets.Tiers
            ' Looks first for the row active today. If none covers today, it falls back to the
            ' latest row whatever its dates. The result is a new instance, never Me, and can still
            ' be Nothing when the herd has no row of TypeTiers 1.
            Dim chept As Cheptel = Cheptel.Load(NumeroCheptel, GallaTor.TimeDateHelpers.DateOnlyHelper.Now)
            If chept Is Nothing Then
                chept = Cheptel.Load(NumeroCheptel)
            End If

            Return chept
        End Function

        ''' <summary>Sets AdresseCourrier.</summary>
        Protected Overrides Sub LoadAdresseCourrier()
            ' The mailing address is set only when one is found. The base implementation runs
            ' afterwards either way.
            Dim adrc As AdresseCourrier = AdresseCourrier.Load(Me)
            If adrc IsNot Nothing Then
                SetAdresseCourrier(adrc.ToAdresse)
            End If
            MyBase.LoadAdresseCourrier()
        End Sub
        ''' <summary>Sets AdresseFacturation in MyBase class.</summary>
        Protected Overrides Sub LoadAdresseFacturation()
            ' Reading DetenteurActuel here may trigger its first load, which also pushes the
            ' detenteur mail to the base through SetMail.
            If DetenteurActuel IsNot Nothing Then
                SetAdresseFacturation(DetenteurActuel.ToAdresse)
            End If
            MyBase.LoadAdresseFacturation()
        End Sub
        ''' <summary>Sets InfoCheptel.</summary>
        Protected Overrides Sub LoadInfoCheptel()
            ' Stores a Belterex.InfoCheptel, which is what the typed InfoCheptel property below
            ' expects when it casts.
            SetInfoCheptel(Belterex.InfoCheptel.Load(Me))
            MyBase.LoadInfoCheptel()
        End Sub
        ''' <summary>
        ''' Retourne typée la partie cheptel de la classe.
        ''' </summary>
        ''' <value>La partie cheptel de la classe.</value>
        ''' <remarks>Pour l'ORM.</remarks>
        Public Overloads ReadOnly Property InfoCheptel As InfoCheptel
            Get
                ' This cast throws InvalidCastException if the base holds an InfoCheptel of
                ' another type. LoadInfoCheptel stores an Belterex.InfoCheptel.
                Return CType(MyBase.InfoCheptel, InfoCheptel)
            End Get
        End Property

        ''' <summary>
        ''' Each read writes the value back to the base through SetMail: empty when there is no
        ''' detenteur, otherwise the detenteur mail. The base copy therefore follows whatever this
        ''' getter last returned.
        ''' </summary>
        Public Overloads ReadOnly Property Mail As String
            Get
                If DetenteurActuel Is Nothing Then
                    SetMail(String.Empty)
                    Return String.Empty
                Else
                    SetMail(DetenteurActuel.Mail)
                    Return DetenteurActuel.Mail
                End If
            End Get
        End Property
#End Region

#Region "Propriétés spécifiques"

        ''' <summary>
        ''' Builds a new identifier from the base NumeroTiers on every read, so it always reflects
        ''' the current base number. Two reads give two separate instances.
        ''' </summary>
        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
            Get
                Return New IdentifiantCheptel(MyBase.NumeroTiers)
            End Get
        End Property


        Public ReadOnly Property PaysDetenteurActuel As String
            Get
                Return _PaysDetenteurActuel
            End Get
        End Property

        ''' <summary>
        ''' Read straight from the base NumeroTiers, so it changes whenever the base number changes.
        ''' </summary>
        Public ReadOnly Property NumeroDetenteurActuel As String
            Get
                Return MyBase.NumeroTiers.NumeroDetenteur
            End Get
        End Property
        ''' <summary>
        ''' Joins country and number with a space; with the "FR" set in FillEntityFromDataRow and
        ''' number 12345 it gives "FR 12345".
        ''' </summary>
        Public ReadOnly Property NumeroDetenteurActuelComplet As String
            Get
                Return _PaysDetenteurActuel & " " & NumeroDetenteurActuel
            End Get
        End Property

        ''' <summary>
        ''' Lazily loaded once. A Nothing result is cached as well, so callers must check for it.
        ''' </summary>
        Public ReadOnly Property AdresseSite As AdresseSite
            Get
                If Not _Loaded_AdresseSite Then
                    _AdresseSite = Belterex.AdresseSite.Load(Me)
                    _Loaded_AdresseSite = True
                End If
                Return _AdresseSite
            End Get
        End Property

        ''' <summary>
        ''' An empty collection replaces a Nothing load result, so callers can iterate without a
        ''' null check.
        ''' </summary>
        Public ReadOnly Property PeriodesConduite As PeriodeConduiteCheptelCollection
            Get
                If Not _Loaded_CheptConduite Then
                    _CheptConduite = PeriodeConduiteCheptelCollection.Load(Me)
                    If _CheptConduite Is Nothing Then
                        _CheptConduite = PeriodeConduiteCheptelCollection.NewInstance
                    End If
                    _Loaded_CheptConduite = True

                End If
                Return _CheptConduite
            End Get
        End Property

        ''' <summary>
        ''' Loaded once from country and number. When a detenteur is found, its mail is also pushed
        ''' to the base. That side effect happens only on the first access.
        ''' </summary>
        Public ReadOnly Property DetenteurActuel As Detenteur
            Get
                If Not _Loaded_DetenteurActuel Then
                    _DetenteurActuel = Detenteur.Load(_PaysDetenteurActuel, NumeroDetenteurActuel)
                    If Not _DetenteurActuel Is Nothing Then
                        MyBase.SetMail(_DetenteurActuel.Mail)
                    End If
                    _Loaded_DetenteurActuel = True
                End If
                Return _DetenteurActuel
            End Get
        End Property
        ''' <summary>
        ''' No empty-collection substitution here, so the value may be Nothing; EstAbonneNotifElec
        ''' checks for that.
        ''' </summary>
        Public ReadOnly Property AbonnementsNotifElectronique As AboNotifElecCollection
            Get
                If Not _Loaded_AboNotifElectronique Then
                    _AboNotifElectronique = AboNotifElecCollection.Load(NumeroCheptel)
                    _Loaded_AboNotifElectronique = True
                End If
                Return _AboNotifElectronique
            End Get
        End Property
        ''' <summary>
        ''' True as soon as one subscription has no end date. Nothing or an empty collection gives
        ''' False. For example, three subscriptions of which only the last has no DateFinAbonnement
        ''' give True at the third item.
        ''' </summary>
        Public ReadOnly Property EstAbonneNotifElec As Boolean
            Get
                If AbonnementsNotifElectronique Is Nothing Then
                    Return False
                End If
                For Each abo As AboNotifElec In AbonnementsNotifElectronique
                    If abo.DateFinAbonnement = Nothing Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A loaded unit with a cessation date is discarded, and the Nothing is cached with the
        ''' flag set. Later reads therefore do not query again and keep returning Nothing.
        ''' </summary>
        Public ReadOnly Property UniteLaitiereActive As UniteLaitiere
            Get
                If Not _Loaded_UniteLaitiere Then
                    _UniteLaitiere = UniteLaitiere.Load(Me)
                    If Not _UniteLaitiere Is Nothing Then
                        If _UniteLaitiere.DateCessation <> Nothing Then
                            _UniteLaitiere = Nothing
                        End If
                    End If
                    _Loaded_UniteLaitiere = True
                End If
                Return _UniteLaitiere
            End Get
        End Property

        ''' <summary>
        ''' Empty string when there is no active unit or the unit has no sector; otherwise the
        ''' sector number.
        ''' </summary>
        Public ReadOnly Property SecteurCL As String
            Get
                If UniteLaitiereActive IsNot Nothing AndAlso UniteLaitiereActive.Secteur IsNot Nothing Then
                    Return UniteLaitiereActive.Secteur.NumeroSecteur
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Empty collection substituted for Nothing, as in PeriodesConduite.
        ''' </summary>
        Public ReadOnly Property StatsTypeNotification As StatTypeNotifCollection
            Get
                If Not _Loaded_StatsTypeNotif Then
                    _StatsTypeNotif = StatTypeNotifCollection.Load(Me)
                    If _StatsTypeNotif Is Nothing Then
                        _StatsTypeNotif = StatTypeNotifCollection.NewInstance()
                    End If
                    _Loaded_StatsTypeNotif = True
                End If
                Return _StatsTypeNotif
            End Get
        End Property

        ''' <summary>
        ''' Empty collection substituted for Nothing, so iteration is always possible.
        ''' </summary>
        Public ReadOnly Property EditionsBelterex As HistoBelterexEditCollection
            Get
                If Not _Loaded_EditionsBelterex Then
                    _EditionsBelterex = HistoBelterexEditCollection.Load(Me)
                    If _EditionsBelterex Is Nothing Then
                        _EditionsBelterex = HistoBelterexEditCollection.NewInstance
                    End If
                    _Loaded_EditionsBelterex = True
                End If
                Return _EditionsBelterex
            End Get
        End Property

        ''' <summary>
        ''' May return Nothing; no substitution is made.
        ''' </summary>
        Public ReadOnly Property EtatStockN98 As EtatStockN98
            Get
                If Not _Loaded_EtatStockN98 Then
                    _EtatStockN98 = Statistiques.EtatStockN98.Load(Me)
                    _Loaded_EtatStockN98 = True
                End If
                Return _EtatStockN98
            End Get
        End Property
        ''' <summary>
        ''' Empty collection substituted for Nothing, so callers can iterate directly.
        ''' </summary>
        Public ReadOnly Property PeriodesActivite As PeriodeActiviteCheptelCollection
            Get
                If Not _Loaded_CheptActivite Then
                    _CheptActivite = PeriodeActiviteCheptelCollection.Load(Me)
                    If _CheptActivite Is Nothing Then
                        _CheptActivite = PeriodeActiviteCheptelCollection.NewInstance
                    End If
                    _Loaded_CheptActivite = True

                End If
                Return _CheptActivite
            End Get
        End Property
        ''' <summary>
        ''' The second Nothing check also covers a state restored by deserialization with the flag
        ''' True and a Nothing value, which the first branch skips. GetProductionActive relies on
        ''' this never being Nothing.
        ''' </summary>
        Public ReadOnly Property PeriodesProduction As PeriodeProductionCollection
            Get
                If Not _Loaded_PeriodesPrd Then
                    _PeriodesPrd = PeriodeProductionCollection.Load(Me)
                    If _PeriodesPrd Is Nothing Then
                        _PeriodesPrd = PeriodeProductionCollection.NewInstance
                    End If
                    _Loaded_PeriodesPrd = True

                End If
                If _PeriodesPrd Is Nothing Then
                    _PeriodesPrd = PeriodeProductionCollection.NewInstance
                End If
                Return _PeriodesPrd
            End Get
        End Property
        ''' <summary>
        ''' Never Nothing, because GetEntitesActives and GetEntites iterate it without a check.
        ''' </summary>
        Public ReadOnly Property EntitesRattachees As RatachementEntiteCollection
            Get
                If Not _Loaded_EntiteRattachement Then
                    _EntiteRattachement = RatachementEntiteCollection.Load(Me)
                    If _EntiteRattachement Is Nothing Then
                        _EntiteRattachement = RatachementEntiteCollection.NewInstance()
                    End If
                    _Loaded_EntiteRattachement = True

                End If
                Return _EntiteRattachement
            End Get
        End Property
        ''' <summary>
        ''' Never Nothing, because IndicatifOvinCaprinActif iterates it without a check.
        ''' </summary>
        Public ReadOnly Property IndicatifsOvinCaprin As IndicatifOvinCaprinCollection
            Get
                If Not _Loaded_IndicatifsOC Then
                    _IndicatifsOC = IndicatifOvinCaprinCollection.Load(Me)
                    If _IndicatifsOC Is Nothing Then
                        _IndicatifsOC = IndicatifOvinCaprinCollection.NewInstance
                    End If
                    _Loaded_IndicatifsOC = True

                End If
                Return _IndicatifsOC
            End Get
        End Property


        ''' <summary>
        ''' May return Nothing; no empty collection is substituted.
        ''' </summary>
        Public ReadOnly Property ContratsCL As ContratPeseeCLCollection
            Get
                If Not _Loaded_ContratsCL Then
                    _ContratsCL = ContratPeseeCLCollection.Load(Me)
                    _Loaded_ContratsCL = True
                End If
                Return _ContratsCL
            End Get
        End Property
        ''' <summary>
        ''' May return Nothing, like ContratsCL.
        ''' </summary>
        Public ReadOnly Property TaureauxPotentiels As TaureauPotentielCollection
            Get
                If Not _Loaded_TaureauxPotentiels Then
                    _TaureauxPotentiels = TaureauPotentielCollection.Load(Me)
                    _Loaded_TaureauxPotentiels = True
                End If
                Return _TaureauxPotentiels
            End Get
        End Property

        ''' <summary>
        ''' Returning Nothing from an Integer property yields 0. A herd with no count record is
        ''' therefore indistinguishable from one with zero animals present.
        ''' </summary>
        Public ReadOnly Property NombreBovinsPresents As Integer
            Get
                LoadEffectifBovinPresent()
                If _EffectifBovinsPresents IsNot Nothing Then
                    Return _EffectifBovinsPresents.NombreBovins
                End If
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Shares one loaded record with NombreBovinsPresents through LoadEffectifBovinPresent. It
        ''' is Nothing when no record exists.
        ''' </summary>
        Public ReadOnly Property InventaireBovinsPresents As MvtCollection
            Get
                LoadEffectifBovinPresent()
                Return _EffectifBovinsPresents?.InventaireBovinsPresents
            End Get
        End Property
        ''' <summary>
        ''' Queried once, then cached. The default Date means the herd has no recorded exit.
        ''' </summary>
        Public ReadOnly Property MaximumDateSortieBovin As Date
            Get
                If Not _Loaded_MaxDtSortieBovin Then
                    _MaxDtSortieBovin = GetMaxDateSortieBovin(Me)
                    _Loaded_MaxDtSortieBovin = True
                End If
                Return _MaxDtSortieBovin
            End Get
        End Property
        ''' <summary>
        ''' Loaded once with fixed arguments. May be Nothing.
        ''' </summary>
        Public ReadOnly Property StockN98Disponible As BoucleNaissBovinCollection
            Get
                If Not _Loaded_StockN98Disponible Then
                    _StockN98Disponible = BoucleNaissBovinCollection.Load(Me, True, False)
                    _Loaded_StockN98Disponible = True
                End If
                Return _StockN98Disponible
            End Get
        End Property

        Public Overloads ReadOnly Property EntrepriseOctagri As Octagri.Objets.EntrepriseOctagri
            Get
                Return MyBase.EntrepriseOctagri
            End Get
        End Property

        ''' <summary>
        ''' Empty string when there is no herd info. Each access goes through the typed InfoCheptel
        ''' cast, which throws if the base holds another InfoCheptel type.
        ''' </summary>
        Public ReadOnly Property InfoCheptelCategorie As String
            Get
                If Me.InfoCheptel IsNot Nothing Then
                    Return Me.InfoCheptel.Categorie
                End If
                Return String.Empty
            End Get
        End Property


        ''' <summary>
        ''' Shared by NombreBovinsPresents and InventaireBovinsPresents, so both read one loaded
        ''' record and only one query is made.
        ''' </summary>
        Private Sub LoadEffectifBovinPresent()
            If Not _Loaded_EffectifBovinsPresents Then
                _EffectifBovinsPresents = EffectifBovinPresent.Load(Me)
                _Loaded_EffectifBovinsPresents = True
            End If
        End Sub
#End Region

#Region "Méthodes métier"
        ''' <summary>
        ''' Returns the first period of the given species with no end date, in collection order. If
        ''' several are open, only the first is returned; if none is, Nothing. VB string comparison
        ''' treats a Nothing espece as equal to an empty one.
        ''' </summary>
        Public Function GetProductionActive(espece As String) As PeriodeProduction
            For Each prdct As PeriodeProduction In PeriodesProduction
                If prdct.Espece = espece And prdct.DateFinProduction = Nothing Then
                    Return prdct
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a new collection on each call from the attachments of the species that have no
        ''' end date. An entity attached twice while open is added twice.
        ''' </summary>
        Public Function GetEntitesActives(espece As String) As EntiteTracabiliteCollection
            Dim res As EntiteTracabiliteCollection = EntiteTracabiliteCollection.NewInstance()
            For Each ratch As RatachementEntite In EntitesRattachees
                If ratch.Espece = espece And ratch.DateFinRattachement = Nothing Then
                    res.Add(ratch.EntiteTracabilite)
                End If
            Next
            Return res
        End Function
        ''' <summary>
        ''' Same as GetEntitesActives but keeps ended attachments too, so the result is every entity
        ''' ever attached for that species.
        ''' </summary>
        Public Function GetEntites(espece As String) As EntiteTracabiliteCollection
            Dim res As EntiteTracabiliteCollection = EntiteTracabiliteCollection.NewInstance()
            For Each ratch As RatachementEntite In EntitesRattachees
                If ratch.Espece = espece Then
                    res.Add(ratch.EntiteTracabilite)
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' Retourne l'indicatif ovin caprin actif ou Nothing.
        ''' </summary>
        ''' <value>L'indicatif trouvé sinon Nothing.</value>
        ''' <returns>L'indicatif trouvé sinon Nothing.</returns>
        Public ReadOnly Property IndicatifOvinCaprinActif As IndicatifOvinCaprin
            Get
                ' First indicatif with no end of assignment, in collection order. It is Nothing
                ' when every one has ended or the collection is empty.
                For Each indic As IndicatifOvinCaprin In IndicatifsOvinCaprin
                    If indic.DateFinAffectation = Nothing Then
                        Return indic
                    End If
                Next
                Return Nothing
            End Get
        End Property

#End Region

#Region "Data access"
        ''' <summary>
        ''' Returns Nothing for a Nothing identifier without querying. Otherwise it fetches the
        ''' latest row for the type and number and keeps it only when TypeTiers converts to 1. A row
        ''' of any other tiers type is treated as not found.
        ''' </summary>
        Protected Shared Function ReadData(numeroCheptel As IdentifiantCheptel) As DataRow
            If numeroCheptel Is Nothing Then
                Return Nothing
            End If
            Dim dRow As DataRow = CType(Data.NewInterServicesDataWorker.NewInstance(), CBSQL.SqlServerWorker) _
                    .GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_TIERS_NumeroTiers_Dernier", _
                                New Microsoft.Data.SqlClient.SqlParameter("@TypeTiers", numeroCheptel.TypeTiers), _
                                New Microsoft.Data.SqlClient.SqlParameter("@NumeroTiers", numeroCheptel.Numero))
            Return If(dRow Is Nothing, Nothing, If(CInt(dRow("TypeTiers")) = 1, dRow, Nothing))
        End Function
        ''' <summary>
        ''' Unlike ReadData, it throws on a Nothing identifier. A missing or non-herd row gives
        ''' Nothing.
        ''' </summary>
        Public Shared Function Load(numeroCheptel As IdentifiantCheptel) As Cheptel
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Dim dRow As DataRow = ReadData(numeroCheptel)
            If dRow IsNot Nothing Then
                Return New Cheptel(dRow, 1)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Fetches the latest link row between the herd and the given detenteur number.
        ''' numDetenteur is passed as is. TypeTiers is tested by its text "1" here, where ReadData
        ''' converts it with CInt.
        ''' </summary>
        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, numDetenteur As String) As Cheptel
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            'Lit le dernier lien entre le cheptel et le détenteur
            Dim dRow As DataRow = CType(Data.NewInterServicesDataWorker.NewInstance(), CBSQL.SqlServerWorker) _
                    .GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_TIERS_NumeroTiers_Detenteur_DernierLien", _
                                New Microsoft.Data.SqlClient.SqlParameter("@TypeTiers", numeroCheptel.TypeTiers), _
                                New Microsoft.Data.SqlClient.SqlParameter("@NumeroTiers", numeroCheptel.Numero), _
                                New Microsoft.Data.SqlClient.SqlParameter("@NumDetenteur", numDetenteur))
            If dRow IsNot Nothing Then
                If dRow("TypeTiers").ToString <> "1" Then
                    Return Nothing
                End If
                Return New Cheptel(dRow, 1)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Fetches the row active at dtActivite, which is passed as a DateOnly parameter. The same
        ''' TypeTiers text check applies, so a non-herd row yields Nothing.
        ''' </summary>
        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, dtActivite As DateOnly) As Cheptel
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            'Lit l'association active par rapport à la date d'activité
            Dim dRow As DataRow = CType(Data.NewInterServicesDataWorker.NewInstance(), CBSQL.SqlServerWorker) _
                 .GetDataRow(CommandType.StoredProcedure, "dbo.sp_get_TIERS_NumeroTiers_DtRech", _
                             New Microsoft.Data.SqlClient.SqlParameter("@TypeTiers", numeroCheptel.TypeTiers), _
                             New Microsoft.Data.SqlClient.SqlParameter("@NumeroTiers", numeroCheptel.Numero), _
                             New Microsoft.Data.SqlClient.SqlParameter("@DtRech", dtActivite))
            If dRow IsNot Nothing Then
                If dRow("TypeTiers").ToString <> "1" Then
                    Return Nothing
                End If
                Return New Cheptel(dRow, 1)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Convenience overload that forwards the herd identifier. The cached
        ''' MaximumDateSortieBovin calls it with Me.
        ''' </summary>
        Public Shared Function GetMaxDateSortieBovin(chept As Cheptel) As Date
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return GetMaxDateSortieBovin(chept.NumeroCheptel)
        End Function
        ''' <summary>
        ''' Runs a scalar query through the Ede data worker, not the InterServices worker used by
        ''' the Load overloads. It passes the country code and the number without its header.
        ''' </summary>
        Public Shared Function GetMaxDateSortieBovin(numeroCheptel As IdentifiantCheptel) As Date
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Dim res As Object = CType(Data.NewEdeDataWorker.NewInstance(), CBSQL.SqlServerWorker) _
                        .ExecuteScalar(CommandType.StoredProcedure, "belterex.sp_getmax_MVT_DtSortieCheptel",
                                        New Microsoft.Data.SqlClient.SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                        New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.NumeroSansEntete))
            ' A herd with no exit gets a null, returned as the default date.
            Return If(IsDBNull(res), Nothing, CDate(res))
        End Function
#End Region

    End Class
End Namespace
