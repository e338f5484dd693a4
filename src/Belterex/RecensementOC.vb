' Holds one sheep and goat census record for a herd and a BDNI year. It stores ten head counts
' split by species, milk or meat use, last year's stock, breeders and fattened animals, plus the
' census campaign year. Instances are built only from a DataRow returned by one of three stored
' procedures. Load fetches a given year through ReadData, and LoadMinAnnee calls the _MinAnnee
' procedure. LoadMaxAnnee calls the _MaxAnnee procedure with an upper year limit that defaults to
' Annee.CurrentAnnee. ReloadDataRow reuses ReadData with the stored key, and the totals are summed
' from the stored counts on each read.
Imports GallaTor.Data.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Microsoft.Data.SqlClient

Namespace Belterex

  ''' <summary>
  ''' Recensement O/C
  ''' </summary>
  <Serializable()>
  Public NotInheritable Class RecensementOC
    Inherits DataEntity
    Implements ICopyable(Of RecensementOC)

#Region " Champs "

    ''' <summary>
    ''' Together with _AnneeBdni this forms the record's key; both go to ReadData on reload and both
    ''' appear in IdentiteEntiteMetier.
    ''' </summary>
    Private _NumeroCheptel As IdentifiantCheptel
    Private _AnneeBdni As Annee
    ''' <summary>
    ''' Read from its own column and shown as a property, but never used as a lookup key.
    ''' </summary>
    Private _CampagneRecensement As Annee
    ''' <summary>
    ''' Ten counts are stored exactly as read; no total is stored, because each total is summed on
    ''' demand.
    ''' </summary>
    Private _OvinsLaitAnneePassee As Integer
    Private _OvinsViandeAnneePassee As Integer
    Private _OvinsLaitReproducteurs As Integer
    Private _OvinsViandeReproducteurs As Integer
    Private _OvinsEngraissesAnneePassee As Integer
    Private _CaprinsLaitAnneePassee As Integer
    Private _CaprinsViandeAnneePassee As Integer
    Private _CaprinsLaitReproducteurs As Integer
    Private _CaprinsViandeReproducteurs As Integer
    Private _CaprinsEngraissesAnneePassee As Integer

#End Region 'Champs

#Region " Constructeurs "

    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
      MyBase.New(dRow, rowPosition)
    End Sub 'New

    Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo,
                    ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub 'New

#End Region 'Constructeurs

#Region " Serialization "

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter,
                                                       ByVal context As Object)
      ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
      ' After the base data come three objects and ten Int32 counts. InternalDeserializeOwnedData
      ' reads them in this exact order, so a new field must be added at the same position in both
      ' methods.
      MyBase.InternalSerializeOwnedData(writer, context)

      writer.WriteObject(_NumeroCheptel)
      writer.WriteObject(_AnneeBdni)
      writer.WriteObject(_CampagneRecensement)
      writer.WriteOptimized(_OvinsLaitAnneePassee)
      writer.WriteOptimized(_OvinsViandeAnneePassee)
      writer.WriteOptimized(_OvinsLaitReproducteurs)
      writer.WriteOptimized(_OvinsViandeReproducteurs)
      writer.WriteOptimized(_OvinsEngraissesAnneePassee)
      writer.WriteOptimized(_CaprinsLaitAnneePassee)
      writer.WriteOptimized(_CaprinsViandeAnneePassee)
      writer.WriteOptimized(_CaprinsLaitReproducteurs)
      writer.WriteOptimized(_CaprinsViandeReproducteurs)
      writer.WriteOptimized(_CaprinsEngraissesAnneePassee)
    End Sub 'InternalSerializeOwnedData

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader,
                                                         ByVal context As Object)
      ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
      MyBase.InternalDeserializeOwnedData(reader, context)

      With reader
        ' The casts must match the written types, one IdentifiantCheptel then two Annee objects; a
        ' mismatch fails here with InvalidCastException.
        _NumeroCheptel = DirectCast(.ReadObject, IdentifiantCheptel)
        _AnneeBdni = DirectCast(.ReadObject, Annee)
        _CampagneRecensement = DirectCast(.ReadObject, Annee)
        _OvinsLaitAnneePassee = .ReadOptimizedInt32
        _OvinsViandeAnneePassee = .ReadOptimizedInt32
        _OvinsLaitReproducteurs = .ReadOptimizedInt32
        _OvinsViandeReproducteurs = .ReadOptimizedInt32
        _OvinsEngraissesAnneePassee = .ReadOptimizedInt32
        _CaprinsLaitAnneePassee = .ReadOptimizedInt32
        _CaprinsViandeAnneePassee = .ReadOptimizedInt32
        _CaprinsLaitReproducteurs = .ReadOptimizedInt32
        _CaprinsViandeReproducteurs = .ReadOptimizedInt32
        _CaprinsEngraissesAnneePassee = .ReadOptimizedInt32

      End With 'reader

    End Sub 'InternalDeserializeOwnedData

#End Region 'Serialization 

#Region " ICopyable(Of RecensementOC) Members "

    Public Shadows Function Copy() As RecensementOC Implements ICopyable(Of RecensementOC).Copy
      Return DirectCast(MyBase.CopyCore, RecensementOC)
    End Function 'Copy

#End Region 'ICopyable(Of RecensementOC) Members

#Region " Propri�t�s  Get "

    ''' <summary>
    ''' Identit� de l'entit� m�tier
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
      Get
        ' Herd identifier text, then " - ", then the BDNI year in its Notation4Chiffres form.
        Return _NumeroCheptel.ToString & " - " & _AnneeBdni.Notation4Chiffres
      End Get
    End Property 'IdentiteEntiteMetier

    ''' <summary>
    ''' Type de l'entit� m�tier
    ''' </summary>
    Public Overrides ReadOnly Property TypeEntiteMetier() As String
      Get
        Return "Recensement O/C"
      End Get
    End Property 'TypeEntiteMetier

#End Region 'Propri�t�s

#Region " DataRow "

    ''' <summary>
    ''' Remplit l'instance � partir d'une DataRow
    ''' </summary>
    ''' <param name="dRow">DataRow valoris�e avec les valeurs � r�cup�rer</param>
    ''' <param name="rowPosition">Position de la ligne dans le DataSet
    ''' ou le DataTable initial (commence � 0)</param>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow,
                                                  ByVal rowPosition As Integer)
      ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
      _NumeroCheptel = New IdentifiantCheptel(dRow("CpCheptel").ToString,
                                              dRow("Cheptel").ToString)
      ' Both years are built from the column's string form through the Annee constructor.
      _AnneeBdni = New Annee(dRow("AnneeBDNI").ToString)
      _CampagneRecensement = New Annee(dRow("CampagneRecensement").ToString)
      ' CInt on a DBNull value throws InvalidCastException, so every count column in the row must
      ' hold a number; no default is substituted.
      _OvinsLaitAnneePassee = CInt(dRow("OvinsLaitAnneePassee"))
      _OvinsViandeAnneePassee = CInt(dRow("OvinsViandeAnneePassee"))
      _OvinsLaitReproducteurs = CInt(dRow("OvinsLaitReproducteurs"))
      _OvinsViandeReproducteurs = CInt(dRow("OvinsViandeReproducteurs"))
      _OvinsEngraissesAnneePassee = CInt(dRow("OvinsEngraissesAnneePassee"))
      _CaprinsLaitAnneePassee = CInt(dRow("CaprinsLaitAnneePassee"))
      _CaprinsViandeAnneePassee = CInt(dRow("CaprinsViandeAnneePassee"))
      _CaprinsLaitReproducteurs = CInt(dRow("CaprinsLaitReproducteurs"))
      _CaprinsViandeReproducteurs = CInt(dRow("CaprinsViandeReproducteurs"))
      _CaprinsEngraissesAnneePassee = CInt(dRow("CaprinsEngraissesAnneePassee"))
    End Sub 'FillEntityFromDataRow

    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
      Get
        ' Reload uses the same key as Load, the herd plus the BDNI year; the campaign year plays
        ' no part.
        Return ReadData(_NumeroCheptel, _AnneeBdni)
      End Get
    End Property 'ReloadDataRow

    Private Shared Function ReadData(ByVal numeroCheptel As IdentifiantCheptel,
                                     ByVal an As Annee) As DataRow
      ' A missing key returns Nothing without querying. The public Load overloads already reject
      ' null, so this guard matters mainly for ReloadDataRow.
      If numeroCheptel Is Nothing Then Return Nothing
      If an Is Nothing Then Return Nothing
      ' The herd identifier is split into country code and number, and the year is sent in its
      ' Notation4Chiffres form.
      Return Lordaren.Data.NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                              "belterex.sp_get_V_RECENSEMENT_OC",
                                              New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                              New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                              New SqlParameter("@AnneeBDNI", an.Notation4Chiffres))
    End Function 'ReadData

#End Region 'DataRow

#Region " Public Properties "

    Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
      Get
        Return _NumeroCheptel
      End Get
    End Property 'NumeroCheptel

    Public ReadOnly Property AnneeBdni() As Annee
      Get
        Return _AnneeBdni
      End Get
    End Property

    Public ReadOnly Property CampagneRecensement() As Annee
      Get
        Return _CampagneRecensement
      End Get
    End Property

    Public ReadOnly Property OvinsLaitAnneePassee() As Integer
      Get
        Return _OvinsLaitAnneePassee
      End Get
    End Property

    Public ReadOnly Property OvinsViandeAnneePassee() As Integer
      Get
        Return _OvinsViandeAnneePassee
      End Get
    End Property

    Public ReadOnly Property TotalOvinsAnneePassee() As Integer
      Get
        ' Example: 40 milk and 60 meat sheep last year give 100.
        Return _OvinsLaitAnneePassee +
               _OvinsViandeAnneePassee
      End Get
    End Property

    Public ReadOnly Property OvinsLaitReproducteurs() As Integer
      Get
        Return _OvinsLaitReproducteurs
      End Get
    End Property

    Public ReadOnly Property OvinsViandeReproducteurs() As Integer
      Get
        Return _OvinsViandeReproducteurs
      End Get
    End Property

    Public ReadOnly Property TotalOvinsReproducteurs() As Integer
      Get
        ' Example: 20 milk and 30 meat breeders give 50.
        Return _OvinsLaitReproducteurs +
               _OvinsViandeReproducteurs
      End Get
    End Property

    Public ReadOnly Property OvinsEngraissesAnneePassee() As Integer
      Get
        Return _OvinsEngraissesAnneePassee
      End Get
    End Property

    Public ReadOnly Property TotalOvins() As Integer
      Get
        ' Sum of three subtotals. With 40 + 60 last year, 20 + 30 breeders and 10 fattened, the
        ' result is 100 + 50 + 10 = 160.
        Return TotalOvinsAnneePassee +
               TotalOvinsReproducteurs +
               _OvinsEngraissesAnneePassee
      End Get
    End Property

    Public ReadOnly Property CaprinsLaitAnneePassee() As Integer
      Get
        Return _CaprinsLaitAnneePassee
      End Get
    End Property

    Public ReadOnly Property CaprinsViandeAnneePassee() As Integer
      Get
        Return _CaprinsViandeAnneePassee
      End Get
    End Property

    Public ReadOnly Property TotalCaprinsAnneePassee() As Integer
      Get
        Return _CaprinsLaitAnneePassee +
               _CaprinsViandeAnneePassee
      End Get
    End Property

    Public ReadOnly Property CaprinsLaitReproducteurs() As Integer
      Get
        Return _CaprinsLaitReproducteurs
      End Get
    End Property

    Public ReadOnly Property CaprinsViandeReproducteurs() As Integer
      Get
        Return _CaprinsViandeReproducteurs
      End Get
    End Property

    Public ReadOnly Property TotalCaprinsReproducteurs() As Integer
      Get
        Return _CaprinsLaitReproducteurs +
               _CaprinsViandeReproducteurs
      End Get
    End Property

    Public ReadOnly Property CaprinsEngraissesAnneePassee() As Integer
      Get
        Return _CaprinsEngraissesAnneePassee
      End Get
    End Property

    Public ReadOnly Property TotalCaprins() As Integer
      Get
        ' Built like TotalOvins for goats. For example, 5 + 15 last year, 8 + 2 breeders and 4
        ' fattened give 20 + 10 + 4 = 34.
        Return TotalCaprinsAnneePassee +
               TotalCaprinsReproducteurs +
               _CaprinsEngraissesAnneePassee
      End Get
    End Property

#End Region 'Public Properties

#Region " Data Access "

#Region " Public Load "

    Public Overloads Shared Function Load(ByVal chept As Cheptel,
                                          ByVal an As Annee) As RecensementOC
      ' Both arguments are checked here, and then the Cheptel's NumeroCheptel is passed to the
      ' identifier overload.
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      ArgumentNullException.ThrowIfNull(an, NameOf(an))
      Return Load(chept.NumeroCheptel, an)
    End Function 'Load

    Public Overloads Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel,
                                          ByVal an As Annee) As RecensementOC
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
      ArgumentNullException.ThrowIfNull(an, NameOf(an))
      ' A missing row gives Nothing rather than an exception, so callers must test the result.
      Dim dRow As DataRow = ReadData(numeroCheptel, an)
      If dRow IsNot Nothing Then
        ' LoadMinAnnee and LoadMaxAnnee build their results the same way, with row position 1.
        Return New RecensementOC(dRow, 1)
      Else
        Return Nothing
      End If
    End Function 'Load

#End Region 'Public Load

    Public Shared Function LoadMinAnnee(ByVal chept As Cheptel) As RecensementOC
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      Return LoadMinAnnee(chept.NumeroCheptel)
    End Function 'LoadMinAnnee

    Public Shared Function LoadMinAnnee(ByVal numeroCheptel As IdentifiantCheptel) As RecensementOC
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

      ' Only the herd identifier is sent, so the procedure alone decides which year's row comes
      ' back; no row gives Nothing.
      Dim dRow As DataRow = Lordaren.Data.NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                             "belterex.sp_get_V_RECENSEMENT_OC_MinAnnee",
                                                             New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                             New SqlParameter("@Cheptel", numeroCheptel.Numero))
      If dRow IsNot Nothing Then
        Return New RecensementOC(dRow, 1)
      Else
        Return Nothing
      End If
    End Function 'LoadMinAnnee



    'sp_get_V_RECENSEMENT_OC_MaxAnnee
    Public Shared Function LoadMaxAnnee(ByVal chept As Cheptel) As RecensementOC
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      ' Without an explicit limit, Annee.CurrentAnnee is sent as @LimiteAnneeBDNI.
      Return LoadMaxAnnee(chept.NumeroCheptel, Annee.CurrentAnnee)
    End Function 'LoadMaxAnnee

    Public Shared Function LoadMaxAnnee(ByVal chept As Cheptel,
                                        ByVal limiteAnnee As Annee) As RecensementOC
      ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
      ArgumentNullException.ThrowIfNull(limiteAnnee, NameOf(limiteAnnee))
      Return LoadMaxAnnee(chept.NumeroCheptel, limiteAnnee)
    End Function 'LoadMaxAnnee

    Public Shared Function LoadMaxAnnee(ByVal numeroCheptel As IdentifiantCheptel) As RecensementOC
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
      ' Same default as the Cheptel overload: the limit is the current year.
      Return LoadMaxAnnee(numeroCheptel, Annee.CurrentAnnee)
    End Function 'LoadMaxAnnee

    Public Shared Function LoadMaxAnnee(ByVal numeroCheptel As IdentifiantCheptel,
                                        ByVal limiteAnnee As Annee) As RecensementOC
      ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
      ArgumentNullException.ThrowIfNull(limiteAnnee, NameOf(limiteAnnee))

      ' The limit is sent in the same Notation4Chiffres form that ReadData uses for @AnneeBDNI.
      Dim dRow As DataRow = Lordaren.Data.NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                             "belterex.sp_get_V_RECENSEMENT_OC_MaxAnnee",
                                                             New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                             New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                             New SqlParameter("@LimiteAnneeBDNI", limiteAnnee.Notation4Chiffres))
      If dRow IsNot Nothing Then
        Return New RecensementOC(dRow, 1)
      Else
        Return Nothing
      End If
    End Function 'LoadMaxAnnee

#End Region 'Data Access

  End Class 'RecensementOC

End Namespace 'Lordaren.Elevage.Objets.Belterex
