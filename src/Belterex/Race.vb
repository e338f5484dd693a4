' Represents one Race reference entry: code, label, gestation length and two production types. One
' production type is derived from a TYRACE letter and the other is read directly as a
' TypeProduction value. Entries are filled from DataRows or the fast serializer, and can reload
' their row from ref.sp_get_V_RACE by code. GetRace and RaceExists share a private RaceDictionary
' keyed by code; it is built lazily from RaceCollection.Load(False) on first lookup and never
' cleared by this class. A public constructor and ToutesRaces create the XX pseudo-entry, which
' EstToutesRaces recognises by its code.
Imports GallaTor.Objets.Core
Imports Lordaren.Core.Data
Imports GallaTor.Data.SqlServer
Imports Lordaren.Data
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports System.Security
Imports GallaTor.FastSerializer

Namespace Belterex

<Serializable()>
Public NotInheritable Class Race
    Inherits DataEntity
    Implements ICopyable(Of Race)

    ''' <summary>
    ''' Code reserved for the pseudo-entry that ToutesRaces builds and EstToutesRaces tests.
    ''' </summary>
    Private Const _CODE_TOUTES_RACES As String = "XX"

    Private _CodeRace As String
    Private _LibRace As String
    Private _DureeGestation As Short
    Private _TypeProdSIG As TypeProduction
    Private _TypeProd67 As TypeProduction

    ''' <summary>
    ''' Shared by every Race; it is filled on first access to Dictionary, and no member of this
    ''' class sets it back to Nothing.
    ''' </summary>
    Private Shared _DicRace As RaceDictionary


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

    ' Ce constructeur est utilis� avec la fonction de lazy loading, par exemple, avec RefDictionary
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

#End Region

#Region " S�rialisation fast "

    ''' <summary>
    ''' Enums are written as Int32 and cast back on read. Field order and types must match
    ''' InternalDeserializeOwnedData exactly, for example DureeGestation as Int16.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        MyBase.InternalSerializeOwnedData(writer, context)
        With writer
            .WriteOptimized(Me._CodeRace)
            .WriteOptimized(Me._LibRace)
            .WriteOptimized(Me._DureeGestation)
            .WriteOptimized(CInt(Me._TypeProdSIG))
            .WriteOptimized(CInt(Me._TypeProd67))
        End With
    End Sub
    Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            Me._CodeRace = .ReadOptimizedString
            Me._LibRace = .ReadOptimizedString
            Me._DureeGestation = .ReadOptimizedInt16
            Me._TypeProdSIG = CType(.ReadOptimizedInt32, TypeProduction)
            Me._TypeProd67 = CType(.ReadOptimizedInt32, TypeProduction)
        End With
    End Sub

#End Region

#Region " Copy functions "

    Public Shadows Function Copy() As Race Implements ICopyable(Of Race).Copy
        Return CType(CopyCore(), Race)
    End Function

#End Region

#Region " Constructeur sp�cial pour 'toutes races' "

    ''' <summary>
    ''' Used for entries that do not come from the database, such as ToutesRaces. It sets only the
    ''' code and label, leaving DureeGestation at 0 and both production types at the enum's default
    ''' value.
    ''' </summary>
    Public Sub New(ByVal codeRace As String, ByVal libelle As String)
        Me._CodeRace = codeRace
        Me._LibRace = libelle
    End Sub

#End Region

#Region " Propri�t�s "

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            Return Me._CodeRace & " (" & Me._LibRace & ")"
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Race bovine"
        End Get
    End Property

#End Region

#Region " Implementation des abstract members "

    '.FillEntityFromDataRow implementation (constructeur pour le lazy loading)
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        Me._CodeRace = dRow("CORABO").ToString
        Me._LibRace = dRow("LIBELO").ToString
        ' A null DUGEST becomes 0, so a gestation length of 0 cannot be told apart from a missing
        ' value.
        Me._DureeGestation = If(dRow.IsNull("DUGEST"), 0S, CType(dRow("DUGEST"), Short))
        ' TYRACE mapping: null gives NonDefini, "V" gives Viande, "M" gives Mixte, and any other
        ' non-null text, even an empty string, gives Laitier.
        If Not dRow.IsNull("TYRACE") Then
            Select Case dRow("TYRACE").ToString
                Case "V"
                    Me._TypeProdSIG = TypeProduction.Viande
                Case "M"
                    Me._TypeProdSIG = TypeProduction.Mixte
                Case Else
                    Me._TypeProdSIG = TypeProduction.Laitier
            End Select
        Else
            Me._TypeProdSIG = TypeProduction.NonDefini
        End If
        ' There is no null branch here: the TypeProduction column must hold a value that converts
        ' to the enum, or the cast throws.
        Me._TypeProd67 = CType(dRow("TypeProduction"), TypeProduction)
    End Sub

    ' Impl�mente la propri�t� abstraite ReloadDataRow
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ' Re-queries the single row by the stored code, so the code must already be set.
            Return ReadData(Me._CodeRace)
        End Get
    End Property

#End Region

#Region " Propri�t�s li�es � la base de donn�es "

    Public ReadOnly Property CodeRace As String
        Get
            Return Me._CodeRace
        End Get
    End Property

    Public ReadOnly Property Libelle As String
        Get
            Return Me._LibRace
        End Get
    End Property

    Public ReadOnly Property LibelleDetaille As String
        Get
            Return Me._CodeRace & " - " & Me._LibRace
        End Get
    End Property

    Public ReadOnly Property TypeProductionSig As TypeProduction
        Get
            Return Me._TypeProdSIG
        End Get
    End Property

    Public ReadOnly Property TypeProductionEde67 As TypeProduction
        Get
            Return Me._TypeProd67
        End Get
    End Property

    Public ReadOnly Property DureeGestation As Short
        Get
            Return Me._DureeGestation
        End Get
    End Property

    ''' <summary>
    ''' Only the two listed codes count as not pure. Every other value returns True, including
    ''' Nothing, an empty code and the XX pseudo-code.
    ''' </summary>
    Public ReadOnly Property EstRacePure As Boolean
        Get
            Select Case Me._CodeRace
                Case "00", "39"
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property

    Public ReadOnly Property EstToutesRaces As Boolean
        Get
            ' Compares by code rather than by reference, because ToutesRaces builds a new object
            ' on every access.
            Return Me._CodeRace = Race._CODE_TOUTES_RACES
        End Get
    End Property

    Private Shared ReadOnly Property Dictionary As RaceDictionary
        Get
            ' The first lookup pays for the full load; every later lookup reuses the same
            ' dictionary.
            If Race._DicRace Is Nothing Then Race._DicRace = RaceDictionary.Load()
            Return Race._DicRace
        End Get
    End Property

    ''' <summary>
    ''' A Nothing or empty code returns Nothing without loading the dictionary. Lookup uses an
    ''' exact, case-sensitive key, because RaceDictionary is built with the default string comparer.
    ''' </summary>
    Public Shared Function GetRace(ByVal code As String) As Race
        If String.IsNullOrEmpty(code) Then
            Return Nothing
        Else
            Return If(Race.Dictionary.ContainsKey(code), Race.Dictionary(code), Nothing)
        End If
    End Function

    ''' <summary>
    ''' Mirrors GetRace: a Nothing or empty code gives False before any dictionary load.
    ''' </summary>
    Public Shared Function RaceExists(ByVal code As String) As Boolean
        If String.IsNullOrEmpty(code) Then
            Return False
        Else
            Return Race.Dictionary.ContainsKey(code)
        End If
    End Function

    Private Shared Function ReadData(ByVal code As String) As DataRow
        Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                         "ref.sp_get_V_RACE",
                                                         {New SqlParameter("@CORABO", code)})
    End Function

#End Region

#Region " Sp�cifique ''toutes races'' "

    ''' <summary>
    ''' Returns a fresh instance on each access; it is not taken from the dictionary.
    ''' </summary>
    Public Shared ReadOnly Property ToutesRaces As Race
        Get
            Return New Race(Race._CODE_TOUTES_RACES, "[Toutes races]")
        End Get
    End Property

#End Region

#Region " RaceDictionary nested class "

    <Serializable()> _
    Private NotInheritable Class RaceDictionary
        Inherits Dictionary(Of String, Race)

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Adds each Race under its CodeRace. Add throws ArgumentException on a duplicate code and
        ''' ArgumentNullException on a Nothing code, so the source must hold unique, non-null codes.
        ''' </summary>
        Public Sub New(ByVal queryResult As IEnumerable(Of Race))
            MyBase.New()
            For Each rc As Race In queryResult
                Me.Add(rc.CodeRace, rc)
            Next
        End Sub

#Region " D�s�rialisation "

        <SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

        ''' <summary>
        ''' Called only from the lazy Race.Dictionary getter; it materialises the whole
        ''' RaceCollection into the dictionary in one pass.
        ''' </summary>
        Public Shared Function Load() As RaceDictionary
            Return New RaceDictionary(RaceCollection.Load(False))
        End Function

    End Class

#End Region

End Class

End Namespace
