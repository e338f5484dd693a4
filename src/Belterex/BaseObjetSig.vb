' Carries five fields common to one family of rows: timestamp fields named for creation and
' update, an organisation code, a site code and a deletion flag. FillEntityFromDataRow reads them
' with direct conversions. The serializer overrides store them after the base data and read them
' back in the same order.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers

Namespace Belterex

<Serializable()> _
Public MustInherit Class BaseObjetSig
    Inherits DataEntity

#Region " Constructeurs "

    Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region " Sérialisation "

    ''' <summary>
    ''' Writes five values in a fixed order. The two DateTime fields use the optimized DateTime
    ''' overload, unlike the DateOnly fields of the sibling entities. The flag is written with plain
    ''' Write to match ReadBoolean.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, "writer")
        MyBase.InternalSerializeOwnedData(writer, context)
        With writer
            .WriteOptimized(Me._DtCreation)
            .WriteOptimized(Me._DtMiseAJour)
            .WriteOptimized(Me._CodeOrganismeCollecteur)
            .WriteOptimized(Me._CodeSite)
            .Write(Me._CodeSuppression)
        End With
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, "reader")
        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            Me._DtCreation = .ReadOptimizedDateTime()
            Me._DtMiseAJour = .ReadOptimizedDateTime()
            Me._CodeOrganismeCollecteur = .ReadOptimizedString()
            Me._CodeSite = .ReadOptimizedString()
            Me._CodeSuppression = .ReadBoolean()
        End With
    End Sub

#End Region

#Region " Mise en oeuvre DataEntity "

    ''' <summary>
    ''' Has no null handling: CDate and CBool throw InvalidCastException when DCRE, DMAJ or COSU is
    ''' DBNull, so those columns must always hold a value. COOC and COSI use ToString, so a DBNull
    ''' there becomes an empty string.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, "dRow")

        Me._DtCreation = CDate(dRow("DCRE"))
        Me._DtMiseAJour = CDate(dRow("DMAJ"))
        Me._CodeOrganismeCollecteur = dRow("COOC").ToString
        Me._CodeSite = dRow("COSI").ToString
        ' CBool accepts a Boolean, the text True or False, or a number or numeric text (zero is
        ' False, any other value True). Other text throws.
        Me._CodeSuppression = CBool(dRow("COSU"))

    End Sub

#End Region

#Region " Propriétés "

    Private _DtCreation As DateTime

    Public ReadOnly Property DateCreationSig() As DateTime
        Get
            Return Me._DtCreation
        End Get
    End Property

    Private _DtMiseAJour As DateTime

    Public ReadOnly Property DateMiseAJourSig() As DateTime
        Get
            Return Me._DtMiseAJour
        End Get
    End Property

    Private _CodeOrganismeCollecteur As String

    Public ReadOnly Property CodeOrganismeCollecteurSig() As String
        Get
            Return Me._CodeOrganismeCollecteur
        End Get
    End Property

    Private _CodeSite As String

    Public ReadOnly Property CodeSiteSig() As String
        Get
            Return Me._CodeSite
        End Get
    End Property

    Private _CodeSuppression As Boolean

    Public ReadOnly Property CodeSuppressionSig() As Boolean
        Get
            Return Me._CodeSuppression
        End Get
    End Property

#End Region

End Class

End Namespace
