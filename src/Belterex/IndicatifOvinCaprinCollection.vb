' Loads the sheep and goat marking codes of one herd through the stored procedure
' belterex.sp_getcol_INDICATIF_OC and wraps the returned rows in a collection. The four public
' Load overloads take either a Cheptel or its IdentifiantCheptel, reject Nothing, and all pass
' through InternalLoad with an optional progress handler. InternalLoad creates a data worker and
' an empty collection, wires the handler's events between them, and sends the herd's country code
' and number as the two procedure parameters. It then fills the collection from the returned table
' and unwires the events before returning.
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports Lordaren.Core.Data
Imports GallaTor.Objets.Core
Imports System.Security
Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex

''' <summary>
''' The sheep/goat marking codes a herd has held, current and past. It is loaded by herd only.
''' </summary>
<Serializable()> _
Public NotInheritable Class IndicatifOvinCaprinCollection
    Inherits BaseDataEntityCollection(Of IndicatifOvinCaprin)

#Region " Constructeurs "

#Region " D�s�rialisation "

    <SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' This constructor is private because only the serialisation runtime calls it. It pairs with
    ''' GetObjectData above, which adds nothing to the base class data.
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

    Public Shared Function NewInstance() As IndicatifOvinCaprinCollection
        Return New IndicatifOvinCaprinCollection
    End Function

    ''' <summary>
    ''' Wraps entities the caller already holds, for example the result of a query over another
    ''' collection. Load is the path that reads the database.
    ''' </summary>
    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of IndicatifOvinCaprin)) As IndicatifOvinCaprinCollection
        Dim newColl = NewInstance()
        newColl.InitializeCollection(queryResult)
        Return newColl
    End Function

#End Region

#Region " Shared Loader functions "

    Public Shared Function Load(ByVal chept As Cheptel) As IndicatifOvinCaprinCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        ' Only the herd's NumeroCheptel reaches the query, split into country code and number in
        ' InternalLoad.
        Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function

    Public Shared Function Load(ByVal chept As Cheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As IndicatifOvinCaprinCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        Return InternalLoad(chept.NumeroCheptel, handler)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As IndicatifOvinCaprinCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, Nothing)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As IndicatifOvinCaprinCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, handler)
    End Function

#End Region

#Region " Private Loader functions "

    Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As IndicatifOvinCaprinCollection
        Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim indicatifs As IndicatifOvinCaprinCollection = NewInstance()

        ' The same handler is passed to the event wiring here and to GetDataTable below. Events
        ' are disconnected only after the fill.
        ConnectDataProcessingEvents(indicatifs, worker, handler)
        ' Same parameter names as belterex.sp_getcol_PRD and the other herd lists of this schema.
        Dim dt As DataTable = worker.GetDataTable(handler,
                                                  CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_INDICATIF_OC",
                                                  {
                                                    New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                    New SqlParameter("@Cheptel", numeroCheptel.Numero)})

        ' When no table comes back, the result is Nothing rather than an empty collection, so
        ' callers of every Load overload must test it before use.
        If dt Is Nothing Then
            indicatifs = Nothing
        Else
            indicatifs.Fill(True, dt)
        End If
        DisconnectDataProcessingEvents(indicatifs, worker, handler)

        Return indicatifs
    End Function

#End Region

End Class

End Namespace
