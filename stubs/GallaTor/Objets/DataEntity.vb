' Stand-in for GallaTor.Objets.Core.DataEntity (outside framework, not available): a read-only
' entity built from a DataRow through the derived class's FillEntityFromDataRow.
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core

    <Serializable>
    Public MustInherit Class DataEntity
        Implements ISerializable, IOwnedDataSerializable

        Private _DatabasePrimaryKeyValue As Object
        Private _PersistentDataLoaded As Boolean

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            FillEntityFromDataRow(dRow, rowPosition)
            _PersistentDataLoaded = True
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            OwnedDataInfo.Restore(Me, info, context)
        End Sub

        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            OwnedDataInfo.Store(Me, info, context)
        End Sub

        Protected Overridable Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            writer.WriteObject(_DatabasePrimaryKeyValue)
            writer.Write(_PersistentDataLoaded)
        End Sub

        Protected Overridable Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            _DatabasePrimaryKeyValue = reader.ReadObject()
            _PersistentDataLoaded = reader.ReadBoolean()
        End Sub

        Private Sub SerializeOwnedData(writer As SerializationWriter, context As Object) Implements IOwnedDataSerializable.SerializeOwnedData
            InternalSerializeOwnedData(writer, context)
        End Sub

        Private Sub DeserializeOwnedData(reader As SerializationReader, context As Object) Implements IOwnedDataSerializable.DeserializeOwnedData
            InternalDeserializeOwnedData(reader, context)
        End Sub

        ''' <summary>
        ''' A new instance of the same class holding the same data, made by writing this one and
        ''' reading it back.
        ''' </summary>
        Protected Function CopyCore() As Object
            Dim writer As New SerializationWriter
            InternalSerializeOwnedData(writer, Nothing)
            Dim copy = DirectCast(RuntimeHelpers.GetUninitializedObject(Me.GetType()), DataEntity)
            copy.InternalDeserializeOwnedData(New SerializationReader(writer.ToArray()), Nothing)
            Return copy
        End Function

        Protected MustOverride Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

        Protected MustOverride ReadOnly Property ReloadDataRow As DataRow

        Public MustOverride ReadOnly Property IdentiteEntiteMetier As String

        Public MustOverride ReadOnly Property TypeEntiteMetier As String

        Public ReadOnly Property DatabasePrimaryKeyValue As Object
            Get
                Return _DatabasePrimaryKeyValue
            End Get
        End Property

        Protected Sub SetObjectDatabasePrimaryKeyValue(value As Object)
            _DatabasePrimaryKeyValue = value
        End Sub

        Protected Sub SetPersistentDataLoaded()
            _PersistentDataLoaded = True
        End Sub

        ''' <summary>
        ''' Reads the entity's row again (ReloadDataRow) and fills the entity from it.
        ''' </summary>
        Public Sub Reload()
            Dim dRow = ReloadDataRow
            If dRow Is Nothing Then
                Throw New ObjectDataLoadException(TypeEntiteMetier & " " & IdentiteEntiteMetier & " : introuvable.")
            End If
            FillEntityFromDataRow(dRow, 1)
            _PersistentDataLoaded = True
        End Sub

        Protected Sub ThrowNoReloadSupportException()
            Throw New NotSupportedException(TypeEntiteMetier & " : rechargement non supporté.")
        End Sub

        Public Overrides Function ToString() As String
            Return TypeEntiteMetier & " " & IdentiteEntiteMetier
        End Function

    End Class

End Namespace
