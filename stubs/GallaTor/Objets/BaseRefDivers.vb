' Stand-in for GallaTor.Objets.References.BaseRefDivers (outside framework, not available): one
' value of a miscellaneous reference list (the list's code, the value, its label and its display
' order), filled by the derived class from its row and written by the serializer.
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core

Namespace GallaTor.Objets.References

    <Serializable>
    Public MustInherit Class BaseRefDivers
        Inherits DataEntity

        Private _CodeRef As String
        Private _ValRef As String
        Private _LibRef As String
        Private _Ordre As Integer

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' A value built in memory, with no row behind it; its order is 0.
        ''' </summary>
        Protected Sub New(codeRef As String, valRef As String, libRef As String)
            _CodeRef = codeRef
            _ValRef = valRef
            _LibRef = libRef
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteOptimized(_CodeRef)
            writer.WriteOptimized(_ValRef)
            writer.WriteOptimized(_LibRef)
            writer.WriteOptimized(_Ordre)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)
            _CodeRef = reader.ReadOptimizedString()
            _ValRef = reader.ReadOptimizedString()
            _LibRef = reader.ReadOptimizedString()
            _Ordre = reader.ReadOptimizedInt32()
        End Sub

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return _CodeRef & "/" & _ValRef & " (" & _LibRef & ")"
            End Get
        End Property

        ''' <summary>
        ''' Code of the list the value belongs to.
        ''' </summary>
        Public ReadOnly Property CodeRef As String
            Get
                Return _CodeRef
            End Get
        End Property

        Public ReadOnly Property ValRef As String
            Get
                Return _ValRef
            End Get
        End Property

        Public ReadOnly Property LibRef As String
            Get
                Return _LibRef
            End Get
        End Property

        Public ReadOnly Property Ordre As Integer
            Get
                Return _Ordre
            End Get
        End Property

        Protected Sub SetCodeRef(value As String)
            _CodeRef = value
        End Sub

        Protected Sub SetValeurRef(value As String)
            _ValRef = value
        End Sub

        Protected Sub SetLibelleRef(value As String)
            _LibRef = value
        End Sub

        Protected Sub SetOrdre(value As Integer)
            _Ordre = value
        End Sub

    End Class

End Namespace
