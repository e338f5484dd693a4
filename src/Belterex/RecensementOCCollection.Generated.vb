' Loads every sheep and goat census record of one herd into a typed collection through
' belterex.sp_getcol_V_RECENSEMENT_OC. The public Load overloads take a Cheptel or an
' IdentifiantCheptel, optionally with a progress handler. Each checks its argument for null and
' passes the herd identifier to InternalLoad. InternalLoad wires the events, queries with the
' country code and number, fills the collection and unwires the events. Single records for one
' year are loaded by RecensementOC itself.
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets
Imports Microsoft.Data.SqlClient

Namespace Belterex
  <Serializable()>
  Partial Public NotInheritable Class RecensementOCCollection
    Inherits BaseDataEntityCollection(Of RecensementOC)

#Region " Constructeurs "

    ''' <summary>
    ''' Both constructors are private, so NewInstance and Load are the only ways to obtain a
    ''' collection.
    ''' </summary>
    Private Sub New()
    End Sub 'New

    Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub 'New

#End Region 'Constructeurs

#Region " Serialization "

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

#End Region 'Serialization

#Region " Shared Factories "

    Public Shared Overloads Function NewInstance() As RecensementOCCollection
      Return New RecensementOCCollection
    End Function 'NewInstance

    ''' <summary>
    ''' Wraps an existing sequence of RecensementOC, such as a query result, in a new collection
    ''' through InitializeCollection.
    ''' </summary>
    Public Shared Overloads Function NewInstance(ByVal queryResult As Collections.Generic.IEnumerable(Of RecensementOC)) As RecensementOCCollection
      Dim col As RecensementOCCollection = NewInstance()
      col.InitializeCollection(queryResult)
      Return col
    End Function 'NewInstance

#End Region 'Shared Factories

#Region " Data Access "

#Region " Public Load "

    Public Overloads Shared Function Load(ByVal chept As Cheptel) As RecensementOCCollection
      ' Only the Cheptel is checked; its NumeroCheptel goes unchanged to InternalLoad.
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal chept As Cheptel,
                                          ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RecensementOCCollection
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      Return InternalLoad(chept.NumeroCheptel, handler)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As RecensementOCCollection
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
      Return InternalLoad(numeroCheptel, Nothing)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel,
                                          ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RecensementOCCollection
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
      Return InternalLoad(numeroCheptel, handler)
    End Function 'Load

#End Region 'Public Load

#Region " Private  "

    ''' <summary>
    ''' Returns Nothing, not an empty collection, when belterex.sp_getcol_V_RECENSEMENT_OC yields no
    ''' table. Callers must test for it.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel,
                                         ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RecensementOCCollection
      ' A new worker and collection are made on each call, so separate loads share no state.
      Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance()
      Dim col As RecensementOCCollection = NewInstance()
      ' Events are connected before the query and disconnected after Fill, so both steps run
      ' inside the wiring; the handler also goes to GetDataTable directly.
      ConnectDataProcessingEvents(col, worker, handler)
      ' The herd identifier is split into @CpCheptel and @Cheptel; no year is sent, so every year
      ' the procedure returns for the herd is loaded.
      Dim dt As DataTable = worker.GetDataTable(handler,
                                                CommandType.StoredProcedure, "belterex.sp_getcol_V_RECENSEMENT_OC",
                                                New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                New SqlParameter("@Cheptel", numeroCheptel.Numero))
      If dt Is Nothing Then
        col = Nothing
      Else
        ' The whole table goes to Fill with True, as in RatachementEntiteCollection.
        col.Fill(True, dt)
      End If
      DisconnectDataProcessingEvents(col, worker, handler)
      Return col
    End Function 'InternalLoad

#End Region 'Private

#End Region 'Data Access

  End Class 'RecensementOCCollection
End Namespace
