' Loads all the entity links of one herd into a typed collection through the
' belterex.sp_getcol_RAT stored procedure. The four public Load overloads accept either a Cheptel
' or an IdentifiantCheptel, with or without a progress handler. Each rejects a null argument and
' then calls InternalLoad. InternalLoad wires the data-processing events, runs the query with the
' herd's country code and number, fills the collection from the returned table and then unwires
' the events.
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets
Imports Microsoft.Data.SqlClient

Namespace Belterex
  <Serializable()>
  Partial Public NotInheritable Class RatachementEntiteCollection
    Inherits BaseDataEntityCollection(Of RatachementEntite)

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

    Public Shared Overloads Function NewInstance() As RatachementEntiteCollection
      Return New RatachementEntiteCollection
    End Function 'NewInstance

    ''' <summary>
    ''' Wraps an existing sequence of RatachementEntite, such as a query result, in a new collection
    ''' through InitializeCollection.
    ''' </summary>
    Public Shared Overloads Function NewInstance(ByVal queryResult As Collections.Generic.IEnumerable(Of RatachementEntite)) As RatachementEntiteCollection
      Dim col As RatachementEntiteCollection = NewInstance()
      col.InitializeCollection(queryResult)
      Return col
    End Function 'NewInstance

#End Region 'Shared Factories

#Region " Data Access "

#Region " Public Load "

    Public Overloads Shared Function Load(ByVal chept As Cheptel) As RatachementEntiteCollection
      ' Only the Cheptel itself is checked here; its NumeroCheptel is passed unchanged to
      ' InternalLoad.
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal chept As Cheptel,
                                          ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RatachementEntiteCollection
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      Return InternalLoad(chept.NumeroCheptel, handler)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As RatachementEntiteCollection
      ' The identifier overloads skip the Cheptel step and give the identifier straight to
      ' InternalLoad.
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
      Return InternalLoad(numeroCheptel, Nothing)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel,
                                          ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RatachementEntiteCollection
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
      Return InternalLoad(numeroCheptel, handler)
    End Function 'Load

#End Region 'Public Load

#Region " Private  "

    ''' <summary>
    ''' A new worker and a new collection are created on each call, so separate loads share no
    ''' state.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel,
                                         ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RatachementEntiteCollection
      Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance()
      Dim col As RatachementEntiteCollection = NewInstance()
      ' Connecting before the query and disconnecting after Fill keeps the event wiring around
      ' both steps; the handler also goes to GetDataTable directly.
      ConnectDataProcessingEvents(col, worker, handler)
      ' The parameter names must match those declared by belterex.sp_getcol_RAT. The identifier is
      ' split into its country code and its number.
      Dim dt As DataTable = worker.GetDataTable(handler,
                                                CommandType.StoredProcedure, "belterex.sp_getcol_RAT",
                                                New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                New SqlParameter("@Cheptel", numeroCheptel.Numero))
      ' With no DataTable, the collection is dropped and Nothing is returned, so callers must test
      ' the result before using it.
      If dt Is Nothing Then
        col = Nothing
      Else
        ' Unlike RaceCollection, nothing is cleared or added first; Fill receives True and the
        ' whole table.
        col.Fill(True, dt)
      End If
      DisconnectDataProcessingEvents(col, worker, handler)
      Return col
    End Function 'InternalLoad

#End Region 'Private

#End Region 'Data Access

  End Class 'RatachementEntiteCollection
End Namespace
