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
        _Code = info.GetString("Code")
    End Sub

#End Region 'Ctor

#Region "S�rialisation"

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("Code", _Code)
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
        ' The rows are read before the dictionary is cleared, and swapped in under a lock, so that
        ' it is not empty while the query runs and two reloads do not mix. Clearing drops the rows
        ' removed from the table.
        Dim rows = RefSigDiversCollection.Load(_Code)
        SyncLock Me
            Me.Clear()
            For Each v In rows
                MyBase.Add(v.ValParam, v)
            Next
        End SyncLock
    End Sub

#End Region 'Chargement & rechargement

End Class
End Namespace
