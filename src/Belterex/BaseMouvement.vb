' Holds an animal movement: entry and exit dates with cause codes, plus a herd, a buyer herd and a
' seller herd, each herd with a label. Derived classes fill the fields through the protected Set
' methods. The two Internal*OwnedData overrides write and read the fields in one fixed order.
' Cause codes are kept as raw strings and resolved to CauseEntree and CauseSortie objects on each
' access. Herd contact details come through the abstract LoadCoordonneesCheptel. Reloading from a
' data row is refused.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Domain.Entities
Imports GallaTor.Extensions
Imports GallaTor.TimeDateHelpers

Namespace Belterex

''' <summary>
''' Subclasses must implement LoadCoordonneesCheptel and call the Set methods to populate the
''' fields. This class has no FillEntityFromDataRow override of its own.
''' </summary>
<Serializable()> _
Public MustInherit Class BaseMouvement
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
    ''' Writes after the base data in the order animal, herd, entry date and code, exit date and
    ''' code, then the seller herd and its label, then the buyer herd and its label.
    ''' InternalDeserializeOwnedData must read them in this same order, with seller before buyer.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, "writer")
        MyBase.InternalSerializeOwnedData(writer, context)

        writer.WriteObject(Me._NumBovin)
        writer.WriteObject(Me._NumeroCheptel)
        writer.WriteOptimized(Me._DtEntree)
        writer.WriteOptimized(Me._CauseEntree)
        writer.WriteOptimized(Me._DtSortie)
        writer.WriteOptimized(Me._CauseSortie)

        writer.WriteObject(Me._NumeroCheptVendeur)
        writer.WriteOptimized(Me._LibCheptVendeur)
        writer.WriteObject(Me._NumeroCheptAcheteur)
        writer.WriteOptimized(Me._LibCheptAcheteur)

    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, "reader")
        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._NumBovin = CType(.ReadObject, IdentifiantBovin)
            Me._NumeroCheptel = CType(.ReadObject, IdentifiantCheptel)
            Me._DtEntree = .ReadOptimizedDateOnly
            Me._CauseEntree = .ReadOptimizedString
            Me._DtSortie = .ReadOptimizedDateOnly
            Me._CauseSortie = .ReadOptimizedString
            Me._NumeroCheptVendeur = CType(.ReadObject, IdentifiantCheptel)
            Me._LibCheptVendeur = .ReadOptimizedString
            Me._NumeroCheptAcheteur = CType(.ReadObject, IdentifiantCheptel)
            Me._LibCheptAcheteur = .ReadOptimizedString
        End With

    End Sub

#End Region

#Region " Propriétés de DataEntity "

    ''' <summary>
    ''' Combines the animal identifier with the entry date in parentheses. The format call is
    ''' invariant, but ToShortDateString uses the current culture, so the date part still varies
    ''' with culture. Without an animal identifier the result is empty.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            If (Me._NumBovin IsNot Nothing) Then
                Return "{0} ({1})".ToFormatInvariant(Me._NumBovin.ToString, Me._DtEntree.ToShortDateString)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reloading is refused: ThrowNoReloadSupportException runs first, and the Return is only
    ''' reached if that call returns without throwing.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            Me.ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

#End Region

#Region " Propriétés "

    ''' <summary>
    ''' Assigns only when both parts are non-empty. Otherwise the field keeps its current value,
    ''' which is Nothing if it was never set, so empty input never clears an earlier identifier.
    ''' SetCheptel, SetCheptAcheteur and SetCheptVendeur follow the same rule.
    ''' </summary>
    Protected Sub SetNumAnimal(ByVal paysBovin As String, ByVal numBovin As String)
        If Not String.IsNullOrEmpty(paysBovin) And Not String.IsNullOrEmpty(numBovin) Then
            Me._NumBovin = New IdentifiantBovin(paysBovin, numBovin)
        End If
    End Sub

    Private _NumBovin As IdentifiantBovin

    Public ReadOnly Property NumeroBovin() As IdentifiantBovin
        Get
            Return Me._NumBovin
        End Get
    End Property

    Protected Sub SetCheptel(ByVal paysCheptel As String, ByVal numCheptel As String)
        If Not String.IsNullOrEmpty(paysCheptel) And Not String.IsNullOrEmpty(numCheptel) Then
            Me._NumeroCheptel = New IdentifiantCheptel(paysCheptel, numCheptel)
        End If
    End Sub

    Private _NumeroCheptel As IdentifiantCheptel

    Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    Protected Sub SetDateEntree(ByVal dt As DateOnly)
        Me._DtEntree = dt
    End Sub

    Private _DtEntree As DateOnly

    Public ReadOnly Property DateEntree() As DateOnly
        Get
            Return Me._DtEntree
        End Get
    End Property

    Protected Sub SetCauseEntree(ByVal cause As String)
        ' Stores the code as given, including Nothing or an empty string; GetCauseEntree decides
        ' what that resolves to.
        Me._CauseEntree = cause
    End Sub

    Private _CauseEntree As String

    ''' <summary>
    ''' Resolves the stored code through CauseEntree.GetCauseEntree on every access. CodeCauseEntree
    ''' returns the raw code without the lookup.
    ''' </summary>
    Public ReadOnly Property CauseEntree() As CauseEntree
        Get
            Return CauseEntree.GetCauseEntree(Me._CauseEntree)
        End Get
    End Property

    Public ReadOnly Property LibelleCauseEntree() As String
        Get
            ' Reads the CauseEntree property twice, so the lookup runs twice. A code that resolves
            ' to Nothing gives an empty label.
            If (Me.CauseEntree IsNot Nothing) Then
                Return Me.CauseEntree.Libelle
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property CodeCauseEntree() As String
        Get
            Return Me._CauseEntree
        End Get
    End Property

    Protected Sub SetDateSortie(ByVal dt As DateOnly)
        Me._DtSortie = dt
    End Sub

    Private _DtSortie As DateOnly

    Public ReadOnly Property DateSortie() As DateOnly
        Get
            Return Me._DtSortie
        End Get
    End Property

    Protected Sub SetCauseSortie(ByVal cause As String)
        Me._CauseSortie = cause
    End Sub

    Private _CauseSortie As String

    ''' <summary>
    ''' Same pattern as CauseEntree, using CauseSortie.GetCauseSortie on each access and
    ''' CodeCauseSortie for the raw code.
    ''' </summary>
    Public ReadOnly Property CauseSortie() As CauseSortie
        Get
            Return CauseSortie.GetCauseSortie(Me._CauseSortie)
        End Get
    End Property

    Public ReadOnly Property LibelleCauseSortie() As String
        Get
            If Me.CauseSortie IsNot Nothing Then
                Return Me.CauseSortie.Libelle
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property CodeCauseSortie() As String
        Get
            Return Me._CauseSortie
        End Get
    End Property

    Protected Sub SetCheptAcheteur(ByVal paysCheptel As String, ByVal numCheptel As String)
        If Not String.IsNullOrEmpty(paysCheptel) And Not String.IsNullOrEmpty(numCheptel) Then
            Me._NumeroCheptAcheteur = New IdentifiantCheptel(paysCheptel, numCheptel)
        End If
    End Sub

    Private _NumeroCheptAcheteur As IdentifiantCheptel

    Public ReadOnly Property NumeroCheptelAcheteur() As IdentifiantCheptel
        Get
            Return Me._NumeroCheptAcheteur
        End Get
    End Property

    Protected Sub SetNomAcheteur(ByVal nom As String)
        Me._LibCheptAcheteur = nom
    End Sub

    Private _LibCheptAcheteur As String

    Public ReadOnly Property LibelleAcheteur() As String
        Get
            Return Me._LibCheptAcheteur
        End Get
    End Property

    Protected Sub SetCheptVendeur(ByVal paysCheptel As String, ByVal numCheptel As String)
        If Not String.IsNullOrEmpty(paysCheptel) And Not String.IsNullOrEmpty(numCheptel) Then
            Me._NumeroCheptVendeur = New IdentifiantCheptel(paysCheptel, numCheptel)
        End If
    End Sub

    Private _NumeroCheptVendeur As IdentifiantCheptel

    Public ReadOnly Property NumeroCheptelVendeur() As IdentifiantCheptel
        Get
            Return Me._NumeroCheptVendeur
        End Get
    End Property

    Protected Sub SetNomVendeur(ByVal nom As String)
        Me._LibCheptVendeur = nom
    End Sub

    Private _LibCheptVendeur As String

    Public ReadOnly Property LibelleVendeur() As String
        Get
            Return Me._LibCheptVendeur
        End Get
    End Property

    ''' <summary>
    ''' Delegates formatting to the identifier and returns an empty string when no animal was set.
    ''' </summary>
    Public ReadOnly Property IdentifiantBovinFormatted() As String
        Get
            If Me._NumBovin IsNot Nothing Then
                Return Me._NumBovin.IdentifiantBovinFormatted()
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Calls the subclass's LoadCoordonneesCheptel only when a herd number exists, so
    ''' implementations never receive Nothing through this property. A new call is made on each
    ''' access.
    ''' </summary>
    Public ReadOnly Property CoordonneesCheptel() As IAdresse
        Get
            If Me._NumeroCheptel Is Nothing Then
                Return Nothing
            Else
                Return Me.LoadCoordonneesCheptel(Me._NumeroCheptel)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each subclass implements this to load the address for a herd. CoordonneesCheptel calls it
    ''' only with a non-Nothing identifier.
    ''' </summary>
    Protected MustOverride Function LoadCoordonneesCheptel(ByVal chep As IdentifiantCheptel) As IAdresse

#End Region

End Class

End Namespace
