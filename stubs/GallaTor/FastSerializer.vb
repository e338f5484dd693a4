' Stand-in for GallaTor.FastSerializer (outside framework, not available): a binary writer and
' reader, built on System.IO's, that write what they are given and read it back in the same order.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization

Namespace GallaTor.FastSerializer

    ''' <summary>
    ''' Types that write their own fields (entities, collections, serializable objects).
    ''' </summary>
    Public Interface IOwnedDataSerializable
        Sub SerializeOwnedData(writer As SerializationWriter, context As Object)
        Sub DeserializeOwnedData(reader As SerializationReader, context As Object)
    End Interface

    ''' <summary>
    ''' Carries an object's own data through a SerializationInfo (ISerializable), as one byte array.
    ''' </summary>
    Friend Module OwnedDataInfo

        Friend Sub Store(obj As IOwnedDataSerializable, info As SerializationInfo, context As Object)
            ArgumentNullException.ThrowIfNull(info, NameOf(info))
            Dim writer As New SerializationWriter
            obj.SerializeOwnedData(writer, context)
            info.AddValue("data", writer.ToArray())
        End Sub

        Friend Sub Restore(obj As IOwnedDataSerializable, info As SerializationInfo, context As Object)
            ArgumentNullException.ThrowIfNull(info, NameOf(info))
            obj.DeserializeOwnedData(New SerializationReader(DirectCast(info.GetValue("data", GetType(Byte())), Byte())), context)
        End Sub

    End Module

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
        Inherits BinaryWriter

        Private ReadOnly _Seen As New Dictionary(Of Object, Integer)(ReferenceEqualityComparer.Instance)

        Public Sub New()
            MyBase.New(New MemoryStream)
        End Sub

        Public Function ToArray() As Byte()
            Flush()
            Return DirectCast(BaseStream, MemoryStream).ToArray()
        End Function
        Public Sub WriteOptimized(value As Short)
            MyBase.Write(value)
        End Sub
        Public Sub WriteOptimized(value As Integer)
            MyBase.Write7BitEncodedInt(value)
        End Sub
        Public Sub WriteOptimized(value As Long)
            MyBase.Write7BitEncodedInt64(value)
        End Sub
        Public Sub WriteOptimized(value As Decimal)
            MyBase.Write(value)
        End Sub
        Public Sub WriteOptimized(value As Double)
            MyBase.Write(value)
        End Sub
        Public Sub WriteOptimized(value As String)
            MyBase.Write(value IsNot Nothing)
            If value IsNot Nothing Then MyBase.Write(value)
        End Sub
        Public Sub WriteOptimized(value As DateTime)
            MyBase.Write(value.ToBinary())
        End Sub
        Public Sub WriteOptimized(value As DateOnly)
            MyBase.Write7BitEncodedInt(value.DayNumber)
        End Sub
        Public Sub WriteOptimized(value As TimeOnly)
            MyBase.Write7BitEncodedInt64(value.Ticks)
        End Sub
        Public Sub WriteOptimized(value As TimeSpan)
            MyBase.Write7BitEncodedInt64(value.Ticks)
        End Sub

        ''' <summary>
        ''' Writes any value: Nothing, a primitive, an enum, an array, an object that writes its own
        ''' data, or any other object field by field. An object met twice is written once.
        ''' </summary>
        Public Sub WriteObject(value As Object)
            If value Is Nothing Then
                MyBase.Write(ObjectTag.Nothing)
                Return
            End If
            Dim t = value.GetType()
            If t.IsEnum Then
                MyBase.Write(ObjectTag.Enum)
                MyBase.Write(t.AssemblyQualifiedName)
                MyBase.Write(Convert.ToInt64(value))
                Return
            End If
            Dim code = Type.GetTypeCode(t)
            If code <> TypeCode.Object OrElse TypeOf value Is DateOnly OrElse TypeOf value Is TimeOnly OrElse TypeOf value Is TimeSpan OrElse TypeOf value Is Guid Then
                MyBase.Write(ObjectTag.Primitive)
                WritePrimitive(value)
                Return
            End If
            If Not t.IsValueType Then
                Dim id As Integer
                If _Seen.TryGetValue(value, id) Then
                    MyBase.Write(ObjectTag.Reference)
                    MyBase.Write7BitEncodedInt(id)
                    Return
                End If
                _Seen.Add(value, _Seen.Count)
            End If
            If t.IsArray Then
                Dim arr = DirectCast(value, Array)
                MyBase.Write(ObjectTag.Array)
                MyBase.Write(t.GetElementType().AssemblyQualifiedName)
                MyBase.Write7BitEncodedInt(arr.Length)
                For Each item In arr
                    WriteObject(item)
                Next
            ElseIf TypeOf value Is IOwnedDataSerializable Then
                MyBase.Write(ObjectTag.Owned)
                MyBase.Write(t.AssemblyQualifiedName)
                DirectCast(value, IOwnedDataSerializable).SerializeOwnedData(Me, Nothing)
            Else
                MyBase.Write(ObjectTag.Fields)
                MyBase.Write(t.AssemblyQualifiedName)
                For Each f In SerializationReader.FieldsOf(t)
                    WriteObject(f.GetValue(value))
                Next
            End If
        End Sub

        Private Sub WritePrimitive(value As Object)
            Select Case True
                Case TypeOf value Is DateOnly : MyBase.Write("DateOnly") : WriteOptimized(DirectCast(value, DateOnly))
                Case TypeOf value Is TimeOnly : MyBase.Write("TimeOnly") : WriteOptimized(DirectCast(value, TimeOnly))
                Case TypeOf value Is TimeSpan : MyBase.Write("TimeSpan") : WriteOptimized(DirectCast(value, TimeSpan))
                Case TypeOf value Is Guid : MyBase.Write("Guid") : MyBase.Write(value.ToString())
                Case TypeOf value Is DateTime : MyBase.Write("DateTime") : WriteOptimized(DirectCast(value, DateTime))
                Case TypeOf value Is DBNull : MyBase.Write("DBNull")
                Case Else
                    MyBase.Write(Type.GetTypeCode(value.GetType()).ToString())
                    MyBase.Write(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
            End Select
        End Sub
    End Class

    Public Class SerializationReader
        Inherits BinaryReader

        Private ReadOnly _Seen As New List(Of Object)

        Public Sub New(data As Byte())
            MyBase.New(New MemoryStream(data))
        End Sub

        Private ReadOnly Property _Reader As BinaryReader
            Get
                Return Me
            End Get
        End Property
        Public Function ReadOptimizedInt16() As Short
            Return MyBase.ReadInt16()
        End Function
        Public Function ReadOptimizedInt32() As Integer
            Return MyBase.Read7BitEncodedInt()
        End Function
        Public Function ReadOptimizedInt64() As Long
            Return MyBase.Read7BitEncodedInt64()
        End Function
        Public Function ReadOptimizedDecimal() As Decimal
            Return MyBase.ReadDecimal()
        End Function
        Public Function ReadOptimizedDouble() As Double
            Return MyBase.ReadDouble()
        End Function
        Public Function ReadOptimizedString() As String
            Return If(MyBase.ReadBoolean(), MyBase.ReadString(), Nothing)
        End Function
        Public Function ReadOptimizedDateTime() As DateTime
            Return DateTime.FromBinary(MyBase.ReadInt64())
        End Function
        Public Function ReadOptimizedDateOnly() As DateOnly
            Return DateOnly.FromDayNumber(MyBase.Read7BitEncodedInt())
        End Function
        Public Function ReadOptimizedTimeOnly() As TimeOnly
            Return New TimeOnly(MyBase.Read7BitEncodedInt64())
        End Function
        Public Function ReadOptimizedTimeSpan() As TimeSpan
            Return New TimeSpan(MyBase.Read7BitEncodedInt64())
        End Function

        Public Function ReadObject() As Object
            Select Case CType(MyBase.ReadByte(), ObjectTag)
                Case ObjectTag.Nothing
                    Return Nothing
                Case ObjectTag.Reference
                    Return _Seen(MyBase.Read7BitEncodedInt())
                Case ObjectTag.Enum
                    Dim t = Type.GetType(MyBase.ReadString(), True)
                    Return [Enum].ToObject(t, MyBase.ReadInt64())
                Case ObjectTag.Primitive
                    Return ReadPrimitive()
                Case ObjectTag.Array
                    Dim elementType = Type.GetType(MyBase.ReadString(), True)
                    Dim arr = Array.CreateInstance(elementType, MyBase.Read7BitEncodedInt())
                    _Seen.Add(arr)
                    For i = 0 To arr.Length - 1
                        arr.SetValue(ReadObject(), i)
                    Next
                    Return arr
                Case ObjectTag.Owned
                    ' Built through its own parameterless constructor when it has one (a collection
                    ' then starts as a working list), then given its data.
                    Dim t = Type.GetType(MyBase.ReadString(), True)
                    Dim ctor = t.GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Type.EmptyTypes)
                    Dim obj = If(ctor IsNot Nothing, ctor.Invoke(Nothing), RuntimeHelpers.GetUninitializedObject(t))
                    _Seen.Add(obj)
                    DirectCast(obj, IOwnedDataSerializable).DeserializeOwnedData(Me, Nothing)
                    Return obj
                Case Else
                    Dim t = Type.GetType(MyBase.ReadString(), True)
                    Dim obj = RuntimeHelpers.GetUninitializedObject(t)
                    If Not t.IsValueType Then _Seen.Add(obj)
                    For Each f In FieldsOf(t)
                        f.SetValue(obj, ReadObject())
                    Next
                    Return obj
            End Select
        End Function

        Private Function ReadPrimitive() As Object
            Dim kind = MyBase.ReadString()
            Select Case kind
                Case "DateOnly" : Return ReadOptimizedDateOnly()
                Case "TimeOnly" : Return ReadOptimizedTimeOnly()
                Case "TimeSpan" : Return ReadOptimizedTimeSpan()
                Case "Guid" : Return Guid.Parse(MyBase.ReadString())
                Case "DateTime" : Return ReadOptimizedDateTime()
                Case "DBNull" : Return DBNull.Value
                Case Else
                    Dim code = CType([Enum].Parse(GetType(TypeCode), kind), TypeCode)
                    Return Convert.ChangeType(MyBase.ReadString(), code, Globalization.CultureInfo.InvariantCulture)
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
