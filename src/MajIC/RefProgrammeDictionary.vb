Imports System.Runtime.Serialization
Imports Lordaren.Data

Namespace MajIC
''' <summary>
''' Dictionnaire des programmes MAJIC de référence, indexé par identifiant.
''' Ces données sont globales pour tous les élevages.
''' </summary>
<Serializable> _
Public NotInheritable Class RefProgrammeDictionary
    Inherits Generic.Dictionary(Of String, RefProgramme)

    Private Sub New()
        MyBase.New()
    End Sub 'New

    Public Sub New(ByVal queryResult As IEnumerable(Of RefProgramme))
        MyBase.New()

        If queryResult Is Nothing Then
            Throw New ArgumentNullException("queryResult")
        End If

        For Each item As RefProgramme In queryResult
            ' Keys are IdProgramme with the default case-sensitive comparer. A duplicate
            ' identifier throws ArgumentException and a Nothing identifier throws
            ' ArgumentNullException, so construction is aborted.
            Me.Add(item.IdProgramme, item)
        Next
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub 'New

    ''' <summary>
    ''' Spécifie les données de sérialisation de l'objet
    ''' </summary>
    ''' <param name="info">Sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    <System.Security.SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

    ''' <summary>
    ''' Charger le dictionnaire
    ''' </summary>
    ''' <returns>Dictionnaire chargé</returns>
    ''' <remarks></remarks>
    Public Shared Function Load() As RefProgrammeDictionary
        ' When RefProgrammeCollection.Load returns Nothing, the constructor throws
        ' ArgumentNullException instead of giving an empty dictionary.
        Return New RefProgrammeDictionary(RefProgrammeCollection.Load())
    End Function 'Load

End Class 'RefProgrammeDictionary
End Namespace
