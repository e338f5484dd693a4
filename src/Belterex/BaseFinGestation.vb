Option Strict On
Option Explicit On
Option Infer Off
Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.Extensions
Imports GallaTor.TimeDateHelpers

Namespace Belterex

''' <summary>
''' Base for one end of gestation of a cow: the mother and the date the gestation ended. The row
''' fill is here, so FinGestation, FinGestationVosgienne and FinGestationDernierMois read the same
''' columns (CpMere, NumMere, DtFinGestation) whatever procedure returns the row.
''' </summary>
<Serializable()> _
Public MustInherit Class BaseFinGestation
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
    ''' The mother goes through WriteObject and can be Nothing; the date follows. The read order in
    ''' InternalDeserializeOwnedData must stay the same.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, "writer")
        MyBase.InternalSerializeOwnedData(writer, context)

        writer.WriteObject(Me._NumMere)
        writer.WriteOptimized(Me._DtFinGestation)
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, "reader")
        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._NumMere = CType(.ReadObject, IdentifiantBovin)
            Me._DtFinGestation = .ReadOptimizedDateOnly
        End With
    End Sub

#End Region

#Region " Propriétés de DataEntity "

    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            If (Me._NumMere IsNot Nothing) Then
                ' The date part uses ToShortDateString, so it follows the current culture.
                Return "{0} ({1})".ToFormatInvariant(Me._NumMere.ToString, Me._DtFinGestation.ToShortDateString)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' The mother is kept only when both country and number are present; otherwise it is Nothing.
    ''' A null end date gives the default DateOnly.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, "dRow")

        If Not dRow.IsNull("CpMere") AndAlso Not dRow.IsNull("NumMere") Then
            Me._NumMere = New IdentifiantBovin(dRow("CpMere").ToString, dRow("NumMere").ToString)
        Else
            Me._NumMere = Nothing
        End If
        Me._DtFinGestation = dRow.FromDB("DtFinGestation")
    End Sub

#End Region

#Region " Propriétés "

    Private _NumMere As IdentifiantBovin

    ''' <summary>
    ''' Numéro de la mère.
    ''' </summary>
    Public ReadOnly Property NumeroMere() As IdentifiantBovin
        Get
            Return Me._NumMere
        End Get
    End Property

    Private _DtFinGestation As DateOnly

    ''' <summary>
    ''' Date de fin de gestation.
    ''' </summary>
    Public ReadOnly Property DateFinGestation() As DateOnly
        Get
            Return Me._DtFinGestation
        End Get
    End Property

#End Region

End Class

End Namespace
