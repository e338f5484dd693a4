' Gathers AboNotifElec subscription rows into a serializable collection and answers, from them,
' which services and packs a Cheptel is subscribed to. Records come in only through the shared
' Load, LoadActif, LoadService, LoadServiceActif, LoadPack and LoadPackActif factories. Each of
' these hands off to a private Internal loader that runs one stored procedure and fills a fresh
' collection from the returned table. The instance properties filter the loaded items with
' EstActif and match service or pack codes, ignoring case and surrounding spaces. The shared
' DateMinimumActif helpers query the database again through LoadActif and scan pack codes by
' prefix, and the EstActif helpers turn those minimum dates into yes/no answers.
Imports System.Security
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports Lordaren.Core.Data
Imports Lordaren.Data

Namespace Belterex

    ''' <summary>
    ''' Sealed, with private constructors, so every instance comes from NewInstance, from one of the
    ''' Load factories, or from deserialization.
    ''' </summary>
    <Serializable()> Public NotInheritable Class AboNotifElecCollection
        Inherits BaseDataEntityCollection(Of AboNotifElec)

#Region "Constructeurs"

        ''' <summary>
        ''' Builds an empty collection; reached from outside only through NewInstance().
        ''' </summary>
        Private Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' Deserialization constructor required by the Serializable pattern; it lets the base class
        ''' restore its items from info.
        ''' </summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

        End Sub

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Adds nothing to what the base class writes, so any state this class gained would have to
        ''' be written here to survive serialization.
        ''' </summary>
        <SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

#End Region

#Region "Fonctions"


        ''' <summary>
        ''' Rebuilds a new collection on every read: ActiveItems is filtered on EstActif and the
        ''' result is wrapped through NewInstance(IEnumerable). Callers that read it in a loop pay
        ''' for a fresh filter and copy each time.
        ''' </summary>
        Public ReadOnly Property AbonnementsActifs() As AboNotifElecCollection
            Get
                Return NewInstance(Me.ActiveItems.Where(Function(abo) abo.EstActif).Select(Function(abo) abo))
            End Get
        End Property
        ''' <summary>
        ''' Materialises AbonnementsActifs only to count it, so it costs one full filter pass per
        ''' call.
        ''' </summary>
        Public ReadOnly Property HasAbonnementActifs() As Boolean
            Get
                Return Me.AbonnementsActifs.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Uses Or rather than OrElse, so both checks always run, and each one rebuilds
        ''' AbonnementsActifs and scans it.
        ''' </summary>
        Public ReadOnly Property EstAbonneBovins() As Boolean
            Get
                Return Me.EstAbonneEstElevageBovin Or Me.EstAbonneSiteNeutreBovin
            End Get
        End Property
        Public ReadOnly Property EstAbonneOvins() As Boolean
            Get
                Return Me.EstAbonneEstElevageOvin Or Me.EstAbonneSiteNeutreOvin
            End Get
        End Property


        ''' <summary>
        ''' The Est and SiteNeutre properties differ only in the service code handed to
        ''' ServiceIsActif; the match ignores case and surrounding spaces, so a stored code such as
        ''' " est_bovin" still counts.
        ''' </summary>
        Public ReadOnly Property EstAbonneEstElevageBovin() As Boolean
            Get
                Return Me.ServiceIsActif("EST_BOVIN")
            End Get
        End Property
        Public ReadOnly Property EstAbonneEstElevageOvin() As Boolean
            Get
                Return Me.ServiceIsActif("EST_OVICAP")
            End Get
        End Property

        ''' <summary>
        ''' Same lookup as the Est properties, against the WEB_EDE service codes that
        ''' EstAbonneBovins and EstAbonneOvins combine with them.
        ''' </summary>
        Public ReadOnly Property EstAbonneSiteNeutreBovin() As Boolean
            Get
                Return Me.ServiceIsActif("WEB_EDE_BO")
            End Get
        End Property
        Public ReadOnly Property EstAbonneSiteNeutreOvin() As Boolean
            Get
                Return Me.ServiceIsActif("WEB_EDE_OC")
            End Get
        End Property
        ''' <summary>
        ''' True when at least one active item carries the FTP service code.
        ''' </summary>
        Public ReadOnly Property EstAbonneFtp() As Boolean
            Get
                Return Me.ServiceIsActif("FTP")
            End Get
        End Property

        ''' <summary>
        ''' Unlike the properties above, this one matches on CodePack through PackIsActif rather
        ''' than on CodeService.
        ''' </summary>
        Public ReadOnly Property EstAbonneEstElevageBovinPackEssentiel() As Boolean
            Get
                Return Me.PackIsActif("BO_ESS")
            End Get
        End Property

        ''' <summary>
        ''' Answers whether any active item has the given service code. It works only on items
        ''' already loaded into this instance and never queries the database.
        ''' </summary>
        Private Function ServiceIsActif(ByVal codeService As String) As Boolean

            ' Both sides are upper-cased with the invariant culture and trimmed, so the result
            ' does not depend on the current culture or on padding in the data.
            Dim abs = Me.AbonnementsActifs.Where(Function(abo) abo.CodeService.ToUpperInvariant.Trim = codeService.ToUpperInvariant.Trim).Select(Function(abo) abo)

            If abs Is Nothing Then Return False

            ' Any stops at the first match, so one matching active item is enough for True.
            Return If(abs.Any, True, False)

        End Function
        ''' <summary>
        ''' Same scheme as ServiceIsActif, applied to CodePack; an empty active set gives False.
        ''' </summary>
        Private Function PackIsActif(ByVal codePack As String) As Boolean

            Dim abs = Me.AbonnementsActifs.Where(Function(abo) abo.CodePack.ToUpperInvariant.Trim = codePack.ToUpperInvariant.Trim).Select(Function(abo) abo)

            If abs Is Nothing Then Return False

            Return If(abs.Any, True, False)

        End Function

#End Region

#Region "Shared Factories"

        ''' <summary>
        ''' Returns an empty collection; the Internal loaders start from this and fill it
        ''' afterwards.
        ''' </summary>
        Public Shared Function NewInstance() As AboNotifElecCollection

            Return New AboNotifElecCollection

        End Function
        ''' <summary>
        ''' Copies the given sequence into a new collection through InitializeCollection;
        ''' AbonnementsActifs relies on it to return its filtered view as this type.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of AboNotifElec)) As AboNotifElecCollection

            Dim newItem = NewInstance()
            newItem.InitializeCollection(queryResult)
            Return newItem

        End Function

#End Region

#Region "Helpers"

        ''' <summary>
        ''' Retourne la date la plus petites des abonnements actifs du cheptel an vue du notificaiton Bovins
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtActif">Date</param>
        ''' <returns>Date</returns>
        ''' <remarks>Retourne une date vide si pas actif.</remarks>
        Public Shared Function DateMinimumActifBovin(chept As Cheptel, dtActif As DateOnly) As DateOnly

            ' Default DateOnly serves as the "not found" value, both here and in what the method
            ' returns.
            Dim dtMinimum As DateOnly = Nothing
            Dim colAbonement = LoadActif(chept, dtActif)
            ' LoadActif throws if chept is Nothing or dtActif is the default date. A failed query
            ' (Nothing) or an empty result returns the default date, which EstActifBovin reads as
            ' False.
            If colAbonement Is Nothing OrElse colAbonement.Count = 0 Then Return Nothing

            For Each abo In colAbonement
                ' The prefix test is ordinal and case-sensitive, so only packs whose code starts
                ' with upper-case BO take part. If none does, the default date comes back even
                ' though the collection was not empty.
                If abo.CodePack.StartsWith("BO", StringComparison.Ordinal) Then
                    ' The first matching item seeds the minimum. For start dates taken in the
                    ' order day 10 then day 4, the minimum is seeded with day 10 and then replaced
                    ' by day 4.
                    If dtMinimum = Nothing Then dtMinimum = abo.DateDebutAbonnement
                    ' Keeps the earliest start date seen so far among the matching packs.
                    If abo.DateDebutAbonnement < dtMinimum Then dtMinimum = abo.DateDebutAbonnement
                End If
            Next

            Return dtMinimum

        End Function
        ''' <summary>
        ''' Retourne la date la plus petites des abonnement Ovin caprins actifs du cheptel an vue du notificaiton Ovin caprin
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtActif">Date</param>
        ''' <returns>Date</returns>
        ''' <remarks>Retourne une date vide si pas actif.</remarks>
        Public Shared Function DateMinimumActifOvinCaprin(chept As Cheptel, dtActif As DateOnly) As DateOnly

            ' Same algorithm as DateMinimumActifBovin, with a separate database load per call, so
            ' calling both helpers queries twice.
            Dim dtMinimum As DateOnly = Nothing
            Dim colAbonement = LoadActif(chept, dtActif)
            If colAbonement Is Nothing OrElse colAbonement.Count = 0 Then Return Nothing

            For Each abo In colAbonement
                ' Selects packs whose code starts with upper-case OC, compared ordinally.
                If abo.CodePack.StartsWith("OC", StringComparison.Ordinal) Then
                    If dtMinimum = Nothing Then dtMinimum = abo.DateDebutAbonnement
                    If abo.DateDebutAbonnement < dtMinimum Then dtMinimum = abo.DateDebutAbonnement
                End If
            Next

            Return dtMinimum

        End Function

        ''' <summary>
        ''' Indique si un cheptel avait un ou plusieurs abonnement Bovin à la date indiquée.
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtActif">Date sélectionnée</param>
        ''' <returns>True ou False</returns>
        ''' <remarks>AUCUNE relation avec la date d'identification de l'abonnement. Regarde seulement si à telle date il avait un abonnement ou non.</remarks>
        Public Shared Function EstActifBovin(chept As Cheptel, dtActif As DateOnly) As Boolean

            ' True only when a BO pack was found, that is, when the minimum start date differs
            ' from the default date. It inherits the database query and the argument checks of
            ' DateMinimumActifBovin.
            Return If(Not DateMinimumActifBovin(chept, dtActif) = Nothing, True, False)

        End Function
        ''' <summary>
        ''' Indique si un cheptel avait un ou plusieurs abonnement Ovin caprins à la date indiquée.
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtActif">Date sélectionnée</param>
        ''' <returns>True ou False</returns>
        ''' <remarks>AUCUNE relation avec la date d'identification de l'abonnement. Regarde seulement si à telle date il avait un abonnement ou non.</remarks>
        Public Shared Function EstActifOvinCaprin(chept As Cheptel, dtActif As DateOnly) As Boolean

            ' Same reading of DateMinimumActifOvinCaprin: any OC pack active at dtActif gives
            ' True.
            Return If(Not DateMinimumActifOvinCaprin(chept, dtActif) = Nothing, True, False)

        End Function

#End Region

#Region "Factories"


        ''' <summary>
        ''' The four Load overloads accept either a Cheptel or an IdentifiantCheptel, reject
        ''' Nothing, and all end in the undated InternalLoadCheptel; the handler overloads forward
        ''' it to the data worker and event hookup.
        ''' </summary>
        Public Shared Function Load(ByVal chept As Cheptel) As AboNotifElecCollection

            If chept Is Nothing Then Throw New ArgumentNullException("chept")

            Return InternalLoadCheptel(chept.NumeroCheptel, Nothing)

        End Function
        Public Shared Function Load(ByVal chept As Cheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            If chept Is Nothing Then Throw New ArgumentNullException("chept")

            Return InternalLoadCheptel(chept.NumeroCheptel, handler)

        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As AboNotifElecCollection

            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            Return InternalLoadCheptel(numeroCheptel, Nothing)

        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            Return InternalLoadCheptel(numeroCheptel, handler)

        End Function

        ''' <summary>
        ''' The LoadActif overloads add dtActif and route to the dated InternalLoadCheptel, which
        ''' also rejects the default date.
        ''' </summary>
        Public Shared Function LoadActif(ByVal chept As Cheptel, ByVal dtActif As DateOnly) As AboNotifElecCollection

            If chept Is Nothing Then Throw New ArgumentNullException("chept")

            Return InternalLoadCheptel(chept.NumeroCheptel, dtActif, Nothing)

        End Function
        Public Shared Function LoadActif(ByVal chept As Cheptel, ByVal dtActif As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            If chept Is Nothing Then Throw New ArgumentNullException("chept")

            Return InternalLoadCheptel(chept.NumeroCheptel, dtActif, handler)

        End Function
        Public Shared Function LoadActif(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtActif As DateOnly) As AboNotifElecCollection

            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            Return InternalLoadCheptel(numeroCheptel, dtActif, Nothing)

        End Function
        Public Shared Function LoadActif(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtActif As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            Return InternalLoadCheptel(numeroCheptel, dtActif, handler)

        End Function

        Public Shared Function LoadService(ByVal codeService As String) As AboNotifElecCollection

            Return InternalLoadService(codeService, Nothing)

        End Function
        Public Shared Function LoadService(ByVal codeService As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            Return InternalLoadService(codeService, handler)

        End Function

        ''' <summary>
        ''' The dated variant rejects a default dtActif before any query runs.
        ''' </summary>
        Public Shared Function LoadServiceActif(ByVal codeService As String, ByVal dtActif As DateOnly) As AboNotifElecCollection

            Return InternalLoadService(codeService, dtActif, Nothing)

        End Function
        Public Shared Function LoadServiceActif(ByVal codeService As String, ByVal dtActif As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            Return InternalLoadService(codeService, dtActif, handler)

        End Function

        Public Shared Function LoadPack(ByVal codePack As String) As AboNotifElecCollection

            Return InternalLoadPack(codePack, Nothing)

        End Function
        Public Shared Function LoadPack(ByVal codePack As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            Return InternalLoadPack(codePack, handler)

        End Function

        Public Shared Function LoadPackActif(ByVal codePack As String, ByVal dtActif As DateOnly) As AboNotifElecCollection

            Return InternalLoadPack(codePack, dtActif, Nothing)

        End Function
        Public Shared Function LoadPackActif(ByVal codePack As String, ByVal dtActif As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            Return InternalLoadPack(codePack, dtActif, handler)

        End Function


        ''' <summary>
        ''' All six Internal loaders share one sequence: create a data worker, create an empty
        ''' collection, connect events, run one stored procedure, fill or drop the collection,
        ''' disconnect events.
        ''' </summary>
        Private Shared Function InternalLoadCheptel(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            ' A new data worker is created per call, so no connection state is shared between
            ' loads.
            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim abos As AboNotifElecCollection

            abos = NewInstance()
            ' Events are hooked before the query and unhooked after the fill, so both steps fall
            ' within the window in which handler is connected.
            ConnectDataProcessingEvents(abos, dw, handler)

            ' The Cheptel is identified to the procedure by its Numero value.
            Dim dt = dw.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ABO_INTERNET_Cheptel", _
                                     New SqlParameter("@Cheptel", numeroCheptel.Numero))
            ' A Nothing table makes the method return Nothing rather than an empty collection, so
            ' callers must test for both, as DateMinimumActifBovin does.
            If dt Is Nothing Then
                abos = Nothing
            Else
                abos.Fill(True, dt)
            End If

            ' Runs on both branches, after the fill, so every path that gets past the query
            ' reaches it.
            DisconnectDataProcessingEvents(abos, dw, handler)

            Return abos

        End Function
        Private Shared Function InternalLoadCheptel(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtActif As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            ' The default DateOnly is treated as a missing argument and raises
            ' ArgumentNullException, even though DateOnly is a value type.
            If dtActif = Nothing Then Throw New ArgumentNullException("dtActif")

            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim abos As AboNotifElecCollection

            abos = NewInstance()
            ConnectDataProcessingEvents(abos, dw, handler)

            ' Same shape as the undated query, calling the CheptelActif procedure with the extra
            ' date parameter.
            Dim dt = dw.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ABO_INTERNET_CheptelActif", _
                                     New SqlParameter("@Cheptel", numeroCheptel.Numero), _
                                     New SqlParameter("@DtActif", dtActif))
            If dt Is Nothing Then
                abos = Nothing
            Else
                abos.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(abos, dw, handler)

            Return abos

        End Function

        ''' <summary>
        ''' Loads by service code with no date filter, following the shared loader sequence.
        ''' </summary>
        Private Shared Function InternalLoadService(ByVal codeService As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim abos As AboNotifElecCollection

            abos = NewInstance()
            ConnectDataProcessingEvents(abos, dw, handler)

            Dim dt = dw.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ABO_INTERNET_Service", _
                                     New SqlParameter("@CodeService", codeService))
            If dt Is Nothing Then
                abos = Nothing
            Else
                abos.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(abos, dw, handler)

            Return abos

        End Function
        Private Shared Function InternalLoadService(ByVal codeService As String, ByVal dtActif As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            ' Rejects the default date before a worker is created, so no database call is made for
            ' it.
            If dtActif = Nothing Then Throw New ArgumentNullException("dtActif")

            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim abos As AboNotifElecCollection

            abos = NewInstance()
            ConnectDataProcessingEvents(abos, dw, handler)

            Dim dt = dw.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ABO_INTERNET_ServiceActif", _
                                     New SqlParameter("@CodeService", codeService), _
                                     New SqlParameter("@DtActif", dtActif))
            If dt Is Nothing Then
                abos = Nothing
            Else
                abos.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(abos, dw, handler)

            Return abos

        End Function

        Private Shared Function InternalLoadPack(ByVal codePack As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim abos As AboNotifElecCollection

            abos = NewInstance()
            ConnectDataProcessingEvents(abos, dw, handler)

            Dim dt = dw.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ABO_INTERNET_Pack", _
                                     New SqlParameter("@CodePack", codePack))
            If dt Is Nothing Then
                abos = Nothing
            Else
                abos.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(abos, dw, handler)

            Return abos

        End Function
        ''' <summary>
        ''' Dated pack load with the same default-date guard and the PackActif procedure.
        ''' </summary>
        Private Shared Function InternalLoadPack(ByVal codePack As String, ByVal dtActif As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As AboNotifElecCollection

            If dtActif = Nothing Then Throw New ArgumentNullException("dtActif")

            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim abos As AboNotifElecCollection

            abos = NewInstance()
            ConnectDataProcessingEvents(abos, dw, handler)

            Dim dt = dw.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ABO_INTERNET_PackActif", _
                                     New SqlParameter("@CodePack", codePack), _
                                     New SqlParameter("@DtActif", dtActif))
            If dt Is Nothing Then
                abos = Nothing
            Else
                abos.Fill(True, dt)
            End If

            DisconnectDataProcessingEvents(abos, dw, handler)

            Return abos

        End Function

#End Region


    End Class

End Namespace
