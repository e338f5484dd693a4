' Loads the race reference list into a typed collection by calling the ref.sp_getcol_V_RACE stored
' procedure, which takes no parameters. Every public Load overload ends in InternalLoad and
' differs only in whether Race.ToutesRaces is added and whether a progress handler is passed on.
' That optional entry lets a caller offer an all-races choice alongside the real rows. Both
' constructors are private, so a collection can only be obtained through the shared NewInstance
' factories or Load.
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets

Namespace Belterex
  <Serializable()>
  Partial Public NotInheritable Class RaceCollection
    Inherits BaseDataEntityCollection(Of Race)

#Region " Constructeurs "

    Private Sub New()
    End Sub 'New

    ''' <summary>
    ''' Used by runtime serialization to rebuild the collection from a SerializationInfo.
    ''' </summary>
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

    Public Shared Overloads Function NewInstance() As RaceCollection
      Return New RaceCollection
    End Function 'NewInstance

    ''' <summary>
    ''' Wraps an existing sequence of Race, such as a query result, in a new collection through
    ''' InitializeCollection.
    ''' </summary>
    Public Shared Overloads Function NewInstance(ByVal queryResult As Collections.Generic.IEnumerable(Of Race)) As RaceCollection
      Dim col As RaceCollection = NewInstance()
      col.InitializeCollection(queryResult)
      Return col
    End Function 'NewInstance

#End Region 'Shared Factories

#Region " Data Access "

#Region " Public Load "

    Public Overloads Shared Function Load() As RaceCollection
      Return InternalLoad(False, Nothing)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RaceCollection
      Return InternalLoad(False, handler)
    End Function 'Load

    ''' <summary>
    ''' Passing True makes InternalLoad add Race.ToutesRaces before the table rows; the overloads
    ''' without this flag pass False.
    ''' </summary>
    Public Overloads Shared Function Load(ByVal avecToutesRaces As Boolean) As RaceCollection
      Return InternalLoad(avecToutesRaces, Nothing)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal avecToutesRaces As Boolean,
                                          ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RaceCollection
      Return InternalLoad(avecToutesRaces, handler)
    End Function 'Load

#End Region 'Public Load

#Region " Private  "

    ''' <summary>
    ''' Returns Nothing rather than an empty collection when the worker gives no DataTable, so
    ''' callers must test the result.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal avecToutesRaces As Boolean,
                                         ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RaceCollection
      Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance()
      Dim col As RaceCollection = NewInstance()
      ' Event wiring is set up before GetDataTable and removed only after Fill, so both the query
      ' and the fill happen inside it; the handler is also given straight to the worker.
      ConnectDataProcessingEvents(col, worker, handler)
      Dim dt As DataTable = worker.GetDataTable(handler,
                                                CommandType.StoredProcedure, "ref.sp_getcol_V_RACE")
      If dt Is Nothing Then
        col = Nothing
      Else
        ' Clear runs first, and Race.ToutesRaces is then added before Fill reads the rows of dt.
        col.Clear()
        If avecToutesRaces Then
          col.Add(Race.ToutesRaces)
        End If
        col.Fill(False, dt)
      End If
      DisconnectDataProcessingEvents(col, worker, handler)
      Return col
    End Function 'InternalLoad

#End Region 'Private

#End Region 'Data Access

  End Class 'RaceCollection
End Namespace
