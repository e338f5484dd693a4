' Reads every milk-recording sector through ref.sp_getcol_CL_SECTEUR, which takes no parameters,
' and wraps the rows in a collection. Both Load overloads go through InternalLoad. It wires an
' optional progress handler between a new data worker and the empty collection, fills the
' collection from the table, and unwires the handler. Secteur's private dictionary is built from
' Load() and keys each entry by its trimmed sector number.
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets

Namespace Belterex
  ''' <summary>
  ''' Every milk-recording (CL) sector with its agent. Secteur builds its shared dictionary from it.
  ''' </summary>
  <Serializable()>
  Public NotInheritable Class SecteurCollection
    Inherits BaseDataEntityCollection(Of Secteur)

#Region " Constructeurs "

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

    Public Overloads Shared Function NewInstance() As SecteurCollection
      Return New SecteurCollection
    End Function 'NewInstance

    ''' <summary>
    ''' Wraps sectors the caller already holds. The database is read only by Load.
    ''' </summary>
    Public Shared Overloads Function NewInstance(ByVal queryResult As Collections.Generic.IEnumerable(Of Secteur)) As SecteurCollection
      Dim col As SecteurCollection = NewInstance()
      col.InitializeCollection(queryResult)
      Return col
    End Function 'NewInstance

#End Region 'Shared Factories

#Region " Data Access "

#Region " Public Load "

    Public Overloads Shared Function Load() As SecteurCollection
      Return InternalLoad(Nothing)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As SecteurCollection
      Return InternalLoad(handler)
    End Function 'Load

#End Region 'Public Load

#Region " Private  "

    ''' <summary>
    ''' Load() passes Nothing for the handler, and that is how Secteur's dictionary loads.
    ''' </summary>
    Private Shared Function InternalLoad(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As SecteurCollection
      Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance()
      Dim col As SecteurCollection = NewInstance()
      ConnectDataProcessingEvents(col, worker, handler)
      Dim dt As DataTable = worker.GetDataTable(handler,
                                                CommandType.StoredProcedure, "ref.sp_getcol_CL_SECTEUR")
      ' No table gives Nothing. SecteurDictionary's constructor turns that into an empty
      ' dictionary, which Secteur does not cache, so the next lookup reads again.
      If dt Is Nothing Then
        col = Nothing
      Else
        col.Fill(True, dt)
      End If
      DisconnectDataProcessingEvents(col, worker, handler)
      Return col
    End Function 'InternalLoad

#End Region 'Private

#End Region 'Data Access

  End Class 'SecteurCollection
End Namespace
