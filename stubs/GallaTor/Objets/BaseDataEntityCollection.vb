' Stand-in for GallaTor.Objets.Core.BaseDataEntityCollection and BaseUpdatableDataEntityCollection
' (outside framework, not available): bindable lists of entities filled from a DataTable.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization
Imports GallaTor.Data
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core

    <Serializable>
    Public MustInherit Class BaseDataEntityCollection(Of T As DataEntity)
        Inherits BindingList(Of T)
        Implements ISerializable, IOwnedDataSerializable, IDataProcessingBasicEvent

        Public Event DataProcessing As EventHandler(Of DataProcessingEventArgs) Implements IDataProcessingBasicEvent.DataProcessing

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            OwnedDataInfo.Restore(Me, info, context)
        End Sub

        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            OwnedDataInfo.Store(Me, info, context)
        End Sub

        Protected Overridable Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            writer.WriteOptimized(Count)
            For Each entity In Me
                writer.WriteObject(entity)
            Next
        End Sub

        Protected Overridable Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            For i = 1 To reader.ReadOptimizedInt32()
                Add(DirectCast(reader.ReadObject(), T))
            Next
        End Sub

        Private Sub SerializeOwnedData(writer As SerializationWriter, context As Object) Implements IOwnedDataSerializable.SerializeOwnedData
            InternalSerializeOwnedData(writer, context)
        End Sub

        Private Sub DeserializeOwnedData(reader As SerializationReader, context As Object) Implements IOwnedDataSerializable.DeserializeOwnedData
            InternalDeserializeOwnedData(reader, context)
        End Sub

        Protected Sub InitializeCollection(queryResult As IEnumerable(Of T))
            If queryResult Is Nothing Then Return
            For Each entity In queryResult
                Add(entity)
            Next
        End Sub

        ''' <summary>
        ''' Adds one entity per row, each built through the entity's own (DataRow, Integer)
        ''' constructor; clearFirst empties the list before.
        ''' </summary>
        Protected Sub Fill(clearFirst As Boolean, dTable As DataTable)
            ArgumentNullException.ThrowIfNull(dTable, NameOf(dTable))
            If clearFirst Then Clear()
            Dim ctor = GetType(T).GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                                 Nothing, {GetType(DataRow), GetType(Integer)}, Nothing)
            Dim total = dTable.Rows.Count
            For i = 0 To total - 1
                Try
                    Add(DirectCast(ctor.Invoke({dTable.Rows(i), i}), T))
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
                RaiseEvent DataProcessing(Me, New DataProcessingEventArgs(GetType(T).Name & " " & (i + 1) & "/" & total))
            Next
        End Sub

        ''' <summary>
        ''' The items that are not marked deleted.
        ''' </summary>
        Public ReadOnly Property ActiveItems As IEnumerable(Of T)
            Get
                Return Me.Where(Function(i) Not (TypeOf CObj(i) Is UpdatableDataEntity AndAlso CType(CObj(i), UpdatableDataEntity).DataState >= DataState.Deleted)).ToList()
            End Get
        End Property

        ''' <summary>
        ''' Sends the handler the events of the collection and of the worker until
        ''' DisconnectDataProcessingEvents.
        ''' </summary>
        Protected Shared Sub ConnectDataProcessingEvents(collection As IDataProcessingBasicEvent, worker As IDataProcessingBasicEvent, handler As EventHandler(Of DataProcessingEventArgs))
            If handler Is Nothing Then Return
            If collection IsNot Nothing Then AddHandler collection.DataProcessing, handler
            If worker IsNot Nothing Then AddHandler worker.DataProcessing, handler
        End Sub

        Protected Shared Sub DisconnectDataProcessingEvents(collection As IDataProcessingBasicEvent, worker As IDataProcessingBasicEvent, handler As EventHandler(Of DataProcessingEventArgs))
            If handler Is Nothing Then Return
            If collection IsNot Nothing Then RemoveHandler collection.DataProcessing, handler
            If worker IsNot Nothing Then RemoveHandler worker.DataProcessing, handler
        End Sub

    End Class

    <Serializable>
    Public MustInherit Class BaseUpdatableDataEntityCollection(Of T As UpdatableDataEntity)
        Inherits BaseDataEntityCollection(Of T)

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected MustOverride ReadOnly Property UpdateDataWorker As DBWorker

        Public ReadOnly Property IsDirty As Boolean
            Get
                Return Me.Any(Function(i) i.DataState <> DataState.Clean)
            End Get
        End Property

        Public Sub DeleteAll()
            For Each entity In Me.ToList()
                entity.Delete()
            Next
        End Sub

        ''' <summary>
        ''' Saves every entity that changed; deleted items leave the list. False at the first failure.
        ''' </summary>
        Public Function SaveToDatabase() As Boolean
            Try
                For Each entity In Me.ToList()
                    If Not entity.SaveToDatabase() Then Return False
                    If entity.DataState = DataState.Removed Then Items.Remove(entity)
                Next
                Return True
            Finally
                OnListChanged(New MajSyncListChangedEventArgs())
            End Try
        End Function

    End Class

End Namespace
