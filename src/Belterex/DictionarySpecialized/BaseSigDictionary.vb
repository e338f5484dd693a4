Namespace Belterex.DictionarySpecialized
<Serializable()>
Public MustInherit Class BaseSigDictionary
    Inherits Dictionary(Of String, RefSigDivers)

#Region "Ctor"

    ''' <summary>
    ''' The code selects which reference rows are loaded. Building an instance reads the database at
    ''' once.
    ''' </summary>
    Protected Sub New(ByVal code As String)
        _Code = code
        LoadFromDatabase()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region 'Ctor

#Region "S�rialisation"

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region 'S�rialisation

#Region "Chargement & rechargement"

    Private ReadOnly _Code As String

    Private Sub LoadFromDatabase()
        For Each v In RefSigDiversCollection.Load(_Code)
            ' Keyed by ValParam. Dictionary.Add throws on a duplicate or null key, so two rows
            ' with the same ValParam stop the load.
            MyBase.Add(v.ValParam, v)
        Next
    End Sub

    ''' <summary>
    '''Recharge le dictionnaire depuis la BDD
    ''' </summary>
    Public Sub ReloadFromDatabase()
        ' Cleared first so rows removed from the table disappear. If the load throws, the
        ' dictionary is left empty or partly filled.
        Me.Clear()
        LoadFromDatabase()
    End Sub

#End Region 'Chargement & rechargement

End Class
End Namespace
