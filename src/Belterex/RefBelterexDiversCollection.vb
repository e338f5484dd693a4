Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex
  ''' <summary>
  ''' Values of one BELTEREX miscellaneous reference list, in the order the procedure returns them.
  ''' </summary>
  <Serializable()>
  Public NotInheritable Class RefBelterexDiversCollection
    Inherits BaseDataEntityCollection(Of RefBelterexDivers)

#Region " Constructeurs "

    ''' <summary>
    ''' Private so that instances come only from NewInstance or the serialization constructor.
    ''' </summary>
    Private Sub New()
    End Sub 'New

    Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub 'New

#End Region 'Constructeurs

#Region " Serialization "

    ''' <summary>
    ''' Adds no state of its own; everything is written by the base collection.
    ''' </summary>
    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

#End Region 'Serialization

#Region " Shared Factories "

    Public Shared Function NewInstance() As RefBelterexDiversCollection
      Return New RefBelterexDiversCollection
    End Function 'NewInstance

    ''' <summary>
    ''' Builds the collection from an in-memory query result instead of the database.
    ''' </summary>
    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of RefBelterexDivers)) As RefBelterexDiversCollection
      Dim col As RefBelterexDiversCollection = NewInstance()
      col.InitializeCollection(queryResult)
      Return col
    End Function 'NewInstance

#End Region 'Shared Factories

#Region " Data Access "

#Region " Public Load "

    ''' <summary>
    ''' Every value filed under the list code codeRef (for example "MODFIL").
    ''' </summary>
    Public Shared Function Load(ByVal codeRef As String) As RefBelterexDiversCollection
      ArgumentNullException.ThrowIfNull(codeRef, NameOf(codeRef))
      Return InternalLoad(codeRef, Nothing)
    End Function 'Load

    Public Shared Function Load(ByVal codeRef As String,
                                ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RefBelterexDiversCollection
      ArgumentNullException.ThrowIfNull(codeRef, NameOf(codeRef))
      Return InternalLoad(codeRef, handler)
    End Function 'Load

#End Region 'Public Load

#Region " Private  "

    ''' <summary>
    ''' Returns Nothing, not an empty collection, when the procedure yields no table, so callers
    ''' must test the result before use. An unknown code gives an empty collection.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal codeRef As String,
                                         ByVal handler As EventHandler(Of DataProcessingEventArgs)) As RefBelterexDiversCollection
      Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
      Dim col As RefBelterexDiversCollection = NewInstance()
      ConnectDataProcessingEvents(col, worker, handler)
      Dim dt As DataTable = worker.GetDataTable(handler,
                                                CommandType.StoredProcedure, "belterex.sp_getcol_REF_BELTEREX_DIVERS",
                                                New SqlParameter("@CodeRef", codeRef))
      If dt Is Nothing Then
        col = Nothing
      Else
        col.Fill(True, dt)
      End If
      ' Runs even when col has been set to Nothing, so the worker events are released on that path
      ' too.
      DisconnectDataProcessingEvents(col, worker, handler)
      Return col
    End Function 'InternalLoad

#End Region 'Private

#End Region 'Data Access

  End Class 'RefBelterexDiversCollection
End Namespace
