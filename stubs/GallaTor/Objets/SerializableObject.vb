' Stand-in for GallaTor.Objets.Core.SerializableObject (outside framework, not available): an object
' that writes and reads its own fields through the fast serializer.
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer

Namespace GallaTor.Objets.Core

    <Serializable>
    Public MustInherit Class SerializableObject
        Implements ISerializable, IOwnedDataSerializable

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            OwnedDataInfo.Restore(Me, info, context)
        End Sub

        Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            OwnedDataInfo.Store(Me, info, context)
        End Sub

        Protected Overridable Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
        End Sub

        Protected Overridable Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        End Sub

        Private Sub SerializeOwnedData(writer As SerializationWriter, context As Object) Implements IOwnedDataSerializable.SerializeOwnedData
            InternalSerializeOwnedData(writer, context)
        End Sub

        Private Sub DeserializeOwnedData(reader As SerializationReader, context As Object) Implements IOwnedDataSerializable.DeserializeOwnedData
            InternalDeserializeOwnedData(reader, context)
        End Sub

    End Class

End Namespace
