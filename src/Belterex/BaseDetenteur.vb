Option Strict On
Option Explicit On
Option Infer Off
Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.Domain.Entities

Namespace Belterex

''' <summary>
''' Base for a holder (détenteur) of herds: its country and number, and its address with mail.
''' The row fill is here, so Detenteur (belterex.sp_get_DETENTEUR) and DetenteurVosgienne
''' (belterex.sp_get_V_RVG_Detenteur) read the same columns.
''' </summary>
<Serializable()> _
Public MustInherit Class BaseDetenteur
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
    ''' Written after the base data and before the fields of the derived class, in the order
    ''' InternalDeserializeOwnedData reads them: country, number, address.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, "writer")
        MyBase.InternalSerializeOwnedData(writer, context)

        writer.WriteOptimized(Me._PaysDetenteur)
        writer.WriteOptimized(Me._NumDetenteur)
        writer.WriteObject(Me._MyAdresse)
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, "reader")
        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._PaysDetenteur = .ReadOptimizedString
            Me._NumDetenteur = .ReadOptimizedString
            Me._MyAdresse = CType(.ReadObject, SimpleAdresse)
        End With
    End Sub

#End Region

#Region " Propriétés de DataEntity "

    ''' <summary>
    ''' Country and number separated by one space, for example "FR 067123456".
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            Return Me._PaysDetenteur & " " & Me._NumDetenteur
        End Get
    End Property

    ''' <summary>
    ''' Every nullable column becomes an empty string. A new address is built on each fill, so a
    ''' reload replaces every field.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, "dRow")

        ' The key columns have no null check; a DBNull becomes an empty string through ToString.
        Me._PaysDetenteur = dRow("PaysDetenteur").ToString
        Me._NumDetenteur = dRow("NumDetenteur").ToString

        Me._MyAdresse = New SimpleAdresse()
        Me._MyAdresse.SetCivil(GiveString(dRow, "Civil"))
        Me._MyAdresse.SetNom(GiveString(dRow, "Nom"))
        Me._MyAdresse.SetAdresse1(GiveString(dRow, "Adresse"))
        Me._MyAdresse.SetAdresse2(GiveString(dRow, "Adresse2"))
        Me._MyAdresse.SetCPostal(GiveString(dRow, "CPostal"))
        Me._MyAdresse.SetCommune(GiveString(dRow, "Commune"))
        Me._MyAdresse.SetTel1(GiveString(dRow, "Tel1"))
        Me._MyAdresse.SetTel2(GiveString(dRow, "Tel2"))
        Me._MyAdresse.SetFax(GiveString(dRow, "Fax"))
        Me._MyAdresse.SetMail(GiveString(dRow, "Mail"))
    End Sub

    Private Shared Function GiveString(ByVal dRow As DataRow, ByVal column As String) As String
        If dRow.IsNull(column) Then Return String.Empty
        Return dRow(column).ToString
    End Function

#End Region

#Region " Propriétés "

    Private _PaysDetenteur As String

    ''' <summary>
    ''' Code pays du détenteur.
    ''' </summary>
    Public ReadOnly Property PaysDetenteur() As String
        Get
            Return Me._PaysDetenteur
        End Get
    End Property

    Private _NumDetenteur As String

    ''' <summary>
    ''' Numéro du détenteur.
    ''' </summary>
    Public ReadOnly Property NumeroDetenteur() As String
        Get
            Return Me._NumDetenteur
        End Get
    End Property

    Private _MyAdresse As SimpleAdresse

    ''' <summary>
    ''' Civilité et nom du détenteur.
    ''' </summary>
    Public ReadOnly Property NomComplet() As String
        Get
            Return Me._MyAdresse.NomComplet
        End Get
    End Property

    ''' <summary>
    ''' Commune du détenteur.
    ''' </summary>
    Public ReadOnly Property Commune() As String
        Get
            Return Me._MyAdresse.Commune
        End Get
    End Property

    ''' <summary>
    ''' Adresse électronique du détenteur, or an empty string.
    ''' </summary>
    Public ReadOnly Property Mail() As String
        Get
            Return Me._MyAdresse.Mail
        End Get
    End Property

    ''' <summary>
    ''' A copy of the holder's address, with the holder's country, or "FR" when it has none.
    ''' </summary>
    Public Function ToAdresse() As IAdresse
        If String.IsNullOrEmpty(Me._PaysDetenteur) Then Return Me._MyAdresse.ToAdresse
        Return Me._MyAdresse.ToAdresse(Me._PaysDetenteur)
    End Function

#End Region

End Class

End Namespace
