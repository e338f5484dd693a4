Imports System.Runtime.Serialization
Imports System.Security

Namespace Belterex

''' <summary>
''' The values of one SIG parameter list, keyed by ValParam. Unlike the DictionarySpecialized
''' singletons, each Load reads the list again and returns a new dictionary; the caller keeps it.
''' </summary>
<Serializable()>
Public NotInheritable Class RefSigDiversDictionary
    Inherits Dictionary(Of String, RefSigDivers)

    ''' <summary>
    ''' Add throws on a duplicate value, so two rows with the same ValParam make the whole
    ''' dictionary fail to load. A Nothing query result gives an empty dictionary.
    ''' </summary>
    Public Sub New(ByVal queryResult As IEnumerable(Of RefSigDivers))
        MyBase.New()
        If queryResult Is Nothing Then Return
        For Each v As RefSigDivers In queryResult
            Me.Add(v.ValParam, v)
        Next
    End Sub

#Region " Désérialisation "

    <SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

    ''' <summary>
    ''' Reads the list filed under code (for example "COESPE") through RefSigDiversCollection.
    ''' </summary>
    Public Shared Function Load(ByVal code As String) As RefSigDiversDictionary
        Return New RefSigDiversDictionary(RefSigDiversCollection.Load(code))
    End Function

End Class

End Namespace
