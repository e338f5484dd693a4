' Builds collections of PeriodeConduiteCheptel entities from stored procedure results, either for
' one Cheptel (given as an object or as an IdentifiantCheptel) or for one Detenteur. Each public
' Load overload does at most a null check and then forwards to one of two private InternalLoad
' functions, passing Nothing when the caller gives no handler. InternalLoad creates a data worker
' and connects the data-processing events. It then runs a stored procedure, fills the collection
' from the returned DataTable and disconnects the events. When the worker returns no table, the
' result is Nothing rather than an empty collection, so callers must test for Nothing.
Imports Lordaren.Data
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports Lordaren.Core.Data
Imports GallaTor.Objets.Core
Imports System.Security
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient

Namespace Belterex

''' <summary>
''' Sealed, and both constructors are private, so instances come only from NewInstance, the Load
''' functions or deserialization.
''' </summary>
<Serializable()> _
Public NotInheritable Class PeriodeConduiteCheptelCollection
    Inherits BaseDataEntityCollection(Of PeriodeConduiteCheptel)

#Region " Constructeurs "

#Region " D�s�rialisation "

    <SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' The deserialization constructor can stay private because the serialization runtime reaches
    ''' it by reflection.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

    Private Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Factory methods "

    Public Shared Function NewInstance() As PeriodeConduiteCheptelCollection
        Return New PeriodeConduiteCheptelCollection
    End Function

    ''' <summary>
    ''' Starts from a fresh empty instance and hands the sequence to the base InitializeCollection,
    ''' so the result is a new collection object and not the sequence itself.
    ''' </summary>
    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of PeriodeConduiteCheptel)) As PeriodeConduiteCheptelCollection
        Dim newColl = NewInstance()
        newColl.InitializeCollection(queryResult)
        Return newColl
    End Function

#End Region

#Region " Shared Loader functions "

    ''' <summary>
    ''' Only the Cheptel object is checked for Nothing; its NumeroCheptel is passed on as it is.
    ''' </summary>
    Public Shared Function Load(ByVal chept As Cheptel) As PeriodeConduiteCheptelCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function

    Public Shared Function Load(ByVal chept As Cheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        Return InternalLoad(chept.NumeroCheptel, handler)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As PeriodeConduiteCheptelCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, Nothing)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, handler)
    End Function

    ''' <summary>
    ''' There is no check here: a Nothing Detenteur reaches InternalLoad, which throws
    ''' ArgumentNullException with the name det.
    ''' </summary>
    Public Shared Function Load(ByVal det As Detenteur) As PeriodeConduiteCheptelCollection
        Return InternalLoad(det, Nothing)
    End Function

    Public Shared Function Load(ByVal det As Detenteur, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelCollection
        Return InternalLoad(det, handler)
    End Function

#End Region

#Region " Private Loader functions "

    Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelCollection
        Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim periods As PeriodeConduiteCheptelCollection = NewInstance()

        ConnectDataProcessingEvents(periods, worker, handler)
        Dim dt As DataTable = worker.GetDataTable(handler,
                                                  CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_CONDUITE_CHEPTEL_Cheptel",
                                                  {
                                                    New SqlParameter("@PaysCheptel", numeroCheptel.CodePays),
                                                    New SqlParameter("@NumCheptel", numeroCheptel.Numero)})

        ' Only a Nothing table makes the load return Nothing; any table that comes back, even one
        ' with no rows, goes through Fill.
        If dt Is Nothing Then
            periods = Nothing
        Else
            periods.Fill(True, dt)
        End If
        DisconnectDataProcessingEvents(periods, worker, handler)

        Return periods
    End Function

    ''' <summary>
    ''' Follows the same sequence as the identifier overload, but keys on the Detenteur's
    ''' PaysDetenteur and NumeroDetenteur through a different procedure. The null check here is the
    ''' only one on the Detenteur path.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal det As Detenteur, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelCollection
        ArgumentNullException.ThrowIfNull(det, NameOf(det))

        Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim periods As PeriodeConduiteCheptelCollection = NewInstance()

        ConnectDataProcessingEvents(periods, worker, handler)
        Dim dt As DataTable = worker.GetDataTable(handler,
                                                  CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_CONDUITE_CHEPTEL_Detenteur",
                                                  {
                                                    New SqlParameter("@PaysDetenteur", det.PaysDetenteur),
                                                    New SqlParameter("@NumDetenteur", det.NumeroDetenteur)})

        If dt Is Nothing Then
            periods = Nothing
        Else
            periods.Fill(True, dt)
        End If
        DisconnectDataProcessingEvents(periods, worker, handler)

        Return periods
    End Function

#End Region

End Class

End Namespace
