Namespace Belterex

''' <summary>
''' Typed collection of CheptelVosgienne. Both constructors are private, so instances come only from
''' NewInstance or deserialization.
''' </summary>
<Serializable()>
Public NotInheritable Class CheptelVosgienneCollection
    Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of CheptelVosgienne)

    Private Sub New()
        MyBase.New()
    End Sub

    Private Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        ' Do not place any code here if you may have derived classes. Instead, make a new virtual method
        ' InternalGetObjectData and implement it in your derived classes. Define the GetObjectData in the derived classes
        ' to call this method, which in turn can call its base class InternalGetObjectData.
        MyBase.GetObjectData(info, context)
    End Sub

    Public Shared Shadows Function NewInstance() As CheptelVosgienneCollection
        Return New CheptelVosgienneCollection
    End Function

    ''' <summary>
    ''' Builds an empty collection and fills it from the given sequence.
    ''' </summary>
    Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of CheptelVosgienne)) As CheptelVosgienneCollection
        Dim nouvelleCol = NewInstance()
        nouvelleCol.InitializeCollection(queryResult)
        Return nouvelleCol
    End Function

End Class
End Namespace
