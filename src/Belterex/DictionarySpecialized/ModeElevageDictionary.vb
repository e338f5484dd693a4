' Keeps one shared dictionary of the reference rows filed under the "MOELEV" code, keyed by their
' ValRef value. NewInstance builds it on the first call, which runs the database load in the base
' constructor, and returns that same object on later calls.
Namespace Belterex.DictionarySpecialized
<Serializable()>
Public NotInheritable Class ModeElevageDictionary
    Inherits BaseBelterexDiversDictionary

#Region "Instance unique"

    ''' <summary>
    '''Instance unique (VIP)
    ''' </summary>
    Private Shared _Instance As ModeElevageDictionary

    ''' <summary>
    '''Utilis� comme verrou pour acc�s exclusif
    ''' </summary>
    Private Shared ReadOnly _Mylock As New Object

    Private Sub New()
        MyBase.New("MOELEV")
    End Sub

    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region 'Instance unique

#Region "S�rialisation"

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region 'S�rialisation

#Region "M�thodes statiques"

    Public Shared Function NewInstance() As ModeElevageDictionary
        SyncLock _Mylock
            ' The check and the creation share one lock, so two concurrent first calls cannot both
            ' build and load the dictionary.
            If _Instance Is Nothing Then _Instance = New ModeElevageDictionary
            Return _Instance
        End SyncLock
    End Function

#End Region 'M�thodes statiques

End Class
End Namespace
