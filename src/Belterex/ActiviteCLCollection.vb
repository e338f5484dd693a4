Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports Lordaren.Core.Data
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Objets
Imports GallaTor.Data.SqlServer
Imports GallaTor.Extensions

Namespace Belterex
    ''' <summary>
    ''' Typed collection of activities. It is filled by the Load overloads, which all query by the
    ''' agent number of a sector.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class ActiviteCLCollection
        Inherits BaseDataEntityCollection(Of ActiviteCL)


#Region "Constructeurs"

        ''' <summary>
        ''' Private, so collections are created only through NewInstance.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deserialization constructor. The serialization runtime finds and calls it through
        ''' reflection, so being Private does not stop it from being used.
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            ' All restored state comes from the base class, because this type declares no fields
            ' of its own.
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Serialization"

        ''' <summary>
        ''' The attribute stays on the override. The body only forwards, so the base class decides
        ''' what is written.
        ''' </summary>
        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Both this method and the deserialization constructor defer wholly to the base, so a
            ' field added to this class would have to be written here and read back there.
            MyBase.GetObjectData(info, context)
        End Sub

#End Region


#Region "Chargement"

        ''' <summary>
        ''' Shadows the base factory so callers get the typed collection.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As ActiviteCLCollection

            ' No database access happens here. The collection stays empty until
            ' InitializeCollection or Fill gives it items.
            Return New ActiviteCLCollection()

        End Function


        ''' <summary>
        ''' Wraps an existing sequence of activities, for example a filtered subset of a loaded
        ''' collection, without going to the database.
        ''' </summary>
        Public Shared Shadows Function NewInstance(ByVal queryResult As System.Collections.Generic.IEnumerable(Of ActiviteCL)) As ActiviteCLCollection

            ' Goes through the parameterless factory, so the private constructor stays the one
            ' construction path.
            Dim ret As ActiviteCLCollection = NewInstance()

            ' The sequence goes to the base class as given. Unlike the Load overloads, no query
            ' runs and no processing events are connected.
            ret.InitializeCollection(queryResult)

            Return ret

        End Function

        ''' <summary>
        ''' Loads every activity of the sector's agent number, with no date or type filter.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur) As ActiviteCLCollection

            ' The sector is checked before any worker is created, so a Nothing sector fails
            ' without a database call. Every overload uses only its NumeroControleur.
            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            ' Passes no progress handler.
            Return InternalLoad(sect.NumeroControleur, Nothing)

        End Function

        ''' <summary>
        ''' Runs the same query as the overload above. The handler is connected to the events of the
        ''' worker and the collection, and is also passed to GetDataTable.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                             ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            ' NumeroControleur becomes the @Controleur parameter of
            ' belterex.sp_getcol_CL_ACTIVITE_Controleur.
            Return InternalLoad(sect.NumeroControleur, handler)

        End Function

        ''' <summary>
        ''' Period overload, routed to the ControleurPeriode procedure. Every date overload checks
        ''' the sector, then dtDebut, then dtFin, so when several arguments are bad, the first in
        ''' that order is the one reported.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal dtDebut As DateOnly,
                                              ByVal dtFin As DateOnly) As ActiviteCLCollection

            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            ' A DateOnly cannot be null, so the default value is what is rejected here. The
            ' exception type is ArgumentNullException, not ArgumentOutOfRangeException. The order
            ' of the two dates is not checked.
            If (dtDebut = Nothing) Then
                ' For example, Load(sect, New DateOnly(), endDate) throws here with the parameter
                ' name dtDebut, and the end date is never looked at.
                Throw New ArgumentNullException(NameOf(dtDebut))
            End If

            If (dtFin = Nothing) Then
                ' Reached only when dtDebut has passed its check.
                Throw New ArgumentNullException(NameOf(dtFin))
            End If

            ' Both bounds go on unchanged. A period whose end comes before its start still reaches
            ' the procedure, and the procedure decides what comes back.
            Return InternalLoad(sect.NumeroControleur, dtDebut, dtFin, Nothing)


        End Function

        ''' <summary>
        ''' Same checks in the same order as the period overload above, with a handler added for the
        ''' processing events of the load.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal dtDebut As DateOnly,
                                              ByVal dtFin As DateOnly,
                                              ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            If (dtDebut = Nothing) Then
                Throw New ArgumentNullException(NameOf(dtDebut))
            End If

            If (dtFin = Nothing) Then
                Throw New ArgumentNullException(NameOf(dtFin))
            End If

            ' The handler may be Nothing. It is forwarded as given to both the event connection
            ' and the query call.
            Return InternalLoad(sect.NumeroControleur, dtDebut, dtFin, handler)

        End Function


        ''' <summary>
        ''' The activity type is passed to the stored procedure as given; it is not validated here.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal dtDebut As DateOnly,
                                              ByVal dtFin As DateOnly,
                                              ByVal typeActivite As String) As ActiviteCLCollection

            ' The sector and both dates are checked exactly as in the period overloads.
            ' typeActivite is not checked at all, so Nothing or an empty string is forwarded as
            ' is.
            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            If (dtDebut = Nothing) Then
                Throw New ArgumentNullException(NameOf(dtDebut))
            End If

            If (dtFin = Nothing) Then
                Throw New ArgumentNullException(NameOf(dtFin))
            End If

            ' Routes to the ControleurPeriodeType procedure, adding @Type to the three period
            ' parameters. No handler is attached.
            Return InternalLoad(sect.NumeroControleur, dtDebut, dtFin, typeActivite, Nothing)


        End Function

        ''' <summary>
        ''' Period-and-type overload with a handler, using the same three checks in the same order.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal dtDebut As DateOnly,
                                              ByVal dtFin As DateOnly,
                                              ByVal typeActivite As String,
                                              ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            If (dtDebut = Nothing) Then
                Throw New ArgumentNullException(NameOf(dtDebut))
            End If

            If (dtFin = Nothing) Then
                Throw New ArgumentNullException(NameOf(dtFin))
            End If

            ' The handler comes after the type here, matching the parameter order of the matching
            ' InternalLoad.
            Return InternalLoad(sect.NumeroControleur, dtDebut, dtFin, typeActivite, handler)

        End Function


        ''' <summary>
        ''' The year-month text is passed as given. Its format is not checked here, so a malformed
        ''' value reaches the stored procedure unchanged.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal anneeMois As String) As ActiviteCLCollection

            ' Unlike the date overloads, only the sector is checked. anneeMois may be Nothing or
            ' empty and still reaches the ControleurAnneeMois procedure.
            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            Return InternalLoad(sect.NumeroControleur, anneeMois, Nothing)

        End Function


        ''' <summary>
        ''' Year-month overload with a handler. As above, only the sector is validated.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal anneeMois As String,
                                              ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            ' The year-month text and the handler are forwarded unchanged.
            Return InternalLoad(sect.NumeroControleur, anneeMois, handler)

        End Function

        ''' <summary>
        ''' Neither string is checked. Both are String, so swapping the year-month and the type at a
        ''' call site still compiles and simply sends the values to the wrong procedure parameters.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal anneeMois As String,
                                              ByVal typeActivite As String) As ActiviteCLCollection

            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            ' Nothing is passed as the handler, so no caller handler is connected for this load.
            Return InternalLoad(sect.NumeroControleur, anneeMois, typeActivite, Nothing)

        End Function


        ''' <summary>
        ''' Year-month-and-type overload with a handler. It is the last of the public Load entry
        ''' points.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal sect As Secteur,
                                              ByVal anneeMois As String,
                                              ByVal typeActivite As String,
                                              ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ' Only the sector is validated before the year-month-and-type query runs.
            ArgumentNullException.ThrowIfNull(sect, NameOf(sect))

            Return InternalLoad(sect.NumeroControleur, anneeMois, typeActivite, handler)

        End Function


        ''' <summary>
        ''' All five InternalLoad overloads follow the same steps: create a worker and an empty
        ''' collection, connect their processing events to the handler, run one stored procedure,
        ''' fill, then disconnect.
        ''' </summary>
        Private Shared Function InternalLoad(ByVal numeroControleur As String,
                                             ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ' Each call makes its own worker and its own collection. The class has no fields, so
            ' nothing from one load is kept for the next.
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            ' The collection is created before the query so that its events can be connected along
            ' with the worker's.
            Dim retour As ActiviteCLCollection = NewInstance()
            ' Connected before the query so the handler receives the worker's events while the
            ' table is read.
            ConnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                        CType(worker, IDataProcessingBasicEvent),
                                        handler)
            ' The CType cast throws InvalidCastException at run time if the worker is not a
            ' SqlServerWorker. The handler is passed here as well as to the event connection.
            Dim dt As DataTable = CType(worker, SqlServerWorker).GetDataTable(handler,
                                                              CommandType.StoredProcedure,
                                                              "belterex.sp_getcol_CL_ACTIVITE_Controleur",
                                                              New Microsoft.Data.SqlClient.SqlParameter("@Controleur", numeroControleur))

            ' A Nothing table makes the method return Nothing rather than an empty collection, so
            ' callers of every Load overload must test for Nothing.
            If (dt Is Nothing) Then
                retour = Nothing
            Else
                ' Fill gets the whole table. The True flag is the same in every InternalLoad
                ' overload, so all five loads fill the same way.
                retour.Fill(True, dt)
            End If

            ' Disconnects what was connected above so the handler does not stay attached to the
            ' worker or the collection.
            DisconnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                           CType(worker, IDataProcessingBasicEvent),
                                           handler)

            ' This is either the filled collection or Nothing. An empty table is not Nothing, so
            ' it still goes through Fill.
            Return retour

        End Function


        Private Shared Function InternalLoad(ByVal numeroControleur As String,
                                             ByVal dtDebut As DateOnly, ByVal dtFin As DateOnly,
                                             ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ' Creates the worker and collection the same way as the agent-only load. Only the
            ' query differs.
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim retour As ActiviteCLCollection = NewInstance()
            ' Connected before the query for the same reason as in the agent-only load.
            ConnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                        CType(worker, IDataProcessingBasicEvent),
                                        handler)
            ' The period bounds go to the procedure as DateOnly parameters; this code does not
            ' decide whether they are inclusive.
            Dim dt As DataTable = CType(worker, SqlServerWorker).GetDataTable(handler,
                                                              CommandType.StoredProcedure,
                                                              "belterex.sp_getcol_CL_ACTIVITE_ControleurPeriode",
                                                              New Microsoft.Data.SqlClient.SqlParameter("@Controleur", numeroControleur),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@DtDebut", dtDebut),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@DtFin", dtFin))

            ' The same rule as above applies: with no table the result is Nothing, not an empty
            ' collection.
            If (dt Is Nothing) Then
                retour = Nothing
            Else
                ' Filled with the same flag as the other loads.
                retour.Fill(True, dt)
            End If

            ' Disconnection runs after the result has been decided, on both branches of the test.
            DisconnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                           CType(worker, IDataProcessingBasicEvent),
                                           handler)

            ' The period load returns the same way as the other overloads.
            Return retour

        End Function


        Private Shared Function InternalLoad(ByVal numeroControleur As String,
                                             ByVal dtDebut As DateOnly, ByVal dtFin As DateOnly,
                                             ByVal typeActivite As String,
                                             ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ' Same steps as the period load. Only the procedure name and the extra @Type parameter
            ' differ.
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim retour As ActiviteCLCollection = NewInstance()
            ' The handler is connected before GetDataTable, so it sees events raised while the
            ' table is read.
            ConnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                        CType(worker, IDataProcessingBasicEvent),
                                        handler)
            ' Same as the period query with an added @Type filter.
            Dim dt As DataTable = CType(worker, SqlServerWorker).GetDataTable(handler,
                                                              CommandType.StoredProcedure,
                                                              "belterex.sp_getcol_CL_ACTIVITE_ControleurPeriodeType",
                                                              New Microsoft.Data.SqlClient.SqlParameter("@Controleur", numeroControleur),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@DtDebut", dtDebut),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@DtFin", dtFin),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@Type", typeActivite))

            ' No table gives a Nothing result, which every caller of the period-and-type Load
            ' overloads must handle.
            If (dt Is Nothing) Then
                retour = Nothing
            Else
                retour.Fill(True, dt)
            End If

            ' Undoes the connection made above.
            DisconnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                           CType(worker, IDataProcessingBasicEvent),
                                           handler)

            Return retour

        End Function


        Private Shared Function InternalLoad(ByVal numeroControleur As String,
                                             ByVal anneeMois As String,
                                             ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ' Same steps with the year-month text in place of the two dates, and no type filter.
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim retour As ActiviteCLCollection = NewInstance()
            ' Connected first so the handler receives the events raised during the year-month
            ' query.
            ConnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                        CType(worker, IDataProcessingBasicEvent),
                                        handler)
            ' Filters by the agent number and the year-month text, which is compared by the
            ' procedure.
            Dim dt As DataTable = CType(worker, SqlServerWorker).GetDataTable(handler,
                                                              CommandType.StoredProcedure,
                                                              "belterex.sp_getcol_CL_ACTIVITE_ControleurAnneeMois",
                                                              New Microsoft.Data.SqlClient.SqlParameter("@Controleur", numeroControleur),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@AnneeMois", anneeMois))

            ' The year-month load follows the same Nothing rule as the other four.
            If (dt Is Nothing) Then
                retour = Nothing
            Else
                retour.Fill(True, dt)
            End If

            ' Disconnects after filling, in the same order as every other InternalLoad.
            DisconnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                           CType(worker, IDataProcessingBasicEvent),
                                           handler)

            Return retour

        End Function


        Private Shared Function InternalLoad(ByVal numeroControleur As String,
                                             ByVal anneeMois As String,
                                             ByVal typeActivite As String,
                                             ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ActiviteCLCollection

            ' Last of the five loads. It pairs the year-month text with the type, mirroring the
            ' period-and-type load.
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim retour As ActiviteCLCollection = NewInstance()
            ' The handler is connected before the query, as in every load.
            ConnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                        CType(worker, IDataProcessingBasicEvent),
                                        handler)
            ' Same as the year-month query with an added @Type filter.
            Dim dt As DataTable = CType(worker, SqlServerWorker).GetDataTable(handler,
                                                              CommandType.StoredProcedure,
                                                              "belterex.sp_getcol_CL_ACTIVITE_ControleurAnneeMoisType",
                                                              New Microsoft.Data.SqlClient.SqlParameter("@Controleur", numeroControleur),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@AnneeMois", anneeMois),
                                                              New Microsoft.Data.SqlClient.SqlParameter("@Type", typeActivite))

            ' The Nothing check and the Fill flag are identical to the other overloads.
            If (dt Is Nothing) Then
                retour = Nothing
            Else
                retour.Fill(True, dt)
            End If

            ' Disconnects the same three arguments that were connected, so the handler is detached
            ' from both the worker and the collection.
            DisconnectDataProcessingEvents(CType(retour, IDataProcessingBasicEvent),
                                           CType(worker, IDataProcessingBasicEvent),
                                           handler)

            Return retour

        End Function

#End Region

    End Class
End Namespace
