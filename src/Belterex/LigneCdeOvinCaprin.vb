' Holds one sheep/goat order line mapped column by column from a DataRow: herd identifier,
' manufacturer file, order type and subtype, tag country and number, quantity, three dates,
' product, specification, colour code, pair flag and manufacturer name. FillEntityFromDataRow sets
' the sixteen fields, and the fast serializer writes and reads the same sixteen in one fixed
' order. Reload is refused, so the row it was built from is its only data source. Several derived
' properties split or format the tag number, but only when the tag country is "FR".
Imports GallaTor
Imports Lordaren.Elevage
Imports System.Runtime.Serialization
Imports System.Security
Imports GallaTor.Extensions
Imports GallaTor.TimeDateHelpers

Namespace Belterex

    ''' <summary>
    ''' Sealed; both constructors are private, and the class has no factory of its own.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class LigneCdeOvinCaprin
        Inherits GallaTor.Objets.Core.DataEntity
        Implements GallaTor.Objets.Core.ICopyable(Of LigneCdeOvinCaprin)

        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#Region "Serialisation"

        ''' <summary>
        ''' Field order must match InternalDeserializeOwnedData exactly. Strings, the integer and
        ''' the DateOnly values use the optimized writers, which are paired with the ReadOptimized
        ''' calls on the other side.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            With writer
                ' The herd identifier is an object, so it goes through WriteObject rather than an
                ' optimized primitive writer.
                .WriteObject(_NumeroCheptel)
                .WriteOptimized(_NumFichierFabricant)
                .WriteOptimized(_TypeCommande)
                .WriteOptimized(_SousTypeCommande)
                .WriteOptimized(_PaysRepere)
                .WriteOptimized(_NumRepere)
                .WriteOptimized(_PaysOrigine)
                .WriteOptimized(_Quantite)
                .WriteOptimized(_DtSaisie)
                .WriteOptimized(_DtValidation)
                .WriteOptimized(_LibProduit)
                .WriteOptimized(_CdC)
                .WriteOptimized(_DtExpedition)
                .WriteOptimized(_CodCoul)
                ' Paire uses plain Write, which is matched by ReadBoolean.
                .Write(_Paire)
                .WriteOptimized(_NomFab)
            End With
        End Sub

        ''' <summary>
        ''' Reads the sixteen fields in the written order. A mismatch in type or position shifts
        ''' every later field.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
                _NumFichierFabricant = .ReadOptimizedString
                _TypeCommande = .ReadOptimizedString
                _SousTypeCommande = .ReadOptimizedString
                _PaysRepere = .ReadOptimizedString
                _NumRepere = .ReadOptimizedString
                _PaysOrigine = .ReadOptimizedString
                _Quantite = .ReadOptimizedInt32
                _DtSaisie = .ReadOptimizedDateOnly
                _DtValidation = .ReadOptimizedDateOnly
                _LibProduit = .ReadOptimizedString
                _CdC = .ReadOptimizedString
                _DtExpedition = .ReadOptimizedDateOnly
                _CodCoul = .ReadOptimizedString
                _Paire = .ReadBoolean
                _NomFab = .ReadOptimizedString
            End With
        End Sub
#End Region

#Region "Overrides"

        Public Function Copy() As LigneCdeOvinCaprin Implements GallaTor.Objets.Core.ICopyable(Of LigneCdeOvinCaprin).Copy
            Return DirectCast(CopyCore(), LigneCdeOvinCaprin)
        End Function

        ''' <summary>
        ''' Joins herd, manufacturer file, tag country and number, and product. For example, herd
        ''' "A", file "F1", country "FR", number "N" and product "P" give "A-F1-FR N P".
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                Return _NumeroCheptel.ToString & "-" & _NumFichierFabricant & "-" & _PaysRepere & " " & _NumRepere & " " & _LibProduit
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Ligne de commande ovines/caprines"
            End Get
        End Property

        ''' <summary>
        ''' Requires non-null Quanti and Paire columns, because CInt and CBool throw on DBNull. The
        ''' string columns go through ToString, which turns DBNull into an empty string.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            ' The herd identifier is built from its country and number columns.
            _NumeroCheptel = New IdentifiantCheptel(dRow("CpCheptel").ToString, dRow("Cheptel").ToString)
            _NumFichierFabricant = dRow("FicFab").ToString
            _TypeCommande = dRow("TyComm").ToString
            _SousTypeCommande = dRow("SsTyCo").ToString
            _PaysRepere = dRow("CpRep").ToString
            _NumRepere = dRow("NumRep").ToString
            ' A null origin country is stored as String.Empty.
            If Not dRow.IsNull("CpOr") Then
                _PaysOrigine = dRow("CpOr").ToString
            Else
                _PaysOrigine = String.Empty
            End If
            _Quantite = CInt(dRow("Quanti"))
            _DtSaisie = DateOnlyHelper.FromDB(dRow, "TDSaisie")
            _DtValidation = DateOnlyHelper.FromDB(dRow, "TDValid")
            _LibProduit = dRow("LibPdt").ToString
            _CdC = dRow("CdC").ToString
            _DtExpedition = DateOnlyHelper.FromDB(dRow, "TDExp")
            _CodCoul = dRow("CodCoul").ToString
            _Paire = CBool(dRow("Paire"))
            _NomFab = dRow("NomFab").ToString
        End Sub

        ''' <summary>
        ''' Order lines cannot be reloaded; ThrowNoReloadSupportException is called before any value
        ''' is returned.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Me.ThrowNoReloadSupportException
                Return Nothing
            End Get
        End Property

#End Region

#Region "Accesseurs"

        Private _NumeroCheptel As IdentifiantCheptel
        Private _NumFichierFabricant As String
        Private _TypeCommande As String
        Private _SousTypeCommande As String
        Private _PaysRepere As String
        Private _NumRepere As String
        Private _PaysOrigine As String
        Private _Quantite As Integer
        Private _DtSaisie As DateOnly
        Private _DtValidation As DateOnly
        Private _LibProduit As String
        Private _CdC As String
        Private _DtExpedition As DateOnly
        Private _CodCoul As String
        Private _Paire As Boolean
        Private _NomFab As String

        Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
            Get
                Return _NumeroCheptel
            End Get
        End Property

        ''' <summary>
        ''' Calls Cheptel.Load on every access; nothing is cached here.
        ''' </summary>
        Public ReadOnly Property Cheptel() As Cheptel
            Get
                Return Cheptel.Load(_NumeroCheptel)
            End Get
        End Property

        Public ReadOnly Property NumFichierFabriquant() As String
            Get
                Return _NumFichierFabricant
            End Get
        End Property

        Public ReadOnly Property TypeCommande() As String
            Get
                Return _TypeCommande
            End Get
        End Property

        Public ReadOnly Property SousTypeCommande() As String
            Get
                Return _SousTypeCommande
            End Get
        End Property

        Public ReadOnly Property PaysRepere() As String
            Get
                Return _PaysRepere
            End Get
        End Property

        Public ReadOnly Property NumRepere() As String
            Get
                Return _NumRepere
            End Get
        End Property

        Public ReadOnly Property PaysOrigine() As String
            Get
                Return _PaysOrigine
            End Get
        End Property

        Public ReadOnly Property Quantite() As Integer
            Get
                Return _Quantite
            End Get
        End Property

        Public ReadOnly Property DateSaisie() As DateOnly
            Get
                Return _DtSaisie
            End Get
        End Property

        Public ReadOnly Property DateValidation() As DateOnly
            Get
                Return _DtValidation
            End Get
        End Property

        Public ReadOnly Property LibProduit() As String
            Get
                Return _LibProduit
            End Get
        End Property

        Public ReadOnly Property CahierDesCharges() As String
            Get
                Return _CdC
            End Get
        End Property

        Public ReadOnly Property DateExpedition() As DateOnly
            Get
                Return _DtExpedition
            End Get
        End Property

        Public ReadOnly Property CodeCouleur() As String
            Get
                Return _CodCoul
            End Get
        End Property

        Public ReadOnly Property Paire() As Boolean
            Get
                Return _Paire
            End Get
        End Property

        Public ReadOnly Property NomFabricant() As String
            Get
                Return _NomFab
            End Get
        End Property

        ''' <summary>
        ''' Plain concatenation: type "A" with subtype "B" gives "AB".
        ''' </summary>
        Public ReadOnly Property TypeCommandeComplet() As String
            Get
                Return _TypeCommande & _SousTypeCommande
            End Get
        End Property

        ''' <summary>
        ''' For "FR" tags, returns the six characters after the first one of the trimmed number:
        ''' "012345678901" gives "123456". The trimmed number needs at least 7 characters, otherwise
        ''' Substring throws ArgumentOutOfRangeException. Other countries yield an empty string.
        ''' </summary>
        Public ReadOnly Property IndicatifMarquage() As String
            Get
                If String.IsNullOrEmpty(_NumRepere) Then
                    Return String.Empty
                ElseIf _PaysRepere = "FR" Then
                    Return _NumRepere.Trim.Substring(1, 6)
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' For "FR" tags, the trimmed number is converted with CLng, which drops leading zeros and
        ''' throws InvalidCastException on non-numeric text, then formatted with the mask "000000
        ''' 00000" after the country code. Other countries get the country code, a space and the raw
        ''' number.
        ''' </summary>
        Public ReadOnly Property NumRepereFormatted() As String
            Get
                If String.IsNullOrEmpty(_NumRepere) Then
                    Return String.Empty
                ElseIf _PaysRepere = "FR" Then
                    Return _PaysRepere & " " & CLng(_NumRepere.Trim).ToCustomString("000000 00000")
                Else
                    Return _PaysRepere & " " & _NumRepere
                End If
            End Get
        End Property


        ''' <summary>
        ''' For "FR" tags, returns the trimmed number from index 6 onward: "012345678901" gives
        ''' "678901". A trimmed length under 6 throws ArgumentOutOfRangeException, and a length of
        ''' exactly 6 gives an empty string.
        ''' </summary>
        Public ReadOnly Property NumOrdre() As String
            Get
                If String.IsNullOrEmpty(_NumRepere) Then
                    Return String.Empty
                ElseIf _PaysRepere = "FR" Then
                    Return _NumRepere.Trim.Substring(6)
                Else
                    Return String.Empty
                End If
            End Get
        End Property

#End Region

    End Class

End Namespace
