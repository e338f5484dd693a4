' Holds one lactation record of an animal as a read-only entity. FillEntityFromDataRow copies a
' database row into private fields, and the two Internal*OwnedData overrides write and read the
' same fields with the fast binary serializer. Most properties only return a field; Race, Cheptel
' and Ref305TA look up or compute a value on every access. The write and read methods must keep
' the same field order, so a field added to one must be added at the same position in the other.
' Null columns become empty strings, zero, Nothing or a zero Departement.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports GallaTor.TimeDateHelpers

Namespace Belterex

''' <summary>
''' MustInherit, so only derived classes are created. Both constructors only forward to DataEntity:
''' one builds from a data row, the other serves standard .NET serialization.
''' </summary>
<Serializable()> _
Public MustInherit Class BaseLactation
    Inherits DataEntity

#Region " Constructeurs "

    Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Only forwards to the base, so this override adds none of the lactation fields to
    ''' SerializationInfo.
    ''' </summary>
    <SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region " Sérialisation "

    ''' <summary>
    ''' Writes the base data first, then each field in a fixed order that
    ''' InternalDeserializeOwnedData reads back one for one. Reordering, adding or removing a write
    ''' without the matching read shifts every following value. Each field's static type picks the
    ''' Write overload, and the reader must use the matching Read call.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, "writer")
        MyBase.InternalSerializeOwnedData(writer, context)
        writer.WriteObject(Me._NumeroBovin)
        writer.WriteOptimized(Me._Nom)
        writer.WriteOptimized(Me._Race)
        writer.WriteOptimized(Me._NumUL)
        ' _NumLact is a Byte written with plain Write, which ReadByte matches on the read side.
        writer.Write(Me._NumLact)
        writer.WriteOptimized(Me._CauseNonQualif)
        writer.WriteOptimized(Me._Qualif)
        writer.WriteOptimized(Me._Duree)
        writer.WriteOptimized(Me._BrutLait)
        writer.WriteOptimized(Me._BrutMG)
        writer.WriteOptimized(Me._BrutMP)
        writer.WriteOptimized(Me._BrutTB)
        writer.WriteOptimized(Me._BrutTP)
        writer.WriteOptimized(Me._BrutMSU)
        writer.WriteOptimized(Me._Ref305Lait)
        writer.WriteOptimized(Me._Ref305MP)
        writer.WriteOptimized(Me._Ref305LG)
        writer.WriteOptimized(Me._Ref305TB)
        writer.WriteOptimized(Me._Ref305TP)
        writer.WriteOptimized(Me._Ref305MSU)
        writer.WriteOptimized(Me._DtVelage)
        writer.WriteOptimized(Me._DtTarieCalc)
        writer.WriteOptimized(Me._DtTarieDecl)
        writer.WriteOptimized(Me._NomPere)
        writer.WriteObject(Me._NumeroCheptel)
        ' The enum is stored as its Integer value, and the read side casts it back. Bas_Rhin
        ' therefore round-trips as the same underlying number.
        writer.WriteOptimized(CInt(Me._Departement))
        writer.WriteOptimized(Me._DtNaissance)

    End Sub

    ''' <summary>
    ''' Reads in exactly the order InternalSerializeOwnedData wrote, and each Read must match the
    ''' Write overload's type. For example, _Duree and _BrutTB are Short and are read with
    ''' ReadOptimizedInt16, while _BrutLait is Integer and is read with ReadOptimizedInt32.
    ''' </summary>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, "reader")
        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            Me._NumeroBovin = CType(.ReadObject(), IdentifiantBovin)
            Me._Nom = .ReadOptimizedString()
            Me._Race = .ReadOptimizedString()
            Me._NumUL = .ReadOptimizedString()
            Me._NumLact = .ReadByte()
            Me._CauseNonQualif = .ReadOptimizedString()
            Me._Qualif = .ReadOptimizedString()
            Me._Duree = .ReadOptimizedInt16()
            Me._BrutLait = .ReadOptimizedInt32()
            Me._BrutMG = .ReadOptimizedInt32()
            Me._BrutMP = .ReadOptimizedInt32()
            Me._BrutTB = .ReadOptimizedInt16()
            Me._BrutTP = .ReadOptimizedInt16()
            Me._BrutMSU = .ReadOptimizedInt32()
            Me._Ref305Lait = .ReadOptimizedInt32()
            Me._Ref305MP = .ReadOptimizedInt32()
            Me._Ref305LG = .ReadOptimizedInt32()
            Me._Ref305TB = .ReadOptimizedInt16()
            Me._Ref305TP = .ReadOptimizedInt16()
            Me._Ref305MSU = .ReadOptimizedInt32()
            Me._DtVelage = .ReadOptimizedDateOnly()
            Me._DtTarieCalc = .ReadOptimizedDateOnly()
            Me._DtTarieDecl = .ReadOptimizedDateOnly()
            Me._NomPere = .ReadOptimizedString()
            Me._NumeroCheptel = CType(.ReadObject(), IdentifiantCheptel)
            Me._Departement = CType(.ReadOptimizedInt32(), Departement)
            Me._DtNaissance = .ReadOptimizedDateOnly()
        End With
    End Sub

#End Region

#Region " Propriétés de DataEntity "

    ''' <summary>
    ''' Builds a label from the animal identifier followed by " Lact:" and the lactation number as
    ''' formatted by ToNumberString. With no animal identifier it returns an empty string, even when
    ''' the lactation number is set.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            If (Me._NumeroBovin IsNot Nothing) Then
                Return "{0} Lact:{1}".ToFormatInvariant(Me._NumeroBovin, Me._NumLact.ToNumberString)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maps columns to fields, and each nullable column falls back to an empty string, zero or
    ''' Nothing. Every named column must exist in the table. CByte throws OverflowException outside
    ''' 0 to 255, and CShort throws it outside -32768 to 32767.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, "dRow")
        ' The animal identifier needs both Pays and Bovin. If either is null the field stays
        ' Nothing, which also makes IdentiteEntiteMetier return an empty string.
        Me._NumeroBovin = If(Not dRow.IsNull("Pays") And Not dRow.IsNull("Bovin"), _
                                    New IdentifiantBovin(dRow("Pays").ToString, dRow("Bovin").ToString), Nothing)
        Me._Nom = If(Not dRow.IsNull("NomBovi"), dRow("NomBovi").ToString(), String.Empty)
        Me._Race = If(Not dRow.IsNull("Race"), dRow("Race").ToString(), String.Empty)
        Me._NumUL = If(Not dRow.IsNull("UL"), dRow("UL").ToString(), String.Empty)
        Me._NumLact = If(Not dRow.IsNull("NuLact"), CByte(dRow("NuLact")), CByte(0))
        Me._CauseNonQualif = If(Not dRow.IsNull("CaNoQu"), dRow("CaNoQu").ToString(), String.Empty)
        Me._Qualif = If(Not dRow.IsNull("TyQuLa"), dRow("TyQuLa").ToString(), String.Empty)
        Me._Duree = If(Not dRow.IsNull("DuLact"), CShort(dRow("DuLact")), CShort(0))
        Me._BrutLait = If(Not dRow.IsNull("LaToLa"), CInt(dRow("LaToLa")), 0)
        Me._BrutMG = If(Not dRow.IsNull("MGToLa"), CInt(dRow("MGToLa")), 0)
        Me._BrutMP = If(Not dRow.IsNull("MPToLa"), CInt(dRow("MPToLa")), 0)
        Me._BrutTB = If(Not dRow.IsNull("TBTOLA"), CShort(dRow("TBTOLA")), CShort(0))
        Me._BrutTP = If(Not dRow.IsNull("TPToLa"), CShort(dRow("TPToLa")), CShort(0))
        Me._BrutMSU = If(Not dRow.IsNull("MSUToLa"), CInt(dRow("MSUToLa")), 0)
        Me._Ref305Lait = If(Not dRow.IsNull("LA305L"), CInt(dRow("LA305L")), 0)
        ' Ref305LG is filled from the MG305L column.
        Me._Ref305LG = If(Not dRow.IsNull("MG305L"), CInt(dRow("MG305L")), 0)
        Me._Ref305MP = If(Not dRow.IsNull("MP305L"), CInt(dRow("MP305L")), 0)
        Me._Ref305TB = If(Not dRow.IsNull("TB305L"), CShort(dRow("TB305L")), CShort(0))
        Me._Ref305TP = If(Not dRow.IsNull("TP305L"), CShort(dRow("TP305L")), CShort(0))
        Me._Ref305MSU = If(Not dRow.IsNull("MSU305"), CInt(dRow("MSU305")), 0)
        ' Dates go through the FromDB extension rather than an IsNull test like the other columns.
        Me._DtVelage = dRow.FromDB("Velage")
        Me._DtTarieCalc = dRow.FromDB("DaTariss1")
        Me._NomPere = If(Not dRow.IsNull("NomPere"), dRow("NomPere").ToString(), String.Empty)
        ' The herd identifier is always built with country code "FR"; only the herd number comes
        ' from the row.
        Me._NumeroCheptel = If(Not dRow.IsNull("Cheptel"), New IdentifiantCheptel("FR", dRow("Cheptel").ToString()), Nothing)
        Me._DtTarieDecl = dRow.FromDB("DaTaDe")
        ' The column is compared as text, so an integer 67 and the string "67" both map to
        ' Bas_Rhin. Only "67" and "68" are recognised. Any other text, such as " 67" with a space,
        ' leaves the enum at 0, and so does a null column.
        If Not dRow.IsNull("Departement") Then
            Select Case dRow("Departement").ToString
                Case "67" : Me._Departement = Departement.Bas_Rhin
                Case "68" : Me._Departement = Departement.Haut_Rhin
                Case Else : Me._Departement = CType(0, Departement)
            End Select
        Else
            Me._Departement = CType(0, Departement)
        End If
        Me._DtNaissance = dRow.FromDB("DtNaissance")
    End Sub

#End Region

#Region " Propriétés "

    Private _NumeroBovin As IdentifiantBovin

    Public ReadOnly Property NumeroAnimal() As IdentifiantBovin
        Get
            Return Me._NumeroBovin
        End Get
    End Property

    Private _Nom As String

    Public ReadOnly Property NomBovin() As String
        Get
            Return Me._Nom
        End Get
    End Property

    Private _Race As String

    ''' <summary>
    ''' Resolves the stored race code on every call. A code for which RaceExists is False gives
    ''' Nothing instead of calling GetRace.
    ''' </summary>
    Public ReadOnly Property Race() As Race
        Get
            If (Race.RaceExists(Me._Race)) Then
                Return Race.GetRace(Me._Race)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private _NumUL As String

    Public ReadOnly Property NumUniteLait() As String
        Get
            Return Me._NumUL
        End Get
    End Property

    Private _NumLact As Byte

    Public ReadOnly Property NumLactation() As Byte
        Get
            Return Me._NumLact
        End Get
    End Property

    Private _CauseNonQualif As String

    Public ReadOnly Property CauseNonQualification() As String
        Get
            Return Me._CauseNonQualif
        End Get
    End Property

    Private _Qualif As String

    Public ReadOnly Property Qualification() As String
        Get
            Return Me._Qualif
        End Get
    End Property

    Private _Duree As Short

    Public ReadOnly Property Duree() As Short
        Get
            Return Me._Duree
        End Get
    End Property

    Private _BrutLait As Integer

    Public ReadOnly Property BrutLait() As Integer
        Get
            Return Me._BrutLait
        End Get
    End Property

    Private _BrutMG As Integer

    Public ReadOnly Property BrutMG() As Integer
        Get
            Return Me._BrutMG
        End Get
    End Property

    Private _BrutMP As Integer

    Public ReadOnly Property BrutMP() As Integer
        Get
            Return Me._BrutMP
        End Get
    End Property

    Private _BrutTB As Short

    Public ReadOnly Property BrutTB() As Short
        Get
            Return Me._BrutTB
        End Get
    End Property

    Private _BrutTP As Short

    Public ReadOnly Property BrutTP() As Short
        Get
            Return Me._BrutTP
        End Get
    End Property

    Private _BrutMSU As Integer

    Public ReadOnly Property BrutMsu() As Integer
        Get
            Return Me._BrutMSU
        End Get
    End Property

    Private _Ref305Lait As Integer

    Public ReadOnly Property Ref305Lait() As Integer
        Get
            Return Me._Ref305Lait
        End Get
    End Property

    Private _Ref305MP As Integer

    Public ReadOnly Property Ref305MP() As Integer
        Get
            Return Me._Ref305MP
        End Get
    End Property

    Private _Ref305LG As Integer

    Public ReadOnly Property Ref305LG() As Integer
        Get
            Return Me._Ref305LG
        End Get
    End Property

    Private _Ref305TB As Short

    Public ReadOnly Property Ref305TB() As Short
        Get
            Return Me._Ref305TB
        End Get
    End Property

    Private _Ref305TP As Short

    Public ReadOnly Property Ref305TP() As Short
        Get
            Return Me._Ref305TP
        End Get
    End Property

    ''' <summary>
    ''' Derived and neither stored nor serialized: Ref305TP times 1.05, rounded to a whole number,
    ''' so 300 gives 315. CShort throws OverflowException when the rounded result exceeds 32767,
    ''' which happens once Ref305TP is above 31207.
    ''' </summary>
    Public ReadOnly Property Ref305TA() As Short
        Get
            Return CShort(Math.Round(Me._Ref305TP * 1.05, 0))
        End Get
    End Property

    Private _Ref305MSU As Integer

    Public ReadOnly Property Ref305Msu() As Integer
        Get
            Return Me._Ref305MSU
        End Get
    End Property

    Private _DtVelage As DateOnly

    Public ReadOnly Property DateVelage() As DateOnly
        Get
            Return Me._DtVelage
        End Get
    End Property

    Private _DtTarieCalc As DateOnly

    Public ReadOnly Property DateTarissementCalculee() As DateOnly
        Get
            Return Me._DtTarieCalc
        End Get
    End Property

    Private _DtTarieDecl As DateOnly

    Public ReadOnly Property DateTarissementDeclaree() As DateOnly
        Get
            Return Me._DtTarieDecl
        End Get
    End Property

    Private _NomPere As String

    Public ReadOnly Property NomPere() As String
        Get
            Return Me._NomPere
        End Get
    End Property

    Private _NumeroCheptel As IdentifiantCheptel

    Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    Private _Departement As Departement

    Public ReadOnly Property Departement() As Departement
        Get
            Return Me._Departement
        End Get
    End Property

    Private _DtNaissance As DateOnly

    Public ReadOnly Property DateNaissance() As DateOnly
        Get
            Return Me._DtNaissance
        End Get
    End Property

    ''' <summary>
    ''' Calls Cheptel.Load with the stored identifier on every access, and this class caches
    ''' nothing. _NumeroCheptel is Nothing when the Cheptel column was null.
    ''' </summary>
    Public ReadOnly Property Cheptel() As Cheptel
        Get
            Return Cheptel.Load(Me._NumeroCheptel)
        End Get
    End Property

#End Region

End Class

End Namespace
