Imports GallaTor.Objets.Core
Imports System.Runtime.Serialization
Imports System.Security
Imports GallaTor.FastSerializer
Imports GallaTor.TimeDateHelpers

Namespace Belterex

''' <summary>
''' A sheep/goat marking code (indicatif) assigned to a herd for a period. Rows come from
''' belterex.sp_getcol_INDICATIF_OC through IndicatifOvinCaprinCollection.
''' </summary>
<Serializable()>
Public NotInheritable Class IndicatifOvinCaprin
    Inherits DataEntity
    Implements ICopyable(Of IndicatifOvinCaprin)

    Private _NumeroCheptel As IdentifiantCheptel

    Private _Indicatif As String

    Private _DtDebAff,
            _DtFinAff As DateOnly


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

    ' Ce constructeur est utilisé avec la fonction de lazy loading
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

#End Region

#Region " Sérialisation fast "

    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        ' The write order must match InternalDeserializeOwnedData exactly: herd id, code, start
        ' date, end date.
        MyBase.InternalSerializeOwnedData(writer, context)
        With writer
            .WriteObject(Me._NumeroCheptel)
            .WriteOptimized(Me._Indicatif)
            .WriteOptimized(Me._DtDebAff)
            .WriteOptimized(Me._DtFinAff)
        End With
    End Sub
    Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            Me._NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
            Me._Indicatif = .ReadOptimizedString
            Me._DtDebAff = .ReadOptimizedDateOnly
            Me._DtFinAff = .ReadOptimizedDateOnly
        End With
    End Sub

#End Region

#Region " Copy functions "

    Public Shadows Function Copy() As IndicatifOvinCaprin Implements ICopyable(Of IndicatifOvinCaprin).Copy
        Return CType(CopyCore(), IndicatifOvinCaprin)
    End Function

#End Region

#Region " Propriétés "

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return Me._Indicatif & " - " & Me._NumeroCheptel.ToString & " (" & Me._DtDebAff.ToShortDateString & ")"
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Indicatif ovin/caprin d'un cheptel"
        End Get
    End Property

#End Region

#Region " Implementation des abstract members "

    '.FillEntityFromDataRow implementation (constructeur pour le lazy loading)
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        ' ToString turns a DBNull column into an empty string, so a missing country or number
        ' gives an identifier with empty parts rather than an error.
        Me._NumeroCheptel = New IdentifiantCheptel(dRow("CpCheptel").ToString, dRow("Cheptel").ToString)

        Me._Indicatif = dRow("Indicatif").ToString.Trim
        Me._DtDebAff = DateOnlyHelper.FromDB(dRow, "TDDebAff")
        ' A NULL end date gives Nothing: the code is still assigned to the herd.
        Me._DtFinAff = DateOnlyHelper.FromDB(dRow, "TDFinAff")
    End Sub

    ' Implémente la propriété abstraite ReloadDataRow
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

#End Region

#Region " Propriétés liées à la base de données "

    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    Public ReadOnly Property Indicatif As String
        Get
            Return Me._Indicatif
        End Get
    End Property

    Public ReadOnly Property DateDebutAffectation As DateOnly
        Get
            Return Me._DtDebAff
        End Get
    End Property

    Public ReadOnly Property DateFinAffectation As DateOnly
        Get
            Return Me._DtFinAff
        End Get
    End Property

    Public ReadOnly Property EstActif As Boolean
        Get
            ' For DateOnly, Nothing is the default value, 01/01/0001. The code counts as active
            ' only while its end date holds that value, the rule Cheptel.IndicatifOvinCaprinActif
            ' applies.
            Return Me._DtFinAff = Nothing
        End Get
    End Property

    Public ReadOnly Property Cheptel As Cheptel
        Get
            ' Each access runs a new database load of the herd.
            Return Cheptel.Load(Me._NumeroCheptel)
        End Get
    End Property

#End Region

End Class

End Namespace
