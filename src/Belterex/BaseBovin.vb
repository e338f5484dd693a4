' Abstract base for a bovine entity. It stores identity, name, sex, birth date and holding,
' working number, breed codes, parent identifiers, first-calving date and a genealogy, and leaves
' the genealogy loader and the last-IA and last-calving dates to subclasses. Subclasses set the
' private fields only through the protected Set* helpers, and most of these ignore empty input so
' an earlier value survives. The fast-serialization pair writes and reads every field in one
' shared order. The genealogy is loaded on first request through LoadGenealogie when none is held.
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Data.SqlServer

Namespace Belterex

    <Serializable()> _
    Public MustInherit Class BaseBovin
        Inherits GallaTor.Objets.Core.DataEntity

#Region " Fields "

        Private _NumBovin As IdentifiantBovin
        Private _Nom As String
        Private _Sexe As Sexe

        ''' <summary>
        ''' DateOnly fields hold DateOnly's default value (MinValue) until a setter runs, because
        ''' value types cannot be Nothing.
        ''' </summary>
        Private _DtNaiss As System.DateOnly
        Private _NumeroChepNais As IdentifiantCheptel
        Private _NumTravail As String
        Private _TypeRacialSujet As String

        Private _MereIPG As IdentifiantBovin
        Private _TypeRacialMere As String
        Private _PereIPG As IdentifiantBovin
        Private _TypeRacialPere As String
        Private _DtPremierVelage As DateOnly

        ''' <summary>
        ''' Cached genealogy; it stays Nothing until SetGenealogie, deserialization or the
        ''' Genealogie property sets it.
        ''' </summary>
        Private _Genealogie As BaseGenealogie

        ' Lactation lists
        Private _Loaded_Lactations As Boolean
        ''' <summary>
        ''' This flag-and-collection pair, like the milk-observation pair below, travels through
        ''' serialization together, and FillEntityFromDataRow resets the flag to False.
        ''' </summary>
        Private ReadOnly _Lactations As LactationCollection

        ' ObsLaitiere lists
        Private _Loaded_ObservationsLaitieres As Boolean
        Private ReadOnly _ObservationsLaitieres As ObservationLaitiereCollection

#End Region

#Region " Abstract methods "

        ''' <summary>
        ''' Called by the Genealogie getter with this animal's Numero, which is Nothing if
        ''' SetNumAnimal never received both parts.
        ''' </summary>
        Protected MustOverride Function LoadGenealogie(ByVal bov As IdentifiantBovin) As BaseGenealogie

#End Region

#Region " Constructors "

        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#End Region

#Region " Serialization "

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Sex is written as an Int32 and dates through WriteOptimized.
        ''' InternalDeserializeOwnedData must read each item with the matching typed reader in this
        ''' exact order, base data first.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteObject(Me._NumBovin)
            writer.WriteOptimized(Me._Nom)
            writer.WriteOptimized(CInt(Me._Sexe))

            writer.WriteOptimized(Me._DtNaiss)

            writer.WriteObject(Me._NumeroChepNais)
            writer.WriteOptimized(Me._NumTravail)
            writer.WriteOptimized(Me._TypeRacialSujet)

            writer.WriteObject(Me._MereIPG)
            writer.WriteOptimized(Me._TypeRacialMere)
            writer.WriteObject(Me._PereIPG)
            writer.WriteOptimized(Me._TypeRacialPere)
            writer.WriteOptimized(Me._DtPremierVelage)

            writer.WriteObject(Me._Genealogie)

            writer.Write(Me._Loaded_Lactations)
            writer.WriteObject(Me._Lactations)
            writer.Write(Me._Loaded_ObservationsLaitieres)
            writer.WriteObject(Me._ObservationsLaitieres)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                Me._NumBovin = DirectCast(.ReadObject(), IdentifiantBovin)
                Me._Nom = .ReadOptimizedString()
                ' Casts the integer back to Sexe, reversing the CInt used on write.
                Me._Sexe = DirectCast(.ReadOptimizedInt32(), Sexe)
                Me._DtNaiss = .ReadOptimizedDateOnly()
                Me._NumeroChepNais = DirectCast(.ReadObject(), IdentifiantCheptel)
                Me._NumTravail = .ReadOptimizedString()
                Me._TypeRacialSujet = .ReadOptimizedString()

                Me._MereIPG = DirectCast(.ReadObject(), IdentifiantBovin)
                Me._TypeRacialMere = .ReadOptimizedString()
                Me._PereIPG = DirectCast(.ReadObject(), IdentifiantBovin)
                Me._TypeRacialPere = .ReadOptimizedString()
                Me._DtPremierVelage = .ReadOptimizedDateOnly()

                Me._Genealogie = DirectCast(.ReadObject(), BaseGenealogie)

                Me._Loaded_Lactations = .ReadBoolean()
                ' These two reads consume the collection objects that InternalSerializeOwnedData
                ' wrote, so the reader stays aligned for the next Boolean; their results are not
                ' assigned to the readonly fields.
                .ReadObject()
                Me._Loaded_ObservationsLaitieres = .ReadBoolean()
                .ReadObject()
            End With
        End Sub

#End Region

#Region " IEntity Implementation "

        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                If Numero IsNot Nothing Then Return Numero.ToString
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Bovin"
            End Get
        End Property

        ''' <summary>
        ''' Only resets the lazy-load flags, so each fill or reload marks lactations and milk
        ''' observations as not loaded; every other field is set only through the protected Set*
        ''' helpers.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            Me._Loaded_Lactations = False
            Me._Loaded_ObservationsLaitieres = False
        End Sub

        Protected Sub SetNumAnimal(ByVal paysBovin As String, ByVal numBovin As String)
            ' And evaluates both tests, which does no harm here because IsNullOrEmpty accepts
            ' Nothing. The identifier is replaced only when both parts are non-empty, so ("FR",
            ' "") leaves the previous value, Nothing at first.
            If (Not String.IsNullOrEmpty(paysBovin) And Not String.IsNullOrEmpty(numBovin)) _
                Then Me._NumBovin = New IdentifiantBovin(paysBovin, numBovin)
        End Sub

        Protected Sub SetSexe(ByVal sex As String)
            If String.IsNullOrEmpty(sex) Then Exit Sub
            ' Matching ignores case and accepts letters or digits: "m" becomes "M" and gives Male,
            ' "2" gives Femelle, "X" gives NonDefini, while an empty or Nothing argument exits
            ' earlier and keeps the current value.
            Select Case sex.ToUpperInvariant
                Case "M", "1" : Me._Sexe = Sexe.Male
                Case "F", "2" : Me._Sexe = Sexe.Femelle
                Case Else : Me._Sexe = Sexe.NonDefini
            End Select
        End Sub

        Protected Sub SetNom(ByVal sNom As String)
            Me._Nom = sNom
        End Sub

        Protected Sub SetDateNaissance(ByVal dtNaiss As DateOnly)
            Me._DtNaiss = dtNaiss
        End Sub

        Protected Sub SetChepNaiss(ByVal paysChepNaiss As String, ByVal numChepNaiss As String)
            If (Not String.IsNullOrEmpty(paysChepNaiss) And Not String.IsNullOrEmpty(numChepNaiss)) _
                Then Me._NumeroChepNais = New IdentifiantCheptel(paysChepNaiss, numChepNaiss)
        End Sub

        Protected Sub SetNumTravail(ByVal numTrav As String)
            Me._NumTravail = numTrav
        End Sub

        Protected Sub SetTypeRacialSujet(ByVal typRac As String)
            ' Empty breed codes are ignored, unlike SetNom and SetNumTravail, which store whatever
            ' they receive, including Nothing.
            If Not String.IsNullOrEmpty(typRac) Then Me._TypeRacialSujet = typRac
        End Sub

        Protected Sub SetNumMere(ByVal paysMere As String, ByVal numMere As String)
            If (Not String.IsNullOrEmpty(paysMere) And Not String.IsNullOrEmpty(numMere)) _
                Then Me._MereIPG = New IdentifiantBovin(paysMere, numMere)
        End Sub

        Protected Sub SetTypeRacialMere(ByVal typRac As String)
            If Not String.IsNullOrEmpty(typRac) Then Me._TypeRacialMere = typRac
        End Sub

        Protected Sub SetNumPere(ByVal paysPere As String, ByVal numPere As String)
            If (Not String.IsNullOrEmpty(paysPere) And Not String.IsNullOrEmpty(numPere)) _
                Then Me._PereIPG = New IdentifiantBovin(paysPere, numPere)
        End Sub

        Protected Sub SetTypeRacialPere(ByVal typRac As String)
            If Not String.IsNullOrEmpty(typRac) Then Me._TypeRacialPere = typRac
        End Sub

        Protected Sub SetDatePremierVelage(ByVal dt As DateOnly)
            Me._DtPremierVelage = dt
        End Sub

        Protected Sub SetGenealogie(ByVal gen As BaseGenealogie)
            Me._Genealogie = gen
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property Numero() As IdentifiantBovin
            Get
                Return _NumBovin
            End Get
        End Property

        Public ReadOnly Property Nom() As String
            Get
                Return _Nom
            End Get
        End Property

        Public ReadOnly Property Sexe() As Lordaren.Elevage.Objets.Belterex.Sexe
            Get
                Return _Sexe
            End Get
        End Property

        Public ReadOnly Property DateNaissance() As System.DateOnly
            Get
                Return _DtNaiss
            End Get
        End Property

        Public ReadOnly Property NumeroCheptelNaissance() As IdentifiantCheptel
            Get
                Return _NumeroChepNais
            End Get
        End Property

        Public ReadOnly Property NumTravail() As String
            Get
                Return _NumTravail
            End Get
        End Property

        Public ReadOnly Property TypeRacialSujet() As Lordaren.Elevage.Objets.Belterex.Race
            Get
                ' The stored code is resolved through Race; an unknown or unset code yields
                ' Nothing rather than an exception.
                If Race.RaceExists(_TypeRacialSujet) Then Return Race.GetRace(_TypeRacialSujet)
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property MereIpg() As IdentifiantBovin
            Get
                Return _MereIPG
            End Get
        End Property

        Public ReadOnly Property TypeRacialMereIpg() As Race
            Get
                If Race.RaceExists(_TypeRacialMere) Then Return Race.GetRace(_TypeRacialMere)
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property PereIpg() As IdentifiantBovin
            Get
                Return _PereIPG
            End Get
        End Property

        Public ReadOnly Property TypeRacialPereIpg() As Race
            Get
                If Race.RaceExists(_TypeRacialPere) Then Return Race.GetRace(_TypeRacialPere)
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DatePremierVelage() As System.DateOnly
            Get
                Return _DtPremierVelage
            End Get
        End Property

        ''' <summary>
        ''' Gives an empty string when no identifier is set; otherwise IdentifiantBovin does the
        ''' formatting.
        ''' </summary>
        Public ReadOnly Property IdentifiantBovinFormatted() As String
            Get
                If Numero Is Nothing Then Return String.Empty
                Return Numero.IdentifiantBovinFormatted
            End Get
        End Property

        Public ReadOnly Property CheptelNaisseur() As Cheptel
            Get
                ' Not cached: every access calls Cheptel.Load with the birth-holding identifier,
                ' which is Nothing if SetChepNaiss never got both parts.
                Return Cheptel.Load(_NumeroChepNais)
            End Get
        End Property

        Public ReadOnly Property Genealogie() As BaseGenealogie
            Get
                ' Lazy load on first access. If LoadGenealogie returns Nothing, the cache stays
                ' Nothing and the next access tries again.
                If _Genealogie Is Nothing Then
                    _Genealogie = LoadGenealogie(Numero)
                End If
                Return _Genealogie
            End Get
        End Property

        ''' <summary>
        ''' Subclasses supply the last IA date and the last calving date; this class holds no field
        ''' for either.
        ''' </summary>
        Public MustOverride ReadOnly Property DateDerniereIA() As DateOnly

        Public MustOverride ReadOnly Property DateDernierVelage() As DateOnly

#End Region

    End Class

End Namespace
