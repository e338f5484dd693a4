Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets.Core

Namespace Belterex
''' <summary>
'''Collection de d�tenteurs de RVG vosgienne SO
''' </summary>
<Serializable()> _
Public NotInheritable Class DetenteurVosgienneCollection
    Inherits BaseDataEntityCollection(Of DetenteurVosgienne)

#Region "Ctor"

    ''' <summary>
    ''' Private, so collections are created only through NewInstance.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Called by the .NET formatter when the collection is deserialized.
    ''' </summary>
    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region 'Ctor

#Region "S�rialisation"

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region 'S�rialisation

#Region "Cr�ations d'instances"

    ''' <summary>
    '''Cr�ation d'une nouvelle instance d'objet (�quivalent NEW).
    ''' </summary>
    Public Shared Function NewInstance() As DetenteurVosgienneCollection
        Return New DetenteurVosgienneCollection
    End Function

    ''' <summary>
    '''Cr�ation d'une nouvelle instance d'objet et initialisation avec des valeurs pass�es en param�tres.
    ''' </summary>
    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of DetenteurVosgienne)) As DetenteurVosgienneCollection
        ' Wraps an existing sequence, for example a filter over another collection, with no
        ' database access.
        Dim inst = NewInstance()
        inst.InitializeCollection(queryResult)
        Return inst
    End Function

#End Region 'Cr�ations d'instances

End Class
End Namespace
