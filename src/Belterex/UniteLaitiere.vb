Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Data
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Unité laitière (UL) of a herd for milk recording (contrôle laitier): its number, the herd,
    ''' the CL sector that follows it, whether it is "clef", and the date it ceased.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class UniteLaitiere
        Inherits DataEntity
        Implements ICopyable(Of UniteLaitiere)

#Region " Champs "

        Private _CpUL As String
        Private _NumUL As String
        Private _NumeroCheptel As IdentifiantCheptel
        Private _Secteur As String
        Private _CodeClef As Boolean
        Private _DtCessation As DateOnly

#End Region

#Region " Constructeurs "

        ''' <summary>
        ''' Used by Load with row position 1 for the single row read.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation "

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' The write order must match InternalDeserializeOwnedData field for field.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)

            With writer
                .WriteOptimized(Me._CpUL)
                .WriteOptimized(Me._NumUL)
                .WriteObject(Me._NumeroCheptel)
                .WriteOptimized(Me._Secteur)
                .Write(Me._CodeClef)
                .WriteOptimized(Me._DtCessation)
            End With
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                Me._CpUL = .ReadOptimizedString
                Me._NumUL = .ReadOptimizedString
                Me._NumeroCheptel = DirectCast(.ReadObject, IdentifiantCheptel)
                Me._Secteur = .ReadOptimizedString
                Me._CodeClef = .ReadBoolean
                Me._DtCessation = .ReadOptimizedDateOnly
            End With
        End Sub

#End Region

#Region " ICopyable "

        Public Shadows Function Copy() As UniteLaitiere Implements ICopyable(Of UniteLaitiere).Copy
            Return CType(CopyCore(), UniteLaitiere)
        End Function

#End Region

#Region " DataEntity "

        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                Return Me._CpUL & Me._NumUL
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Unité laitière"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            ' ToString on a DBNull column gives an empty string, so no text field is Nothing.
            Me._CpUL = dRow("CpUL").ToString
            Me._NumUL = dRow("UL").ToString
            ' The herd is always in France, as in the other CL rows.
            Me._NumeroCheptel = New IdentifiantCheptel("FR", dRow("Cheptel").ToString)
            Me._Secteur = If(dRow.IsNull("SectCL"), String.Empty, dRow("SectCL").ToString.Trim)
            ' A null flag counts as not "clef".
            Me._CodeClef = Not dRow.IsNull("CodeClef") AndAlso CBool(dRow("CodeClef"))
            ' A unit still active has no cessation date and gets the default DateOnly.
            Me._DtCessation = DateOnlyHelper.FromDB(dRow, "DtCessation")
        End Sub

        ''' <summary>
        ''' Reads again the unit of the same herd, through the procedure that Load uses.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(Me._NumeroCheptel)
            End Get
        End Property

#End Region

#Region " Propriétés "

        ''' <summary>
        ''' Code pays de l'UL.
        ''' </summary>
        Public ReadOnly Property PaysUL() As String
            Get
                Return Me._CpUL
            End Get
        End Property

        ''' <summary>
        ''' Numéro de l'UL. Its first 8 characters are the herd number.
        ''' </summary>
        Public ReadOnly Property NumeroUL() As String
            Get
                Return Me._NumUL
            End Get
        End Property

        ''' <summary>
        ''' Cheptel de l'UL.
        ''' </summary>
        Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
            Get
                Return Me._NumeroCheptel
            End Get
        End Property

        ''' <summary>
        ''' Numéro du secteur CL de l'UL, or an empty string.
        ''' </summary>
        Public ReadOnly Property NumeroSecteur() As String
            Get
                Return Me._Secteur
            End Get
        End Property

        ''' <summary>
        ''' Secteur CL de l'UL. The lookup runs on every read and gives Nothing when the unit has
        ''' no sector or the sector is unknown.
        ''' </summary>
        Public ReadOnly Property Secteur() As Secteur
            Get
                Return Belterex.Secteur.GetSecteur(Me._Secteur)
            End Get
        End Property

        ''' <summary>
        ''' Nom complet du contrôleur du secteur de l'UL, or an empty string when there is no
        ''' sector.
        ''' </summary>
        Public ReadOnly Property NomControleurComplet() As String
            Get
                ' Read once into a local so the sector is looked up only once per call.
                Dim sect As Secteur = Me.Secteur
                If sect Is Nothing Then Return String.Empty
                Return sect.NomControleurComplet
            End Get
        End Property

        ''' <summary>
        ''' True when the unit is "clef".
        ''' </summary>
        Public ReadOnly Property CodeClef() As Boolean
            Get
                Return Me._CodeClef
            End Get
        End Property

        ''' <summary>
        ''' Date de cessation de l'UL. Equals Nothing (the default DateOnly) while the unit is
        ''' active.
        ''' </summary>
        Public ReadOnly Property DateCessation() As DateOnly
            Get
                Return Me._DtCessation
            End Get
        End Property

#End Region

#Region " Shared "

        ''' <summary>
        ''' The herd's unit: one row, the active one when there is one, otherwise the one that
        ''' ceased last. Only the herd number is sent.
        ''' </summary>
        Private Shared Function ReadData(ByVal numeroCheptel As IdentifiantCheptel) As DataRow
            Return NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_CL_UL_Cheptel",
                                                           New SqlParameter("@Cheptel", numeroCheptel.Numero))
        End Function

        ''' <summary>
        ''' Charge l'unité laitière d'un cheptel.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal chept As Cheptel) As UniteLaitiere
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

            Return Load(chept.NumeroCheptel)
        End Function

        ''' <summary>
        ''' Charge l'unité laitière d'un cheptel. Returns Nothing when the herd has none.
        ''' </summary>
        Public Overloads Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As UniteLaitiere
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

            Dim dRow As DataRow = ReadData(numeroCheptel)
            If dRow IsNot Nothing Then Return New UniteLaitiere(dRow, 1)
            Return Nothing
        End Function

#End Region

    End Class

End Namespace
