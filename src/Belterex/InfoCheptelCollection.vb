' Holds InfoCheptel entities in a serializable collection that callers can only get from the
' NewInstance factories, because both constructors are private.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Imports GallaTor.Objets.Core

Namespace Belterex
<Serializable()>
Public NotInheritable Class InfoCheptelCollection
    Inherits BaseDataEntityCollection(Of InfoCheptel)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Deserialization constructor; all restoring is left to the base class.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Overloads Shared Function NewInstance() As InfoCheptelCollection
        Return New InfoCheptelCollection
    End Function

    ''' <summary>
    ''' Starts from an empty collection and passes the sequence to the inherited
    ''' InitializeCollection, so both overloads go through the same private constructor.
    ''' </summary>
    Public Overloads Shared Function NewInstance(ByVal queryResult As IEnumerable(Of InfoCheptel)) As InfoCheptelCollection
        Dim col As InfoCheptelCollection = NewInstance()
        col.InitializeCollection(queryResult)
        Return col
    End Function
End Class
End Namespace
