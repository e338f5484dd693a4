Option Strict On
Option Explicit On
Option Infer Off
Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core

Namespace Belterex

''' <summary>
''' Base for the genealogy of one animal: the animal, its race, its genetic mother and sire, the
''' two initial races, the names, and the maternal grandsire. It has no row fill of its own;
''' derived classes read their row and set fields through the protected setters.
''' </summary>
<Serializable()> _
Public MustInherit Class BaseGenealogie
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
    ''' Written after the base data and before the fields of the derived class, which call MyBase
    ''' first. The four identifiers go through WriteObject and can be Nothing. The read order in
    ''' InternalDeserializeOwnedData must stay the same, field for field.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, "writer")
        MyBase.InternalSerializeOwnedData(writer, context)

        writer.WriteObject(Me._NumAnimal)
        writer.WriteOptimized(Me._RaceSujet)
        writer.WriteObject(Me._NumMereGen)
        writer.WriteObject(Me._NumPereGen)
        writer.WriteOptimized(Me._RaceInit1)
        writer.WriteOptimized(Me._RaceInit2)
        writer.WriteOptimized(Me._NomMereGen)
        writer.WriteOptimized(Me._NomPereGen)
        writer.WriteOptimized(Me._Nom)
        writer.WriteObject(Me._NumGrandPereMat)
        writer.WriteOptimized(Me._NomGrandPereMat)
    End Sub

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, "reader")
        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._NumAnimal = CType(.ReadObject, IdentifiantBovin)
            Me._RaceSujet = .ReadOptimizedString
            Me._NumMereGen = CType(.ReadObject, IdentifiantBovin)
            Me._NumPereGen = CType(.ReadObject, IdentifiantBovin)
            Me._RaceInit1 = .ReadOptimizedString
            Me._RaceInit2 = .ReadOptimizedString
            Me._NomMereGen = .ReadOptimizedString
            Me._NomPereGen = .ReadOptimizedString
            Me._Nom = .ReadOptimizedString
            Me._NumGrandPereMat = CType(.ReadObject, IdentifiantBovin)
            Me._NomGrandPereMat = .ReadOptimizedString
        End With
    End Sub

#End Region

#Region " Propriétés de DataEntity "

    ''' <summary>
    ''' The animal's identifier, or an empty string when it was never set.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            If Me._NumAnimal IsNot Nothing Then
                Return Me._NumAnimal.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property

#End Region

#Region " Fonctions partagées "

    ''' <summary>
    ''' An identifier only when both parts are non-empty, Nothing otherwise, so a half number is
    ''' never stored and a setter called with empty strings clears the previous value.
    ''' </summary>
    Private Shared Function NewIdentifiant(ByVal codePays As String, ByVal numero As String) As IdentifiantBovin
        If String.IsNullOrEmpty(codePays) OrElse String.IsNullOrEmpty(numero) Then Return Nothing
        Return New IdentifiantBovin(codePays, numero)
    End Function

    ''' <summary>
    ''' The breed of a code, looked up on every read. An empty or unknown code gives Nothing.
    ''' </summary>
    Private Shared Function GiveRace(ByVal code As String) As Race
        If Race.RaceExists(code) Then
            Return Race.GetRace(code)
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region " Propriétés "

    Private _NumAnimal As IdentifiantBovin

    Protected Sub SetNumAnimal(ByVal codePays As String, ByVal numero As String)
        Me._NumAnimal = NewIdentifiant(codePays, numero)
    End Sub

    ''' <summary>
    ''' Numéro de l'animal.
    ''' </summary>
    Public ReadOnly Property Numero() As IdentifiantBovin
        Get
            Return Me._NumAnimal
        End Get
    End Property

    Private _RaceSujet As String

    Protected Sub SetRaceSujet(ByVal code As String)
        Me._RaceSujet = code
    End Sub

    ''' <summary>
    ''' Race du sujet, or Nothing when its code is empty or unknown.
    ''' </summary>
    Public ReadOnly Property RaceSujet() As Race
        Get
            Return GiveRace(Me._RaceSujet)
        End Get
    End Property

    Private _NumMereGen As IdentifiantBovin

    Protected Sub SetNumMereGen(ByVal codePays As String, ByVal numero As String)
        Me._NumMereGen = NewIdentifiant(codePays, numero)
    End Sub

    ''' <summary>
    ''' Numéro de la mère génétique, or Nothing when unknown.
    ''' </summary>
    Public ReadOnly Property MereGenetique() As IdentifiantBovin
        Get
            Return Me._NumMereGen
        End Get
    End Property

    Private _NumPereGen As IdentifiantBovin

    Protected Sub SetNumPereGen(ByVal codePays As String, ByVal numero As String)
        Me._NumPereGen = NewIdentifiant(codePays, numero)
    End Sub

    ''' <summary>
    ''' Numéro du père génétique, or Nothing when unknown.
    ''' </summary>
    Public ReadOnly Property PereGenetique() As IdentifiantBovin
        Get
            Return Me._NumPereGen
        End Get
    End Property

    Private _RaceInit1 As String

    Protected Sub SetRaceInit1(ByVal code As String)
        Me._RaceInit1 = code
    End Sub

    ''' <summary>
    ''' Race initiale 1 (race de la mère), or Nothing when its code is empty or unknown.
    ''' </summary>
    Public ReadOnly Property RaceInitiale1() As Race
        Get
            Return GiveRace(Me._RaceInit1)
        End Get
    End Property

    Private _RaceInit2 As String

    Protected Sub SetRaceInit2(ByVal code As String)
        Me._RaceInit2 = code
    End Sub

    ''' <summary>
    ''' Race initiale 2 (race du père), or Nothing when its code is empty or unknown.
    ''' </summary>
    Public ReadOnly Property RaceInitiale2() As Race
        Get
            Return GiveRace(Me._RaceInit2)
        End Get
    End Property

    Private _NomMereGen As String

    Protected Sub SetNomMereGen(ByVal nom As String)
        Me._NomMereGen = nom
    End Sub

    ''' <summary>
    ''' Nom de la mère génétique. An empty string when it was never set, which happens in the
    ''' Vosges genealogy when the mother is not found.
    ''' </summary>
    Public ReadOnly Property NomMereGenetique() As String
        Get
            Return If(Me._NomMereGen, String.Empty)
        End Get
    End Property

    Private _NomPereGen As String

    Protected Sub SetNomPereGen(ByVal nom As String)
        Me._NomPereGen = nom
    End Sub

    ''' <summary>
    ''' Nom du père génétique, or an empty string.
    ''' </summary>
    Public ReadOnly Property NomPereGenetique() As String
        Get
            Return If(Me._NomPereGen, String.Empty)
        End Get
    End Property

    Private _Nom As String

    Protected Sub SetNom(ByVal nom As String)
        Me._Nom = nom
    End Sub

    ''' <summary>
    ''' Nom de l'animal, or an empty string.
    ''' </summary>
    Public ReadOnly Property Nom() As String
        Get
            Return If(Me._Nom, String.Empty)
        End Get
    End Property

    Private _NumGrandPereMat As IdentifiantBovin

    Protected Sub SetNumGrandPereMat(ByVal codePays As String, ByVal numero As String)
        Me._NumGrandPereMat = NewIdentifiant(codePays, numero)
    End Sub

    ''' <summary>
    ''' Numéro du grand-père maternel, or Nothing when unknown.
    ''' </summary>
    Public ReadOnly Property GrandPereMaternel() As IdentifiantBovin
        Get
            Return Me._NumGrandPereMat
        End Get
    End Property

    Private _NomGrandPereMat As String

    Protected Sub SetNomGrandPereMat(ByVal nom As String)
        Me._NomGrandPereMat = nom
    End Sub

    ''' <summary>
    ''' Nom du grand-père maternel, or an empty string.
    ''' </summary>
    Public ReadOnly Property NomGrandPereMaternel() As String
        Get
            Return If(Me._NomGrandPereMat, String.Empty)
        End Get
    End Property

#End Region

End Class

End Namespace
