' Stand-in for GallaTor.Objets.Core.UpdatableDataEntity and GallaTor.Objets.Core.SqlServer.
' SqlServerUpdatableDataEntity (outside framework, not available): an entity with a data state
' that validates itself and saves through its data worker.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports GallaTor.Data
Imports GallaTor.FastSerializer
Imports Microsoft.Data.SqlClient

Namespace GallaTor.Objets.Core

    <Serializable>
    Public MustInherit Class UpdatableDataEntity
        Inherits DataEntity
        Implements INotifyPropertyChanged

        Private _DataState As DataState ' no initializer: it would run after the serialization constructor

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyClass.New(dRow, rowPosition, False)
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer, bNoDatastateChangeToPersistant As Boolean)
            MyBase.New(dRow, rowPosition)
            _DataState = If(bNoDatastateChangeToPersistant, DataState.New, DataState.Clean)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(CInt(_DataState))
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            MyBase.InternalDeserializeOwnedData(reader, context)
            _DataState = CType(reader.ReadOptimizedInt32(), DataState)
        End Sub

        Protected MustOverride ReadOnly Property UpdateDataWorker As DBWorker

        Public ReadOnly Property DataState As DataState
            Get
                Return _DataState
            End Get
        End Property

        Protected ReadOnly Property WarnTitleSaisieIncomplete As String
            Get
                Return "Saisie incomplète"
            End Get
        End Property

        ''' <summary>
        ''' True when the change comes from a collection saving its items (see
        ''' BaseUpdatableDataEntityCollection.SaveToDatabase).
        ''' </summary>
        Public Shared Function GetElementIsProcessingMajSync(e As ListChangedEventArgs) As Boolean
            Return TypeOf e Is MajSyncListChangedEventArgs
        End Function

        Protected Sub OnPropertyChanging(ParamArray propertyNames As String())
        End Sub

        ''' <summary>
        ''' Marks a clean entity modified, then tells the listeners.
        ''' </summary>
        Protected Sub OnPropertyChanged(ParamArray propertyNames As String())
            If _DataState = DataState.Clean Then _DataState = DataState.Modified
            OnPropertyChangedWithKeepDatastate(propertyNames)
        End Sub

        Protected Sub OnPropertyChangedWithKeepDatastate(ParamArray propertyNames As String())
            For Each name In propertyNames
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
            Next
        End Sub

        Protected Overridable Sub OnValidating(e As ValidatingEventArgs)
        End Sub

        ''' <summary>
        ''' Marks the entity deleted; SaveToDatabase then deletes it.
        ''' </summary>
        Public Overridable Function Delete() As Boolean
            _DataState = DataState.Deleted
            Return True
        End Function

        Protected Overridable Function DependanceUpdateAfterAdding() As Boolean
            Return True
        End Function

        Protected Overridable Function DependanceUpdateBeforeModifying() As Boolean
            Return True
        End Function

        Protected Overridable Function DependanceUpdateBeforeDeleting() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Writes the entity; mode is "I" (insert), "U" (update) or "D" (delete).
        ''' </summary>
        Protected Overridable Function InternalSaveEntityToDatabase(mode As String) As Boolean
            Throw New NotSupportedException(TypeEntiteMetier & " : aucune procédure d'enregistrement.")
        End Function

        ''' <summary>
        ''' Validates, then inserts, updates or deletes the entity according to its state.
        ''' </summary>
        Public Function SaveToDatabase() As Boolean
            If _DataState = DataState.Clean Then Return True
            Dim e As New ValidatingEventArgs
            OnValidating(e)
            If Not e.Validated Then Return False
            Select Case _DataState
                Case DataState.New
                    If Not InternalSaveEntityToDatabase("I") Then Return False
                    _DataState = DataState.Clean
                    Return DependanceUpdateAfterAdding()
                Case DataState.Modified
                    If Not DependanceUpdateBeforeModifying() OrElse Not InternalSaveEntityToDatabase("U") Then Return False
                    _DataState = DataState.Clean
                Case DataState.Deleted
                    If Not DependanceUpdateBeforeDeleting() OrElse Not InternalSaveEntityToDatabase("D") Then Return False
                    _DataState = DataState.Removed
            End Select
            Return True
        End Function

        Protected Function FillParameter(value As Object) As Object
            Return If(value, DBNull.Value)
        End Function

        Protected Function ExecuteNonQuery(commandType As CommandType, commandText As String, ParamArray parameters As SqlParameter()) As QueryResult
            Return DirectCast(UpdateDataWorker, GallaTor.Data.SqlServer.SqlServerWorker).ExecuteNonQuery(commandType, commandText, parameters)
        End Function

        ''' <summary>
        ''' True when the write succeeded; an insert takes the key the procedure returned.
        ''' </summary>
        Protected Function ProcessEntityWithUpdateResults(result As QueryResult) As Boolean
            ArgumentNullException.ThrowIfNull(result, NameOf(result))
            If result.Success AndAlso _DataState = DataState.New AndAlso result.ReturnValue IsNot Nothing AndAlso Not IsDBNull(result.ReturnValue) Then
                SetObjectDatabasePrimaryKeyValue(result.ReturnValue)
            End If
            Return result.Success
        End Function

    End Class

    Public Enum DataState
        [New]
        Clean
        Modified
        Deleted
        Removed
    End Enum

    Public Class ValidatingEventArgs
        Inherits EventArgs
        Public Property Validated As Boolean = True
    End Class

    Public Class MajSyncListChangedEventArgs
        Inherits ListChangedEventArgs
        Public Sub New()
            MyBase.New(ListChangedType.Reset, -1)
        End Sub
    End Class

End Namespace

Namespace GallaTor.Objets.Core.SqlServer

    <Serializable>
    Public MustInherit Class SqlServerUpdatableDataEntity
        Inherits UpdatableDataEntity

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer, bNoDatastateChangeToPersistant As Boolean)
            MyBase.New(dRow, rowPosition, bNoDatastateChangeToPersistant)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
