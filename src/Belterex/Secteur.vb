Imports GallaTor.Objets.Core
Imports Lordaren.Data
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports System.Security
Imports GallaTor.FastSerializer

Namespace Belterex

''' <summary>
''' Milk-recording (CL) sector and the agent (contrôleur) who works it. Lookups go through one
''' shared dictionary of every sector, keyed by the 3-character sector number.
''' </summary>
<Serializable()>
Public NotInheritable Class Secteur
    Inherits DataEntity
    Implements ICopyable(Of Secteur)

    Private _NumSecteur As String
    Private _NumControleur As String
    Private _NomControleur As String
    Private _NomFamille As String
    Private _Prenom As String

    Private Shared _DicSecteur As SecteurDictionary


#Region " Constructeurs "

#Region " Désérialisation "

    <SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

    ' Ce constructeur est utilisé avec la fonction de lazy loading, par exemple, avec SecteurDictionary
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

#End Region

#Region " Sérialisation fast "

    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        ' The write order must match InternalDeserializeOwnedData.
        MyBase.InternalSerializeOwnedData(writer, context)
        With writer
            .WriteOptimized(Me._NumSecteur)
            .WriteOptimized(Me._NumControleur)
            .WriteOptimized(Me._NomControleur)
            .WriteOptimized(Me._NomFamille)
            .WriteOptimized(Me._Prenom)
        End With
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            Me._NumSecteur = .ReadOptimizedString
            Me._NumControleur = .ReadOptimizedString
            Me._NomControleur = .ReadOptimizedString
            Me._NomFamille = .ReadOptimizedString
            Me._Prenom = .ReadOptimizedString
        End With
    End Sub

#End Region

#Region " Copy functions "

    Public Shadows Function Copy() As Secteur Implements ICopyable(Of Secteur).Copy
        Return CType(CopyCore(), Secteur)
    End Function

#End Region

#Region " Propriétés "

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return Me._NumSecteur & " (" & Me._NomControleur & ")"
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Secteur C.L"
        End Get
    End Property

#End Region

#Region " Implementation des abstract members "

    '.FillEntityFromDataRow implementation (constructeur pour le lazy loading)
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        ' ToString on a DBNull column gives String.Empty, so no field is Nothing after a fill.
        ' The sector number is the dictionary key and is trimmed so that "345 " finds "345".
        Me._NumSecteur = dRow("Secteur").ToString.Trim
        Me._NumControleur = dRow("Controleur").ToString.Trim
        Me._NomControleur = dRow("NomControleur").ToString.Trim
        Me._NomFamille = dRow("Nom").ToString.Trim
        Me._Prenom = dRow("Prenom").ToString.Trim
    End Sub

    ' Implémente la propriété abstraite ReloadDataRow
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ' Reloads the single sector row by number through ref.sp_get_CL_SECTEUR.
            Return ReadData(Me._NumSecteur)
        End Get
    End Property

#End Region

#Region " Propriétés liées à la base de données "

    ''' <summary>
    ''' Numéro du secteur (3 caractères).
    ''' </summary>
    Public ReadOnly Property NumeroSecteur As String
        Get
            Return Me._NumSecteur
        End Get
    End Property

    ''' <summary>
    ''' Numéro du contrôleur (agent CL) du secteur, as sent to the CL procedures in @Controleur
    ''' and @NAGENT.
    ''' </summary>
    Public ReadOnly Property NumeroControleur As String
        Get
            Return Me._NumControleur
        End Get
    End Property

    ''' <summary>
    ''' Nom court du contrôleur, sous la forme NOM Prénom (toutes les lettres en majuscule).
    ''' </summary>
    Public ReadOnly Property NomControleur As String
        Get
            Return Me._NomControleur
        End Get
    End Property

    ''' <summary>
    ''' Nom complet du contrôleur, sous la forme NOM FAMILLE Prénom (le nom de famille est en
    ''' majuscule). Either part may be missing; both missing give an empty string.
    ''' </summary>
    Public ReadOnly Property NomControleurComplet As String
        Get
            Return (Me._NomFamille.ToUpperInvariant & " " & Me._Prenom).Trim
        End Get
    End Property

    Private Shared ReadOnly Property Dictionary As SecteurDictionary
        Get
            ' The full sector list is loaded on first lookup and kept for the life of the process.
            ' An empty list, which is also what a failed read gives, is not kept, so the next
            ' lookup reads again.
            If Secteur._DicSecteur Is Nothing Then
                Dim dic As SecteurDictionary = SecteurDictionary.Load()
                If dic.Count = 0 Then Return dic
                Secteur._DicSecteur = dic
            End If
            Return Secteur._DicSecteur
        End Get
    End Property

    ''' <summary>
    ''' A null or empty number returns Nothing without loading the dictionary. An unknown number
    ''' also returns Nothing rather than throwing.
    ''' </summary>
    Public Shared Function GetSecteur(ByVal numeroSecteur As String) As Secteur
        If String.IsNullOrEmpty(numeroSecteur) Then
            Return Nothing
        Else
            Dim sect As Secteur = Nothing
            Return If(Secteur.Dictionary.TryGetValue(numeroSecteur.Trim, sect), sect, Nothing)
        End If
    End Function

    ''' <summary>
    ''' A null or empty number gives False without loading the dictionary.
    ''' </summary>
    Public Shared Function SecteurExists(ByVal numeroSecteur As String) As Boolean
        If String.IsNullOrEmpty(numeroSecteur) Then
            Return False
        Else
            Return Secteur.Dictionary.ContainsKey(numeroSecteur.Trim)
        End If
    End Function

    Private Shared Function ReadData(ByVal numeroSecteur As String) As DataRow
        Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                         "ref.sp_get_CL_SECTEUR",
                                                         {New SqlParameter("@Secteur", numeroSecteur)})
    End Function

#End Region

#Region " SecteurDictionary nested class "

    <Serializable()>
    Private NotInheritable Class SecteurDictionary
        Inherits Dictionary(Of String, Secteur)

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Add throws on a duplicate number, so two rows with the same Secteur make the whole
        ''' dictionary fail to load. A failed read (no table) gives an empty dictionary.
        ''' </summary>
        Public Sub New(ByVal queryResult As IEnumerable(Of Secteur))
            MyBase.New()
            If queryResult Is Nothing Then Return
            For Each sect As Secteur In queryResult
                Me.Add(sect.NumeroSecteur, sect)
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

        Public Shared Function Load() As SecteurDictionary
            Return New SecteurDictionary(SecteurCollection.Load())
        End Function

    End Class

#End Region

End Class

End Namespace
