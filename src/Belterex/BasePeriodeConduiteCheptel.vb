' Describes a period linking a herd to a holder: the herd identifier, the holder's country and
' number, and start and end dates. FillEntityFromDataRow builds these from a row, falling back to
' Nothing or empty strings for null columns. The serializer overrides write and read them in one
' order after the base data. Reloading is refused, and the Cheptel property loads the full herd on
' demand.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Extensions
Imports GallaTor.TimeDateHelpers

Namespace Belterex

<Serializable()>
Public MustInherit Class BasePeriodeConduiteCheptel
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
    ''' Writes herd, holder country, holder number, start date and end date in that order.
    ''' InternalDeserializeOwnedData reads them back in exactly that order.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, "writer")
        MyBase.InternalSerializeOwnedData(writer, context)
        writer.WriteObject(Me._NumeroCheptel)
        writer.WriteOptimized(Me._CpDetenteur)
        writer.WriteOptimized(Me._NumDetenteur)
        writer.WriteOptimized(Me._DtDebut)
        writer.WriteOptimized(Me._DtFin)
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, "reader")
        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            Me._NumeroCheptel = CType(.ReadObject(), IdentifiantCheptel)
            Me._CpDetenteur = .ReadOptimizedString
            Me._NumDetenteur = .ReadOptimizedString
            Me._DtDebut = .ReadOptimizedDateOnly
            Me._DtFin = .ReadOptimizedDateOnly

        End With
    End Sub

#End Region

#Region " Propriétés de DataEntity "

    ''' <summary>
    ''' The ?. operator keeps a missing herd identifier from throwing. Concatenating Nothing gives
    ''' an empty string, leaving only a space and the start date in parentheses. The date part
    ''' follows the current culture.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            Return Me._NumeroCheptel?.ToString & " (" & Me._DtDebut.ToShortDateString & ")"
        End Get
    End Property

#End Region

#Region " Mise en oeuvre DataEntity "

    ''' <summary>
    ''' The herd identifier needs both PaysCheptel and NumCheptel; if either is null it stays
    ''' Nothing. Holder fields fall back to empty strings, and both dates go through FromDB.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, "dRow")

        'Numéro de cheptel
        Me._NumeroCheptel = If(Not dRow.IsNull("PaysCheptel") And Not dRow.IsNull("NumCheptel"), _
                                    New IdentifiantCheptel(dRow("PaysCheptel").ToString, dRow("NumCheptel").ToString), Nothing)

        'Pays Détenteur
        Me._CpDetenteur = If(Not dRow.IsNull("PaysDetenteur"), dRow("PaysDetenteur").ToString(), String.Empty)

        'Numéro Détenteur
        Me._NumDetenteur = If(Not dRow.IsNull("NumDetenteur"), dRow("NumDetenteur").ToString(), String.Empty)

        'Date de début de période de conduite
        Me._DtDebut = dRow.FromDB("DtDebut")

        'Date de fin de période de conduite
        Me._DtFin = dRow.FromDB("DtFin")
    End Sub

    ''' <summary>
    ''' Reloading is refused through ThrowNoReloadSupportException; the Return Nothing is only
    ''' reached if that call returns.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            Me.ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

#End Region

#Region " Propriétés "

    Private _NumeroCheptel As IdentifiantCheptel

    Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    ''' <summary>
    ''' Loads the herd through Cheptel.Load on every access, and nothing is cached. The identifier
    ''' passed is Nothing when either herd column was null.
    ''' </summary>
    Public ReadOnly Property Cheptel() As Cheptel
        Get
            Return Cheptel.Load(Me._NumeroCheptel)
        End Get
    End Property

    Private _CpDetenteur As String

    Public ReadOnly Property PaysDetenteur() As String
        Get
            Return Me._CpDetenteur
        End Get
    End Property

    Private _NumDetenteur As String

    Public ReadOnly Property NumDetenteur() As String
        Get
            Return Me._NumDetenteur
        End Get
    End Property

    Private _DtDebut As DateOnly

    Public ReadOnly Property DateDebutConduite() As DateOnly
        Get
            Return Me._DtDebut
        End Get
    End Property

    Private _DtFin As DateOnly

    Public ReadOnly Property DateFinConduite() As DateOnly
        Get
            Return Me._DtFin
        End Get
    End Property

#End Region

End Class

End Namespace
