' Holds one production period: a Cheptel identifier, a species code with its label, and start and
' end dates. Values arrive either from a DataRow through FillEntityFromDataRow or from the fast
' serializer, whose write and read methods must keep the same field order. The species label is
' resolved once, at fill time, in a shared, lazily loaded RefSigDiversDictionary that
' ResetReferences discards. The entity refuses reloads, and its Cheptel property loads the owning
' Cheptel on each access.
Imports GallaTor.Objets.Core
Imports System.Runtime.Serialization
Imports System.Security
Imports Lordaren.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.TimeDateHelpers

Namespace Belterex

''' <summary>
''' A herd's production period for one species. Rows come from belterex.sp_getcol_PRD through
''' PeriodeProductionCollection.
''' </summary>
<Serializable()>
Public NotInheritable Class PeriodeProduction
    Inherits DataEntity
    Implements ICopyable(Of PeriodeProduction)

    Private _NumeroCheptel As IdentifiantCheptel

    Private _Espece,
            _LibEspece As String

    Private _DtDebPr,
            _DtFinPr As DateOnly

    ''' <summary>
    ''' Shared by all instances; EspeceDictionary loads it on first use.
    ''' </summary>
    Private Shared _DicEspece As RefSigDiversDictionary


#Region " Constructeurs "

#Region " D�s�rialisation "

    <SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

    ' Ce constructeur est utilis� avec la fonction de lazy loading
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

#End Region

#Region " S�rialisation fast "

    ''' <summary>
    ''' This order is the wire format: identifier, species code, label, start date, end date.
    ''' InternalDeserializeOwnedData reads in exactly this order, so a change to one side must be
    ''' mirrored on the other.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        MyBase.InternalSerializeOwnedData(writer, context)
        With writer
            .WriteObject(Me._NumeroCheptel)
            .WriteOptimized(Me._Espece)
            .WriteOptimized(Me._LibEspece)
            .WriteOptimized(Me._DtDebPr)
            .WriteOptimized(Me._DtFinPr)
        End With
    End Sub
    Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            ' The identifier was written with WriteObject, so ReadObject returns it as an object,
            ' and DirectCast expects an IdentifiantCheptel.
            Me._NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)

            Me._Espece = .ReadOptimizedString
            Me._LibEspece = .ReadOptimizedString

            Me._DtDebPr = .ReadOptimizedDateOnly
            Me._DtFinPr = .ReadOptimizedDateOnly
        End With
    End Sub

#End Region

#Region " Copy functions "

    Public Shadows Function Copy() As PeriodeProduction Implements ICopyable(Of PeriodeProduction).Copy
        Return CType(CopyCore(), PeriodeProduction)
    End Function

#End Region

#Region " Propri�t�s "

    ''' <summary>
    ''' Built from the identifier text followed by the start date in parentheses, using the current
    ''' culture's short date format.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return Me._NumeroCheptel.ToString & " (" & Me._DtDebPr.ToShortDateString & ")"
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "P�riode de production d'un cheptel"
        End Get
    End Property

#End Region

#Region " Implementation des abstract members "

    '.FillEntityFromDataRow implementation (constructeur pour le lazy loading)
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        ' Column values go through ToString, so a DBNull in CpCheptel or Cheptel becomes an empty
        ' string instead of throwing.
        Me._NumeroCheptel = New IdentifiantCheptel(dRow("CpCheptel").ToString, dRow("Cheptel").ToString)

        Me._Espece = dRow("Espece").ToString
        ' The label is looked up now and stored on the entity, so a later ResetReferences does not
        ' change the label of entities already filled. The species code must have an entry in the
        ' dictionary.
        Me._LibEspece = PeriodeProduction.EspeceDictionary(Me._Espece).LibParam
        Me._DtDebPr = DateOnlyHelper.FromDB(dRow, "TDDebPr")
        Me._DtFinPr = DateOnlyHelper.FromDB(dRow, "TDFinPr")
    End Sub

    ' Impl�mente la propri�t� abstraite ReloadDataRow
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ' The Return only gives the getter a code path; the refusal to reload comes from
            ' ThrowNoReloadSupportException.
            ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

#End Region

#Region " Propri�t�s li�es � la base de donn�es "

    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    Public ReadOnly Property Espece As String
        Get
            Return Me._Espece
        End Get
    End Property

    Public ReadOnly Property LibelleEspece As String
        Get
            Return Me._LibEspece
        End Get
    End Property

    Public ReadOnly Property DateDebutProduction As DateOnly
        Get
            Return Me._DtDebPr
        End Get
    End Property

    Public ReadOnly Property DateFinProduction As DateOnly
        Get
            Return Me._DtFinPr
        End Get
    End Property

    Public ReadOnly Property EstActif As Boolean
        Get
            ' Compares with Nothing, which is DateOnly's default value; the period counts as
            ' active only while its end date holds that default.
            Return Me._DtFinPr = Nothing
        End Get
    End Property

    Public ReadOnly Property Cheptel As Cheptel
        Get
            ' Loads a Cheptel on every access; nothing is cached on this entity.
            Return Cheptel.Load(Me._NumeroCheptel)
        End Get
    End Property

    ' Propri�t� partag�e de la dictionnary _DicEspece
    Public Shared ReadOnly Property EspeceDictionary As RefSigDiversDictionary
        Get
            ' Lazy initialisation: the first access loads the dictionary with the key COESPE, and
            ' later accesses reuse it until ResetReferences clears it.
            If PeriodeProduction._DicEspece Is Nothing Then PeriodeProduction._DicEspece = RefSigDiversDictionary.Load("COESPE")
            Return PeriodeProduction._DicEspece
        End Get
    End Property

    ''' <summary>
    ''' Forces the next EspeceDictionary access to reload; labels already stored in existing
    ''' entities stay as they were.
    ''' </summary>
    Public Shared Sub ResetReferences()
        PeriodeProduction._DicEspece = Nothing
    End Sub

#End Region

End Class

End Namespace
