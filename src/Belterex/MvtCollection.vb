Imports GallaTor
Imports GallaTor.Domain.Entities
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>
    ''' Collection de mouvements
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class MvtCollection
        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of Mvt)

        ''' <summary>
        ''' The constructor is private, so code outside this class must create instances through
        ''' NewInstance.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#Region "Serialization"

        ''' <summary>
        ''' The serialization runtime needs this constructor to rebuild the collection. The base
        ''' class restores all the state, so this constructor must stay paired with GetObjectData.
        ''' </summary>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' This adds nothing of its own. The base class writes all the data, which matches what the
        ''' serialization constructor reads back.
        ''' </summary>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " PROPRIETES "

        ''' <summary>
        ''' Retourne le nombre de femelles de plus de 1 an présentes dans la collection
        ''' </summary>
        Public ReadOnly Property NombreFemellesPlus1An() As Integer
            Get
                ' The one-year threshold is recomputed from the current clock on every read, so
                ' the same collection can return a higher count later. A birth date equal to the
                ' threshold is counted. Only items already in the collection are counted; the
                ' database is not queried.
                Return (From bov In Me.Items Where bov.DateNaissance <= Date.Now.AddYears(-1) And bov.Sexe = Sexe.Femelle).Count
            End Get
        End Property

#End Region

#Region "Façade de création"

        ''' <summary>
        ''' This returns an empty collection. Every internal loader starts from it and then fills it
        ''' from a DataTable.
        ''' </summary>
        Public Shared Function NewInstance() As MvtCollection
            Return New MvtCollection
        End Function

        ''' <summary>
        ''' This builds the collection from a query result that is already in memory instead of from
        ''' the database.
        ''' </summary>
        Public Shared Function NewInstance(queryResult As IEnumerable(Of Mvt)) As MvtCollection
            Dim newCollection As MvtCollection = NewInstance()
            newCollection.InitializeCollection(queryResult)
            Return newCollection
        End Function
#End Region

#Region "Façade de Chargements"

        ''' <summary>
        ''' Réalise le chargement de la collection d'historiques de mouvements
        ''' à partir d'un numéro national de bovin
        ''' </summary>
        ''' <param name="bov">Bovin dont on veut charger les mouvements dans le cheptel EDE</param>
        Public Shared Function LoadFromBovin(bov As BaseBovin) As MvtCollection
            ' A null animal is rejected here, before any database work. Only the animal's Numero
            ' is passed on.
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))
            Return InternalLoadFromBovin(bov.Numero, Nothing)
        End Function

        ''' <summary>
        ''' Réalise le chargement de la collection d'historiques de mouvements
        ''' à partir d'un numéro national de bovin
        ''' </summary>
        ''' <param name="bov">Bovin dont on veut charger les mouvements dans le cheptel EDE</param>
        ''' <param name="handler">Gestionnaire d'évènements de chargement de la collection</param>
        Public Shared Function LoadFromBovin(bov As BaseBovin, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ' The handler is not checked, so Nothing is accepted and means no listener.
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))
            Return InternalLoadFromBovin(bov.Numero, handler)
        End Function

        ''' <summary>
        ''' Réalise le chargement de la collection d'historiques de mouvements
        ''' à partir d'un numéro national de bovin
        ''' </summary>
        ''' <param name="bovin">Bovin dont on veut charger les mouvements dans le cheptel EDE</param>
        Public Shared Function LoadFromBovin(bovin As IdentifiantBovin) As MvtCollection
            ' Use this overload when only the identifier is at hand. The identifier is later sent
            ' as a country code and a national number.
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))
            Return InternalLoadFromBovin(bovin, Nothing)
        End Function

        ''' <summary>
        ''' Réalise le chargement de la collection d'historiques de mouvements
        ''' à partir d'un numéro national de bovin
        ''' </summary>
        ''' <param name="bovin">Bovin dont on veut charger les mouvements dans le cheptel EDE</param>
        ''' <param name="handler">Gestionnaire d'évènements de chargement de la collection</param>
        Public Shared Function LoadFromBovin(bovin As IdentifiantBovin, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))
            Return InternalLoadFromBovin(bovin, handler)
        End Function

        ''' <summary>
        ''' Charge l'historique complet des mouvements du cheptel 
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        Public Shared Function LoadFromCheptel(chept As Cheptel) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoadFromCheptel(chept.NumeroCheptel, CType(Nothing, EventHandler(Of GallaTor.Data.DataProcessingEventArgs)))
        End Function

        ''' <summary>
        ''' Charge l'historique complet des mouvements du cheptel 
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="handler">Gestionnaire d'évènements à connecter au processus de chargement</param>
        Public Shared Function LoadFromCheptel(chept As Cheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoadFromCheptel(chept.NumeroCheptel, handler)
        End Function

        ''' <summary>
        ''' Charge l'historique complet des mouvements du cheptel 
        ''' </summary>
        ''' <param name="numeroCheptel">Cheptel dont on veut charger les mouvements</param>
        Public Shared Function LoadFromCheptel(numeroCheptel As IdentifiantCheptel) As MvtCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoadFromCheptel(numeroCheptel, CType(Nothing, EventHandler(Of GallaTor.Data.DataProcessingEventArgs)))
        End Function

        ''' <summary>
        ''' Charge l'historique complet des mouvements du cheptel 
        ''' </summary>
        ''' <param name="numeroCheptel">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="handler">Gestionnaire d'évènements à connecter au processus de chargement</param>
        Public Shared Function LoadFromCheptel(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoadFromCheptel(numeroCheptel, handler)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements à une date donnée
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtRecherche">Date de recherche des mouvements</param>
        Public Shared Function LoadFromCheptel(chept As Cheptel, dtRecherche As DateOnly) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' The search date is a value type and is not validated. Any date, including the
            ' default, is sent to the procedure as given.
            Return InternalLoadFromCheptel(chept.NumeroCheptel, dtRecherche, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements à une date donnée
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtRecherche">Date de recherche des mouvements</param>
        ''' <param name="handler">Gestionnaire d'évènements à connecter au processus de chargement</param>
        Public Shared Function LoadFromCheptel(chept As Cheptel, dtRecherche As DateOnly, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoadFromCheptel(chept.NumeroCheptel, dtRecherche, handler)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements à une date donnée
        ''' </summary>
        ''' <param name="numeroCheptel">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtRecherche">Date de recherche des mouvements</param>
        Public Shared Function LoadFromCheptel(numeroCheptel As IdentifiantCheptel, dtRecherche As DateOnly) As MvtCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoadFromCheptel(numeroCheptel, dtRecherche, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements à une date donnée
        ''' </summary>
        ''' <param name="numeroCheptel">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtRecherche">Date de recherche des mouvements</param>
        ''' <param name="handler">Gestionnaire d'évènements à connecter au processus de chargement</param>
        Public Shared Function LoadFromCheptel(numeroCheptel As IdentifiantCheptel, dtRecherche As DateOnly, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoadFromCheptel(numeroCheptel, dtRecherche, handler)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements du cheptel pour un groupe d'âge donné
        ''' </summary>
        Public Shared Function LoadFromCheptelGroupeAge(chept As Cheptel, dtRecherche As DateOnly, typeProd As TypeProduction, sex As Sexe, typeBovin As TypeAnimal, ageMin As Integer, ageMax As Integer) As MvtCollection
            ' The age bounds are forwarded unchecked. A minimum above the maximum, or negative
            ' values, reach the stored procedure as given.
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoadFromCheptelGroupeAge(chept.NumeroCheptel, dtRecherche, typeProd, sex, typeBovin, ageMin, ageMax, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements du cheptel pour un groupe d'âge donné
        ''' </summary>
        Public Shared Function LoadFromCheptelGroupeAge(chept As Cheptel, dtRecherche As DateOnly, typeProd As TypeProduction, sex As Sexe, typeBovin As TypeAnimal, ageMin As Integer, ageMax As Integer, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoadFromCheptelGroupeAge(chept.NumeroCheptel, dtRecherche, typeProd, sex, typeBovin, ageMin, ageMax, handler)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements du cheptel pour un groupe d'âge donné
        ''' </summary>
        Public Shared Function LoadFromCheptelGroupeAge(numeroCheptel As IdentifiantCheptel, dtRecherche As DateOnly, typeProd As TypeProduction, sex As Sexe, typeBovin As TypeAnimal, ageMin As Integer, ageMax As Integer) As MvtCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoadFromCheptelGroupeAge(numeroCheptel, dtRecherche, typeProd, sex, typeBovin, ageMin, ageMax, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements du cheptel pour un groupe d'âge donné
        ''' </summary>
        Public Shared Function LoadFromCheptelGroupeAge(numeroCheptel As IdentifiantCheptel, dtRecherche As DateOnly, typeProd As TypeProduction, sex As Sexe, typeBovin As TypeAnimal, ageMin As Integer, ageMax As Integer, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoadFromCheptelGroupeAge(numeroCheptel, dtRecherche, typeProd, sex, typeBovin, ageMin, ageMax, handler)
        End Function

#End Region

#Region "Données statistiques"

#Region "Commande d'entrée"

        ''' <summary>
        ''' Charge la collection des mouvements d'entrée depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période d'entrée</param>
        ''' <param name="dtFin">Date de fin de la période d'entrée</param>
        ''' <param name="delainMin">Délai en jours indiquant la période entre deux entrées plafond du même animal</param>
        Public Shared Function LoadFromCheptelStatsEntrees(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' For a DateOnly, comparing with Nothing tests for the default value
            ' (DateOnly.MinValue). That value is treated as not supplied and rejected as a null
            ' argument. Any other date passes, and the start date is not compared with the end
            ' date.
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            ' Passing Nothing as the cause selects every entry cause; the internal loader turns it
            ' into "%". delainMin is forwarded unchanged, and no range check is made on it.
            Return InternalLoadFromCheptelStatsEntrees(chept.NumeroCheptel, dtDebut, dtFin, delainMin, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements d'entrée depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période d'entrée</param>
        ''' <param name="dtFin">Date de fin de la période d'entrée</param>
        ''' <param name="delainMin">Délai en jours indiquant la période entre deux entrées plafond du même animal</param>
        ''' <param name="handler">Handler des évènements de chargement de la collection</param>
        Public Shared Function LoadFromCheptelStatsEntrees(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoadFromCheptelStatsEntrees(chept.NumeroCheptel, dtDebut, dtFin, delainMin, Nothing, handler)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements d'entrée depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période d'entrée</param>
        ''' <param name="dtFin">Date de fin de la période d'entrée</param>
        ''' <param name="delainMin">Délai en jours indiquant la période entre deux entrées plafond du même animal</param>
        ''' <param name="typeMvtEntree">Type de mouvement d'entrée</param>
        Public Shared Function LoadFromCheptelStatsEntrees(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer, typeMvtEntree As CauseEntree) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            ' A specific cause restricts the load to entries carrying that cause's code.
            Return InternalLoadFromCheptelStatsEntrees(chept.NumeroCheptel, dtDebut, dtFin, delainMin, typeMvtEntree, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements d'entrée depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période d'entrée</param>
        ''' <param name="dtFin">Date de fin de la période d'entrée</param>
        ''' <param name="delainMin">Délai en jours indiquant la période entre deux entrées plafond du même animal</param>
        ''' <param name="typeMvtEntree">Type de mouvement d'entrée</param>
        ''' <param name="handler">Handler des évènements de chargement de la collection</param>
        Public Shared Function LoadFromCheptelStatsEntrees(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer, typeMvtEntree As CauseEntree, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoadFromCheptelStatsEntrees(chept.NumeroCheptel, dtDebut, dtFin, delainMin, typeMvtEntree, handler)
        End Function

#End Region

#Region "Commande de sortie"

        ''' <summary>
        ''' Charge la collection des mouvements de sorties depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période de sortie</param>
        ''' <param name="dtFin">Date de fin de la période de sortie</param>
        ''' <param name="delainMin">Délai (en jours) pour lequel il faut écarter les animaux précédemment sortis dans la période de recherche</param>
        ''' <returns>MvtCollection</returns>
        Public Shared Function LoadFromCheptelStatsSorties(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' The date rule is the same as for the entry loads: only the default DateOnly value is
            ' refused.
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            ' Passing Nothing for the exit cause selects every cause, which is sent as "%".
            Return InternalLoadFromCheptelStatsSorties(chept.NumeroCheptel, dtDebut, dtFin, delainMin, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements de sorties depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période de sortie</param>
        ''' <param name="dtFin">Date de fin de la période de sortie</param>
        ''' <param name="delainMin">Délai (en jours) pour lequel il faut écarter les animaux précédemment sortis dans la période de recherche</param>
        ''' <param name="handler">Handler des évènements de chargement</param>
        ''' <returns>MvtCollection</returns>
        Public Shared Function LoadFromCheptelStatsSorties(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoadFromCheptelStatsSorties(chept.NumeroCheptel, dtDebut, dtFin, delainMin, Nothing, handler)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements de sorties depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période de sortie</param>
        ''' <param name="dtFin">Date de fin de la période de sortie</param>
        ''' <param name="delainMin">Délai (en jours) pour lequel il faut écarter les animaux précédemment sortis dans la période de recherche</param>
        ''' <param name="typeMvtSortie">Type de mouvement de sortie</param>
        ''' <returns>MvtCollection</returns>
        Public Shared Function LoadFromCheptelStatsSorties(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer, typeMvtSortie As CauseSortie) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoadFromCheptelStatsSorties(chept.NumeroCheptel, dtDebut, dtFin, delainMin, typeMvtSortie, Nothing)
        End Function

        ''' <summary>
        ''' Charge la collection des mouvements de sorties depuis le cheptel
        ''' </summary>
        ''' <param name="chept">Cheptel dont on veut charger les mouvements</param>
        ''' <param name="dtDebut">Date de début de la période de sortie</param>
        ''' <param name="dtFin">Date de fin de la période de sortie</param>
        ''' <param name="delainMin">Délai (en jours) pour lequel il faut écarter les animaux précédemment sortis dans la période de recherche</param>
        ''' <param name="typeMvtSortie">Type de mouvement de sortie</param>
        ''' <param name="handler">Handler des évènements de chargement</param>
        ''' <returns>MvtCollection</returns>
        Public Shared Function LoadFromCheptelStatsSorties(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer, typeMvtSortie As CauseSortie, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoadFromCheptelStatsSorties(chept.NumeroCheptel, dtDebut, dtFin, delainMin, typeMvtSortie, handler)
        End Function

#End Region

#End Region

#Region "Méthodes internes de chargement"

        ''' <summary>
        ''' Every internal loader follows the same sequence: new data worker, empty collection,
        ''' event hookup, stored procedure call, fill, unhook. A Nothing DataTable makes the method
        ''' return Nothing instead of an empty collection, so callers have to tell the two apart.
        ''' </summary>
        Private Shared Function InternalLoadFromBovin(bovin As IdentifiantBovin, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection

            ' A new worker is created for each call, so the events wired below concern this load
            ' only.
            Dim d As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim mvts As MvtCollection = MvtCollection.NewInstance

            ' The events are wired before the query, so the handler is notified during both the
            ' database call and the fill.
            ConnectDataProcessingEvents(mvts, d, handler)

            ' The animal identifier is split into a country code and a national number, which the
            ' procedure takes as two parameters.
            Dim dt As DataTable = d.GetDataTable(handler, CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_MVT_bovin",
                                                  New SqlParameter("@CpBovin", bovin.CodePays),
                                                  New SqlParameter("@Bovin", bovin.NumeroNational))


            If dt Is Nothing Then
                mvts = Nothing
            Else
                ' A table with no rows still goes through Fill, and the collection that is
                ' returned is not Nothing.
                mvts.Fill(True, dt)
            End If

            ' Unhooking is the last step, so the handler receives events for the whole fill.
            DisconnectDataProcessingEvents(mvts, d, handler)

            Return mvts

        End Function

        Private Shared Function InternalLoadFromCheptel(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection

            Dim d As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim mvts As MvtCollection = MvtCollection.NewInstance

            ConnectDataProcessingEvents(mvts, d, handler)

            ' The cheptel identifier is split the same way, into a country code and a herd number.
            Dim dt As DataTable = d.GetDataTable(handler, CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_MVT_cheptel",
                                                  New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                  New SqlParameter("@Cheptel", numeroCheptel.Numero))

            If dt Is Nothing Then
                mvts = Nothing
            Else
                mvts.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(mvts, d, handler)

            Return mvts

        End Function

        Private Shared Function InternalLoadFromCheptel(numeroCheptel As IdentifiantCheptel, dtRecherche As DateOnly, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection

            Dim d As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim mvts As MvtCollection = MvtCollection.NewInstance

            ConnectDataProcessingEvents(mvts, d, handler)

            ' This is the dated variant. It sends the search date as a third parameter alongside
            ' the cheptel identifier.
            Dim dt As DataTable = d.GetDataTable(handler, CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_MVT_dtrech",
                                                  New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                  New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                  New SqlParameter("@DtRecherche", dtRecherche))

            If dt Is Nothing Then
                mvts = Nothing
            Else
                mvts.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(mvts, d, handler)

            Return mvts

        End Function

        Private Shared Function InternalLoadFromCheptelGroupeAge(numeroCheptel As IdentifiantCheptel, dtRecherche As DateOnly, typeProd As TypeProduction, sex As Sexe, typeBovin As TypeAnimal, ageMin As Integer,
                                                             ageMax As Integer, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection

            Dim d As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim mvts As MvtCollection = MvtCollection.NewInstance

            ConnectDataProcessingEvents(mvts, d, handler)

            ' The procedure receives the sex as a code: "1" for Male and "2" for Femelle.
            ' NonDefini and any unlisted value both send "%", the SQL LIKE wildcard. A new Sexe
            ' member therefore falls into that case until it is mapped here.
            Dim vSexe As String
            Select Case sex
                Case Sexe.Male
                    vSexe = "1"
                Case Sexe.Femelle
                    vSexe = "2"
                Case Sexe.NonDefini
                    vSexe = "%"
                Case Else
                    vSexe = "%"
            End Select

            ' Production codes are 1 for Laitier, 2 for Viande and 3 for Mixte. NonDefini and any
            ' other value send 0. Because the variable is a Byte, SqlParameter infers a tinyint
            ' parameter, while the sex code goes out as a string.
            Dim vTypeProd As Byte
            Select Case typeProd
                Case TypeProduction.Laitier
                    vTypeProd = 1
                Case TypeProduction.Viande
                    vTypeProd = 2
                Case TypeProduction.Mixte
                    vTypeProd = 3
                Case TypeProduction.NonDefini
                    vTypeProd = 0
                Case Else
                    vTypeProd = 0
            End Select

            ' Only TypeAnimal.Vache sends true; every other animal type sends false. There is no
            ' value here that means any type.
            Dim estVache As Boolean = (typeBovin = TypeAnimal.Vache)

            ' Here the date goes out as @DtTraitement, not as @DtRecherche as in the dated cheptel
            ' load. The age bounds are sent as plain integers.
            Dim dt As DataTable = d.GetDataTable(handler, CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_MVT_GroupeAge",
                                                  New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                  New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                  New SqlParameter("@DtTraitement", dtRecherche),
                                                  New SqlParameter("@TypeProd", vTypeProd),
                                                  New SqlParameter("@Sexe", vSexe),
                                                  New SqlParameter("@EstVache", estVache),
                                                  New SqlParameter("@AgeMin", ageMin),
                                                  New SqlParameter("@AgeMax", ageMax))

            If dt Is Nothing Then
                mvts = Nothing
            Else
                mvts.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(mvts, d, handler)

            Return mvts

        End Function

        Private Shared Function InternalLoadFromCheptelStatsEntrees(numeroCheptel As IdentifiantCheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer,
                                                             typeMvtEntree As CauseEntree, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection

            Dim d As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim mvts As MvtCollection = MvtCollection.NewInstance

            ConnectDataProcessingEvents(mvts, d, handler)

            ' Nothing selects every entry cause by sending "%". Otherwise the cause's Code is
            ' sent.
            Dim pTypeMvtEntree As String = If(typeMvtEntree Is Nothing, "%", typeMvtEntree.Code)

            ' The period bounds and delainMin are forwarded exactly as received from the public
            ' overloads.
            Dim dt As DataTable = d.GetDataTable(handler, CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_MVT_StatsIPG_Entrees",
                                                  New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                  New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                  New SqlParameter("@DtDebRech", dtDebut),
                                                  New SqlParameter("@DtFinRech", dtFin),
                                                  New SqlParameter("@DelaiMin", delainMin),
                                                  New SqlParameter("@TypeMvtEntree", pTypeMvtEntree))

            If dt Is Nothing Then
                mvts = Nothing
            Else
                mvts.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(mvts, d, handler)

            Return mvts

        End Function

        Private Shared Function InternalLoadFromCheptelStatsSorties(numeroCheptel As IdentifiantCheptel, dtDebut As DateOnly, dtFin As DateOnly, delainMin As Integer,
                                                             typeMvtSortie As CauseSortie, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As MvtCollection

            Dim d As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim mvts As MvtCollection = MvtCollection.NewInstance

            ConnectDataProcessingEvents(mvts, d, handler)

            ' The rule is the same as for entries: Nothing means every exit cause and is sent as
            ' "%". Otherwise the cause's Code is sent.
            Dim pTypeMvtSortie As String = If(typeMvtSortie Is Nothing, "%", typeMvtSortie.Code)

            Dim dt As DataTable = d.GetDataTable(handler, CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_MVT_StatsIPG_Sorties",
                                                  New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                  New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                  New SqlParameter("@DtDebRech", dtDebut),
                                                  New SqlParameter("@DtFinRech", dtFin),
                                                  New SqlParameter("@DelaiMin", delainMin),
                                                  New SqlParameter("@TypeMvtSortie", pTypeMvtSortie))

            If dt Is Nothing Then
                mvts = Nothing
            Else
                mvts.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(mvts, d, handler)

            Return mvts

        End Function

#End Region

    End Class

End Namespace
