' Specialises BasePeriodeConduiteCheptel without adding any stored field: serialization, row
' filling and copying all delegate to the base class. The type itself adds only its business
' label, a refusal to reload from the database, and a navigation property that loads the matching
' DetenteurVosgienne.
Imports Lordaren.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets.Core
Imports System.Runtime.Serialization
Imports System.Security
Imports GallaTor.FastSerializer

Namespace Belterex

<Serializable()> _
Public NotInheritable Class PeriodeConduiteCheptelVosgienne
    Inherits BasePeriodeConduiteCheptel
    Implements ICopyable(Of PeriodeConduiteCheptelVosgienne)

#Region " Constructeurs "

#Region " D�s�rialisation "

    <SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' The deserialization constructor is private, so only the serialization runtime, through
    ''' reflection, uses it.
    ''' </summary>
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
    ''' Writes nothing beyond the base data, and there is no matching read override, so the base
    ''' class handles both directions. A field added to this class would need a write here and a
    ''' read in the same order.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        MyBase.InternalSerializeOwnedData(writer, context)
    End Sub

#End Region

#Region " Copy functions "

    ''' <summary>
    ''' Shadows the base Copy so that it returns the concrete type; CType throws
    ''' InvalidCastException if CopyCore produces any other type.
    ''' </summary>
    Public Shadows Function Copy() As PeriodeConduiteCheptelVosgienne Implements ICopyable(Of PeriodeConduiteCheptelVosgienne).Copy
        Return CType(CopyCore(), PeriodeConduiteCheptelVosgienne)
    End Function

#End Region

#Region " Propri�t�s "

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "P�riode de conduite d'un cheptel Vosgienne"
        End Get
    End Property

#End Region

#Region " Implementation des abstract members "

    '.FillEntityFromDataRow implementation (constructeur pour le lazy loading)
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.FillEntityFromDataRow(dRow, rowPosition)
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

    Public ReadOnly Property Detenteur As DetenteurVosgienne
        Get
            ' Loads the holder again on every access, with nothing cached, using the PaysDetenteur
            ' and NumDetenteur held by the base class.
            Return DetenteurVosgienne.Load(Me.PaysDetenteur, Me.NumDetenteur)
        End Get
    End Property

#End Region

End Class

End Namespace
