' Builds collections of PeriodeConduiteCheptelVosgienne entities, empty, from an existing
' sequence, or from one of two stored procedures. It loads either by a CheptelVosgienne or
' IdentifiantCheptel, or by a DetenteurVosgienne. The public Load overloads only validate and
' forward to a private InternalLoad. InternalLoad creates a worker and attaches the optional
' handler's events. It reads a DataTable, fills the collection, detaches the events and returns
' the result. A missing table gives a Nothing result, not an empty collection.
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
''' Sealed, and both constructors are private, so callers go through NewInstance or Load.
''' </summary>
<Serializable()> _
Public NotInheritable Class PeriodeConduiteCheptelVosgienneCollection
    Inherits BaseDataEntityCollection(Of PeriodeConduiteCheptelVosgienne)

#Region " Constructeurs "

#Region " D�s�rialisation "

    <SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' Private deserialization constructor, reached by the serialization runtime through
    ''' reflection.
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

    Public Shared Function NewInstance() As PeriodeConduiteCheptelVosgienneCollection
        Return New PeriodeConduiteCheptelVosgienneCollection
    End Function

    ''' <summary>
    ''' Wraps the given sequence by passing it to the base InitializeCollection on a newly created
    ''' empty collection.
    ''' </summary>
    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of PeriodeConduiteCheptelVosgienne)) As PeriodeConduiteCheptelVosgienneCollection
        Dim newColl = NewInstance()
        newColl.InitializeCollection(queryResult)
        Return newColl
    End Function

#End Region

#Region " Shared Loader functions "

    ''' <summary>
    ''' The CheptelVosgienne is checked for Nothing, but its NumeroCheptel is forwarded without a
    ''' check of its own.
    ''' </summary>
    Public Shared Function Load(ByVal chept As CheptelVosgienne) As PeriodeConduiteCheptelVosgienneCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function

    Public Shared Function Load(ByVal chept As CheptelVosgienne, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelVosgienneCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        Return InternalLoad(chept.NumeroCheptel, handler)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As PeriodeConduiteCheptelVosgienneCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, Nothing)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelVosgienneCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, handler)
    End Function

    ''' <summary>
    ''' No null check here; InternalLoad throws ArgumentNullException with the name det when the
    ''' DetenteurVosgienne is Nothing.
    ''' </summary>
    Public Shared Function Load(ByVal det As DetenteurVosgienne) As PeriodeConduiteCheptelVosgienneCollection
        Return InternalLoad(det, Nothing)
    End Function

    Public Shared Function Load(ByVal det As DetenteurVosgienne, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelVosgienneCollection
        Return InternalLoad(det, handler)
    End Function

#End Region

#Region " Private Loader functions "

    Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelVosgienneCollection
        Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim periods As PeriodeConduiteCheptelVosgienneCollection = NewInstance()

        ConnectDataProcessingEvents(periods, worker, handler)
        Dim dt As DataTable = worker.GetDataTable(handler,
                                                  CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_V_RVG_ConduiteCheptel_Cheptel",
                                                  {
                                                    New SqlParameter("@PaysCheptel", numeroCheptel.CodePays),
                                                    New SqlParameter("@NumCheptel", numeroCheptel.Numero)})

        ' A Nothing table turns the result into Nothing; a returned table, even without rows, is
        ' passed to Fill.
        If dt Is Nothing Then
            periods = Nothing
        Else
            periods.Fill(True, dt)
        End If
        ' Disconnect mirrors the earlier Connect with the same three arguments, including in the
        ' case where periods has just been set to Nothing.
        DisconnectDataProcessingEvents(periods, worker, handler)

        Return periods
    End Function

    ''' <summary>
    ''' Uses the same steps as the cheptel variant, but with the holder's PaysDetenteur and
    ''' NumeroDetenteur and the detenteur-keyed V_RVG procedure. This is the only null check on the
    ''' DetenteurVosgienne path.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal det As DetenteurVosgienne, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeConduiteCheptelVosgienneCollection
        ArgumentNullException.ThrowIfNull(det, NameOf(det))

        Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim periods As PeriodeConduiteCheptelVosgienneCollection = NewInstance()

        ConnectDataProcessingEvents(periods, worker, handler)
        Dim dt As DataTable = worker.GetDataTable(handler,
                                                  CommandType.StoredProcedure,
                                                  "belterex.sp_getcol_V_RVG_ConduiteCheptel_Detenteur",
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
