' Loads and counts the birth loops of a herd (Cheptel). Each public Load overload checks its
' argument and hands a herd identifier to one of two private loaders: LoadDispo filters on
' availability and use flags, and LoadDt filters on an attribution date range. Both loaders take a
' fresh data worker, wire the optional progress handler to the new collection and worker, run a
' stored procedure, fill the collection from the returned table, then unwire the handler before
' returning. Instances come only from the NewInstance factories because both constructors are
' private.
Imports System.Linq
Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Legacy.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.Extensions
Imports GallaTor.TimeDateHelpers
Imports GallaTor.Exceptions
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient
Imports Lordaren.Extensions

Namespace Belterex
    ''' <summary>
    ''' Collection des boucles de naissance bovines.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class BoucleNaissBovinCollection
        Inherits BaseDataEntityCollection(Of BoucleNaissBovin)

        ''' <summary>
        ''' Constructeur de la classe.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#Region " Dé/Sérialisation "
        ''' <summary>
        ''' Constructeur de sérialisation. Ce constructeur est appelé pendant la désérialisation, reconstitue l'objet à partir des données du stream.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation.</param>
        ''' <remarks>Méthode implémentée dans la classe Class amenée à être dé/sérialisée</remarks>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Méthode utilisée pendant la sérialisation (de binary ou Soap) pour itérer la sérialisation.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation</param>
        ''' <remarks>Méthode implémentée dans la classe de base afin de permettre une surcharge lors de l'héritage.</remarks>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' Propagation à la classe de base
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

#Region " Propriétés "
        ''' <summary>
        ''' Counts loaded loops whose DateAttribution falls on or before the same calendar day two
        ''' years back from today, so the test is inclusive: a loop attributed exactly two years ago
        ''' today is counted, and one attributed a day later is not. Only items already in memory
        ''' are examined and no query is run, so an empty collection gives 0.
        ''' </summary>
        Public ReadOnly Property NombreBouclesPlus2Ans As Integer
            Get
                ' Today is read once, so every item is compared against the same reference day.
                ' When today is 29 February, AddYears(-2) lands on 28 February.
                Dim dtBaseBoucleNaiss As DateOnly = DateOnlyHelper.Now()
                Return Items.Where(Function(bouc) bouc.DateAttribution <= dtBaseBoucleNaiss.AddYears(-2)).Count
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Shadows the base factory so callers get the concrete collection type; it is the only way
        ''' to build an empty instance because the constructor is private.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As BoucleNaissBovinCollection
            Return New BoucleNaissBovinCollection()
        End Function

        ''' <summary>
        ''' Builds a collection from an already computed sequence, such as a LINQ filter over
        ''' another collection, without touching the database.
        ''' </summary>
        Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of BoucleNaissBovin)) As BoucleNaissBovinCollection
            Dim col As BoucleNaissBovinCollection = BoucleNaissBovinCollection.NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#Region " Chargement par Cheptel/Disponible/Utilisé "
        ''' <summary>
        ''' Only the NumeroCheptel of the herd reaches the query. Passing Nothing as the handler
        ''' means no progress events are wired.
        ''' </summary>
        Public Shared Function Load(chept As Cheptel, bDisponible As Boolean, bUtilise As Boolean) As BoucleNaissBovinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadDispo(chept.NumeroCheptel, bDisponible, bUtilise, Nothing)
        End Function

        ''' <summary>
        ''' The handler goes both to the event wiring and to GetDataTable.
        ''' </summary>
        Public Shared Function Load(chept As Cheptel, bDisponible As Boolean, bUtilise As Boolean, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleNaissBovinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadDispo(chept.NumeroCheptel, bDisponible, bUtilise, handler)
        End Function

        ''' <summary>
        ''' These overloads take the identifier directly; a null identifier throws before any
        ''' database work.
        ''' </summary>
        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, bDisponible As Boolean, bUtilise As Boolean) As BoucleNaissBovinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadDispo(numeroCheptel, bDisponible, bUtilise, Nothing)
        End Function

        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, bDisponible As Boolean, bUtilise As Boolean, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleNaissBovinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadDispo(numeroCheptel, bDisponible, bUtilise, handler)
        End Function

        Private Shared Function LoadDispo(numeroCheptel As IdentifiantCheptel, bDisponible As Boolean, bUtilise As Boolean, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleNaissBovinCollection
            Dim dWork As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim col As BoucleNaissBovinCollection = BoucleNaissBovinCollection.NewInstance()
            ' The wiring is done before the query so that events raised while GetDataTable runs
            ' can reach the handler; the matching Disconnect call below undoes it.
            BaseDataEntityCollection(Of BoucleNaissBovin).ConnectDataProcessingEvents(col, dWork, handler)
            ' The worker is cast to SqlServerWorker to reach the GetDataTable overload that
            ' accepts the handler. CType throws InvalidCastException if the factory returns
            ' another kind of worker.
            Dim dTable As DataTable = CType(dWork, GallaTor.Data.SqlServer.SqlServerWorker).GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_SKB_Naiss",
                                                                                                           New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                                                                           New SqlParameter("@Disponible", bDisponible),
                                                                                                           New SqlParameter("@Utilise", bUtilise))
            ' A missing table makes the method return Nothing rather than an empty collection, so
            ' callers must test for both cases.
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If
            ' Undoes the wiring with the same worker and handler that were used before the query.
            BaseDataEntityCollection(Of BoucleNaissBovin).DisconnectDataProcessingEvents(col, dWork, handler)
            Return col
        End Function
#End Region

#Region " Chargement par Cheptel/Date d'attribution "
        ''' <summary>
        ''' The dates are nullable here; leaving either one Nothing lets LoadDt replace it with
        ''' today.
        ''' </summary>
        Public Shared Function Load(chept As Cheptel, dtMinAttribution As DateOnly?, dtMaxAttribution As DateOnly?) As BoucleNaissBovinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadDt(chept.NumeroCheptel, dtMinAttribution, dtMaxAttribution, Nothing)
        End Function

        Public Shared Function Load(chept As Cheptel, dtMinAttribution As DateOnly?, dtMaxAttribution As DateOnly?, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleNaissBovinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadDt(chept.NumeroCheptel, dtMinAttribution, dtMaxAttribution, handler)
        End Function

        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, dtMinAttribution As DateOnly?, dtMaxAttribution As DateOnly?) As BoucleNaissBovinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadDt(numeroCheptel, dtMinAttribution, dtMaxAttribution, Nothing)
        End Function

        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, dtMinAttribution As DateOnly?, dtMaxAttribution As DateOnly?, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleNaissBovinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadDt(numeroCheptel, dtMinAttribution, dtMaxAttribution, handler)
        End Function

        ''' <summary>
        ''' This is the shared loader for the attribution-date query.
        ''' </summary>
        Private Shared Function LoadDt(numeroCheptel As IdentifiantCheptel, dtMinAttribution As DateOnly?, dtMaxAttribution As DateOnly?, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleNaissBovinCollection
            ' Missing bounds default to today, which is read once. With both bounds Nothing, the
            ' range is today to today. With only the minimum set to a day one year back, the range
            ' runs from that day to today. With only the maximum set to a past day, the minimum is
            ' still today, and that pair is sent as it is.
            Dim dtNow As DateOnly = DateOnlyHelper.Now()
            Dim dtMax As DateOnly = dtMaxAttribution.GetValueOrDefault(dtNow)
            Dim dtMin As DateOnly = dtMinAttribution.GetValueOrDefault(dtNow)
            Dim dWork As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim col As BoucleNaissBovinCollection = BoucleNaissBovinCollection.NewInstance()
            BaseDataEntityCollection(Of BoucleNaissBovin).ConnectDataProcessingEvents(col, dWork, handler)
            ' Uses the same Numero-only herd key as LoadDispo, under the parameter name
            ' @NumCheptel.
            Dim dTable As DataTable = CType(dWork, GallaTor.Data.SqlServer.SqlServerWorker).GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_SKB_CheptelDt",
                                                                                                           New SqlParameter("@NumCheptel", numeroCheptel.Numero),
                                                                                                           New SqlParameter("@MinDtAttribution", dtMin),
                                                                                                           New SqlParameter("@MaxDtAttribution", dtMax))
            ' A missing table is handled the same way as in LoadDispo: the method returns Nothing
            ' instead of an empty collection.
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If
            BaseDataEntityCollection(Of BoucleNaissBovin).DisconnectDataProcessingEvents(col, dWork, handler)
            Return col
        End Function
#End Region

    End Class
End Namespace
