' Stand-in for GallaTor.FastSerializer (outside framework, not available): a binary writer and
' reader that write what they are given and read it back in the same order.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace GallaTor.FastSerializer

    ''' <summary>
    ''' Types that write their own fields (entities, collections, serializable objects).
    ''' </summary>
    Public Interface IOwnedDataSerializable
        Sub SerializeOwnedData(writer As SerializationWriter, context As Object)
        Sub DeserializeOwnedData(reader As SerializationReader, context As Object)
    End Interface

    Friend Enum ObjectTag As Byte
        [Nothing]
        Reference
        Primitive
        [Enum]
        Owned
        Array
        Fields
    End Enum

    Public Class SerializationWriter
        Private ReadOnly _Stream As New MemoryStream
        Private ReadOnly _Writer As BinaryWriter
        Private ReadOnly _Seen As New Dictionary(Of Object, Integer)(ReferenceEqualityComparer.Instance)

        Public Sub New()
            _Writer = New BinaryWriter(_Stream)
        End Sub

        Public Function ToArray() As Byte()
            _Writer.Flush()
            Return _Stream.ToArray()
        End Function

        Public Sub Write(value As Boolean)
            _Writer.Write(value)
        End Sub
        Public Sub Write(value As Byte)
            _Writer.Write(value)
        End Sub
        Public Sub WriteOptimized(value As Short)
            _Writer.Write(value)
        End Sub
        Public Sub WriteOptimized(value As Integer)
            _Writer.Write7BitEncodedInt(value)
        End Sub
        Public Sub WriteOptimized(value As Long)
            _Writer.Write7BitEncodedInt64(value)
        End Sub
        Public Sub WriteOptimized(value As Decimal)
            _Writer.Write(value)
        End Sub
        Public Sub WriteOptimized(value As Double)
            _Writer.Write(value)
        End Sub
        Public Sub WriteOptimized(value As String)
            _Writer.Write(value IsNot Nothing)
            If value IsNot Nothing Then _Writer.Write(value)
        End Sub
        Public Sub WriteOptimized(value As DateTime)
            _Writer.Write(value.ToBinary())
        End Sub
        Public Sub WriteOptimized(value As DateOnly)
            _Writer.Write7BitEncodedInt(value.DayNumber)
        End Sub
        Public Sub WriteOptimized(value As TimeOnly)
            _Writer.Write7BitEncodedInt64(value.Ticks)
        End Sub
        Public Sub WriteOptimized(value As TimeSpan)
            _Writer.Write7BitEncodedInt64(value.Ticks)
        End Sub

        ''' <summary>
        ''' Writes any value: Nothing, a primitive, an enum, an array, an object that writes its own
        ''' data, or any other object field by field. An object met twice is written once.
        ''' </summary>
        Public Sub WriteObject(value As Object)
            If value Is Nothing Then
                _Writer.Write(ObjectTag.Nothing)
                Return
            End If
            Dim t = value.GetType()
            If t.IsEnum Then
                _Writer.Write(ObjectTag.Enum)
                _Writer.Write(t.AssemblyQualifiedName)
                _Writer.Write(Convert.ToInt64(value))
                Return
            End If
            Dim code = Type.GetTypeCode(t)
            If code <> TypeCode.Object OrElse TypeOf value Is DateOnly OrElse TypeOf value Is TimeOnly OrElse TypeOf value Is TimeSpan OrElse TypeOf value Is Guid Then
                _Writer.Write(ObjectTag.Primitive)
                WritePrimitive(value)
                Return
            End If
            If Not t.IsValueType Then
                Dim id As Integer
                If _Seen.TryGetValue(value, id) Then
                    _Writer.Write(ObjectTag.Reference)
                    _Writer.Write7BitEncodedInt(id)
                    Return
                End If
                _Seen.Add(value, _Seen.Count)
            End If
            If t.IsArray Then
                Dim arr = DirectCast(value, Array)
                _Writer.Write(ObjectTag.Array)
                _Writer.Write(t.GetElementType().AssemblyQualifiedName)
                _Writer.Write7BitEncodedInt(arr.Length)
                For Each item In arr
                    WriteObject(item)
                Next
            ElseIf TypeOf value Is IOwnedDataSerializable Then
                _Writer.Write(ObjectTag.Owned)
                _Writer.Write(t.AssemblyQualifiedName)
                DirectCast(value, IOwnedDataSerializable).SerializeOwnedData(Me, Nothing)
            Else
                _Writer.Write(ObjectTag.Fields)
                _Writer.Write(t.AssemblyQualifiedName)
                For Each f In SerializationReader.FieldsOf(t)
                    WriteObject(f.GetValue(value))
                Next
            End If
        End Sub

        Private Sub WritePrimitive(value As Object)
            Select Case True
                Case TypeOf value Is DateOnly : _Writer.Write("DateOnly") : WriteOptimized(DirectCast(value, DateOnly))
                Case TypeOf value Is TimeOnly : _Writer.Write("TimeOnly") : WriteOptimized(DirectCast(value, TimeOnly))
                Case TypeOf value Is TimeSpan : _Writer.Write("TimeSpan") : WriteOptimized(DirectCast(value, TimeSpan))
                Case TypeOf value Is Guid : _Writer.Write("Guid") : _Writer.Write(value.ToString())
                Case TypeOf value Is DateTime : _Writer.Write("DateTime") : WriteOptimized(DirectCast(value, DateTime))
                Case TypeOf value Is DBNull : _Writer.Write("DBNull")
                Case Else
                    _Writer.Write(Type.GetTypeCode(value.GetType()).ToString())
                    _Writer.Write(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
            End Select
        End Sub
    End Class

    Public Class SerializationReader
        Private ReadOnly _Reader As BinaryReader
        Private ReadOnly _Seen As New List(Of Object)

        Public Sub New(data As Byte())
            _Reader = New BinaryReader(New MemoryStream(data))
        End Sub

        Public Function ReadBoolean() As Boolean
            Return _Reader.ReadBoolean()
        End Function
        Public Function ReadByte() As Byte
            Return _Reader.ReadByte()
        End Function
        Public Function ReadOptimizedInt16() As Short
            Return _Reader.ReadInt16()
        End Function
        Public Function ReadOptimizedInt32() As Integer
            Return _Reader.Read7BitEncodedInt()
        End Function
        Public Function ReadOptimizedInt64() As Long
            Return _Reader.Read7BitEncodedInt64()
        End Function
        Public Function ReadOptimizedDecimal() As Decimal
            Return _Reader.ReadDecimal()
        End Function
        Public Function ReadOptimizedDouble() As Double
            Return _Reader.ReadDouble()
        End Function
        Public Function ReadOptimizedString() As String
            Return If(_Reader.ReadBoolean(), _Reader.ReadString(), Nothing)
        End Function
        Public Function ReadOptimizedDateTime() As DateTime
            Return DateTime.FromBinary(_Reader.ReadInt64())
        End Function
        Public Function ReadOptimizedDateOnly() As DateOnly
            Return DateOnly.FromDayNumber(_Reader.Read7BitEncodedInt())
        End Function
        Public Function ReadOptimizedTimeOnly() As TimeOnly
            Return New TimeOnly(_Reader.Read7BitEncodedInt64())
        End Function
        Public Function ReadOptimizedTimeSpan() As TimeSpan
            Return New TimeSpan(_Reader.Read7BitEncodedInt64())
        End Function

        Public Function ReadObject() As Object
            Select Case CType(_Reader.ReadByte(), ObjectTag)
                Case ObjectTag.Nothing
                    Return Nothing
                Case ObjectTag.Reference
                    Return _Seen(_Reader.Read7BitEncodedInt())
                Case ObjectTag.Enum
                    Dim t = Type.GetType(_Reader.ReadString(), True)
                    Return [Enum].ToObject(t, _Reader.ReadInt64())
                Case ObjectTag.Primitive
                    Return ReadPrimitive()
                Case ObjectTag.Array
                    Dim elementType = Type.GetType(_Reader.ReadString(), True)
                    Dim arr = Array.CreateInstance(elementType, _Reader.Read7BitEncodedInt())
                    _Seen.Add(arr)
                    For i = 0 To arr.Length - 1
                        arr.SetValue(ReadObject(), i)
                    Next
                    Return arr
                Case ObjectTag.Owned
                    Dim obj = RuntimeHelpers.GetUninitializedObject(Type.GetType(_Reader.ReadString(), True))
                    _Seen.Add(obj)
                    DirectCast(obj, IOwnedDataSerializable).DeserializeOwnedData(Me, Nothing)
                    Return obj
                Case Else
                    Dim t = Type.GetType(_Reader.ReadString(), True)
                    Dim obj = RuntimeHelpers.GetUninitializedObject(t)
                    If Not t.IsValueType Then _Seen.Add(obj)
                    For Each f In FieldsOf(t)
                        f.SetValue(obj, ReadObject())
                    Next
                    Return obj
            End Select
        End Function

        Private Function ReadPrimitive() As Object
            Dim kind = _Reader.ReadString()
            Select Case kind
                Case "DateOnly" : Return ReadOptimizedDateOnly()
                Case "TimeOnly" : Return ReadOptimizedTimeOnly()
                Case "TimeSpan" : Return ReadOptimizedTimeSpan()
                Case "Guid" : Return Guid.Parse(_Reader.ReadString())
                Case "DateTime" : Return ReadOptimizedDateTime()
                Case "DBNull" : Return DBNull.Value
                Case Else
                    Dim code = CType([Enum].Parse(GetType(TypeCode), kind), TypeCode)
                    Return Convert.ChangeType(_Reader.ReadString(), code, Globalization.CultureInfo.InvariantCulture)
            End Select
        End Function

        ''' <summary>
        ''' Every instance field of a type and its base types, in a fixed order.
        ''' </summary>
        Friend Shared Function FieldsOf(t As Type) As List(Of FieldInfo)
            Dim fields As New List(Of FieldInfo)
            While t IsNot Nothing AndAlso t IsNot GetType(Object)
                fields.AddRange(t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly).
                                Where(Function(f) Not f.IsNotSerialized AndAlso Not GetType([Delegate]).IsAssignableFrom(f.FieldType)).
                                OrderBy(Function(f) f.Name, StringComparer.Ordinal))
                t = t.BaseType
            End While
            Return fields
        End Function
    End Class

End Namespace
