' Holds one movement of a bovine, as TypeEntiteMetier names it, built from a database DataRow.
' FillEntityFromDataRow fills the BaseMouvement part through its Set methods and keeps the
' remaining columns in private fields, which are exposed as read-only properties. The same fields
' go through the fast serializer after the base data, in one fixed order shared by the write and
' read methods. Bovin, Cheptel and Race objects are looked up from stored keys on each access
' rather than kept. A shared property caches one date read from belterex.MVT for the whole
' process.
Imports System.Runtime.Serialization
Imports System.Security

Imports GallaTor.Data

Imports GallaTor.Data.SqlServer
Imports GallaTor.FastSerializer

Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers

Namespace Belterex

    ''' <summary>
    ''' Sealed, so the serialization overrides and the Copy cast below only ever deal with this
    ''' exact type.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class Mvt
        Inherits BaseMouvement
        Implements ICopyable(Of Mvt)

#Region " Private Fields Not Stored in Identifying BaseMvt Table "

        ''' <summary>
        ''' Holds the raw code from the Race column; the Race property resolves it to an object on
        ''' each read.
        ''' </summary>
        Private _Race As String
        Private _Sexe As Sexe
        Private _DtNaissance As DateTime

        ''' <summary>
        ''' Stored as the enum but written and read as Int32; FillEntityFromDataRow sets 0 when the
        ''' column is null.
        ''' </summary>
        Private _FournisseurIntro As FournisseurMvt
        Private _FournisseurSortie As FournisseurMvt

        Private _DtMvtIntro As DateOnly
        Private _DtMvtSortie As DateOnly


        Private _NumTrav As String

        Private _DtNotifEntree As DateOnly
        Private _DtNotifSortie As DateOnly
        ''' <summary>
        ''' Set to 0 when the column is null, so a stored 0 and a missing value look the same.
        ''' </summary>
        Private _DelaiEntree As Integer
        Private _DelaiSortie As Integer

        Private _SemaineSaisieIntro As String
        Private _SemaineSaisieSortie As String
        Private _MoisSaisieIntro As String
        Private _MoisSaisieSortie As String
        Private _MoisReelIntro As String
        Private _MoisReelSortie As String

        ''' <summary>
        ''' Date.MinValue stands for a null DtPremVelage column.
        ''' </summary>
        Private _DtPremierVelage As DateTime

        ''' <summary>
        ''' Shared by every instance; the DateOnly default means the value has not been loaded yet.
        ''' </summary>
        Private Shared _DtFicMvt As DateOnly

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Private, so code outside this class can't create an Mvt directly; the row and its
        ''' position go straight to BaseMouvement.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Serialization constructor; it only hands info and context to the base.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Serialization / Deserialization "

        ''' <summary>
        ''' Adds nothing to info itself; all fields specific to this class go through
        ''' InternalSerializeOwnedData instead.
        ''' </summary>
        <SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub


        ''' <summary>
        ''' Base data is written first, then these fields. The order and types here must match
        ''' InternalDeserializeOwnedData exactly, or every later value is read into the wrong field.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_Race)
            ' Enums are written as their Int32 value, and the reader casts them back.
            writer.WriteOptimized(CInt(_Sexe))
            writer.WriteOptimized(_DtNaissance)

            writer.WriteOptimized(CInt(_FournisseurIntro))
            writer.WriteOptimized(CInt(_FournisseurSortie))

            writer.WriteOptimized(_DtMvtIntro)
            writer.WriteOptimized(_DtMvtSortie)

            writer.WriteOptimized(_NumTrav)

            writer.WriteOptimized(_DtNotifEntree)
            writer.WriteOptimized(_DtNotifSortie)
            writer.WriteOptimized(_DelaiEntree)
            writer.WriteOptimized(_DelaiSortie)

            writer.WriteOptimized(_SemaineSaisieIntro)
            writer.WriteOptimized(_SemaineSaisieSortie)
            writer.WriteOptimized(_MoisSaisieIntro)
            writer.WriteOptimized(_MoisSaisieSortie)
            writer.WriteOptimized(_MoisReelIntro)
            writer.WriteOptimized(_MoisReelSortie)

            writer.WriteOptimized(_DtPremierVelage)
        End Sub

        ''' <summary>
        ''' Reads fields back in the same order as InternalSerializeOwnedData writes them, after the
        ''' base data.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)

            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _Race = .ReadOptimizedString
                ' The cast does not check the value, so an Int32 with no matching Sexe member is
                ' still stored as is.
                _Sexe = CType(.ReadOptimizedInt32, Sexe)
                _DtNaissance = .ReadOptimizedDateTime

                _FournisseurIntro = CType(.ReadOptimizedInt32, FournisseurMvt)
                _FournisseurSortie = CType(.ReadOptimizedInt32, FournisseurMvt)

                _DtMvtIntro = .ReadOptimizedDateOnly
                _DtMvtSortie = .ReadOptimizedDateOnly

                _NumTrav = .ReadOptimizedString

                _DtNotifEntree = .ReadOptimizedDateOnly
                _DtNotifSortie = .ReadOptimizedDateOnly
                _DelaiEntree = .ReadOptimizedInt32
                _DelaiSortie = .ReadOptimizedInt32

                _SemaineSaisieIntro = .ReadOptimizedString
                _SemaineSaisieSortie = .ReadOptimizedString
                _MoisSaisieIntro = .ReadOptimizedString
                _MoisSaisieSortie = .ReadOptimizedString
                _MoisReelIntro = .ReadOptimizedString
                _MoisReelSortie = .ReadOptimizedString

                _DtPremierVelage = .ReadOptimizedDateTime
            End With
        End Sub

#End Region

#Region " ICopyable Implementation "

        ''' <summary>
        ''' Shadows the base Copy to return the typed object. This needs CopyCore to produce an Mvt;
        ''' any other type would make the CType throw.
        ''' </summary>
        Public Shadows Function Copy() As Mvt Implements ICopyable(Of Mvt).Copy
            Return CType(CopyCore(), Mvt)
        End Function

#End Region

#Region " BusinessObject Implementation "

        ''' <summary>
        ''' Fixed label, "Mouvement d'un bovin", returned by every instance.
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Mouvement d'un bovin"
            End Get
        End Property

        ''' <summary>
        ''' Reloading a single row is refused through ThrowNoReloadSupportException, so an Mvt can't
        ''' refresh itself from the database.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
            Get
                ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Maps one row's columns to the base Set methods first, then to this class's fields.
        ''' Optional columns fall back to String.Empty, 0 or Date.MinValue.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            ' Each identifier is built from two columns, CpBovin with Bovin and CpCheptel with
            ' Cheptel, each passed as text.
            SetNumAnimal(dRow("CpBovin").ToString(), dRow("Bovin").ToString())
            SetCheptel(dRow("CpCheptel").ToString(), dRow("Cheptel").ToString())

            ' TDentree and CauseE are read without a null check, unlike the exit columns below.
            SetDateEntree(DateOnlyHelper.FromDB(dRow, "TDentree"))
            SetCauseEntree(dRow("CauseE").ToString)

            ' A null TDSortie passes Nothing, the DateOnly default, to SetDateSortie.
            If Not dRow.IsNull("TDSortie") Then
                SetDateSortie(DateOnlyHelper.FromDB(dRow, "TDSortie"))
            Else
                SetDateSortie(Nothing)
            End If

            If Not dRow.IsNull("CauseS") Then
                SetCauseSortie(dRow("CauseS").ToString)
            Else
                SetCauseSortie(String.Empty)
            End If

            If Not dRow.IsNull("CoordVend") Then
                SetNomVendeur(dRow("CoordVend").ToString)
            Else
                SetNomVendeur(String.Empty)
            End If

            ' VB's And evaluates both IsNull calls. If either CpVend or NumVend is null, both
            ' parts become String.Empty; a row with CpVend set and NumVend null keeps neither.
            If Not dRow.IsNull("CpVend") And Not dRow.IsNull("NumVend") Then
                SetCheptVendeur(dRow("CpVend").ToString, dRow("NumVend").ToString)
            Else
                SetCheptVendeur(String.Empty, String.Empty)
            End If

            If Not dRow.IsNull("CoordAch") Then
                SetNomAcheteur(dRow("CoordAch").ToString)
            Else
                SetNomAcheteur(String.Empty)
            End If

            ' Same rule as the vendor pair: CpAch and NumAch must both be non-null, or both parts
            ' are empty.
            If Not dRow.IsNull("CpAch") And Not dRow.IsNull("NumAch") Then
                SetCheptAcheteur(dRow("CpAch").ToString, dRow("NumAch").ToString)
            Else
                SetCheptAcheteur(String.Empty, String.Empty)
            End If

            ' Race, Sexe and TDNais are read with no null check; CDate or the enum cast raises an
            ' exception if one of them holds DBNull.
            _Race = dRow("Race").ToString()
            _Sexe = CType(dRow("Sexe"), Sexe)
            _DtNaissance = CDate(dRow("TDNais"))

            ' A null FouMvtInt gives CInt 0, which is cast to FournisseurMvt. A stored 3 becomes
            ' the enum value 3, whether or not a member is named for it.
            _FournisseurIntro = CType(If(Not dRow.IsNull("FouMvtInt"), CInt(dRow("FouMvtInt")), 0), FournisseurMvt)
            _FournisseurSortie = CType(If(Not dRow.IsNull("FouMvtSor"), CInt(dRow("FouMvtSor")), 0), FournisseurMvt)

            ' DateOnlyHelper.FromDB reads these date columns without a null check here, unlike
            ' TDSortie above.
            _DtMvtIntro = DateOnlyHelper.FromDB(dRow, "TDatMvtInt")

            _DtMvtSortie = DateOnlyHelper.FromDB(dRow, "TDatMvtSor")

            _NumTrav = If(Not dRow.IsNull("NumTrav"), dRow("NumTrav").ToString, String.Empty)

            _DtNotifEntree = DateOnlyHelper.FromDB(dRow, "TDNotEnt")
            _DtNotifSortie = DateOnlyHelper.FromDB(dRow, "TDNotSor")

            _DelaiEntree = If(Not dRow.IsNull("Delai_Entr"), CInt(dRow("Delai_Entr")), 0)
            _DelaiSortie = If(Not dRow.IsNull("Delai_Sort"), CInt(dRow("Delai_Sort")), 0)

            ' Week and month columns are kept as text exactly as the row gives them, with
            ' String.Empty for null.
            _SemaineSaisieIntro = If(Not dRow.IsNull("Semaine_SaisiEntr"), dRow("Semaine_SaisiEntr").ToString(), String.Empty)
            _SemaineSaisieSortie = If(Not dRow.IsNull("Semaine_SaisiSort"), dRow("Semaine_SaisiSort").ToString(), String.Empty)
            _MoisSaisieIntro = If(Not dRow.IsNull("Mois_SaisiEntr"), dRow("Mois_SaisiEntr").ToString(), String.Empty)
            _MoisSaisieSortie = If(Not dRow.IsNull("Mois_SaisiSort"), dRow("Mois_SaisiSort").ToString(), String.Empty)

            _MoisReelIntro = If(Not dRow.IsNull("Mois_ReelEntr"), dRow("Mois_ReelEntr").ToString(), String.Empty)
            _MoisReelSortie = If(Not dRow.IsNull("Mois_ReelSort"), dRow("Mois_ReelSort").ToString(), String.Empty)

            ' Date.MinValue marks a missing first-calving date; callers must test for it rather
            ' than for Nothing.
            _DtPremierVelage = If(Not dRow.IsNull("DtPremVelage"), CDate(dRow("DtPremVelage")), Date.MinValue)

        End Sub

        ''' <summary>
        ''' A Nothing identifier returns Nothing before any load; otherwise the Belterex Cheptel
        ''' supplies the address.
        ''' </summary>
        Protected Overrides Function LoadCoordonneesCheptel(ByVal chep As IdentifiantCheptel) As GallaTor.Domain.Entities.IAdresse
            If chep Is Nothing Then Return Nothing

            Return Global.Lordaren.Elevage.Objets.Belterex.Cheptel.Load(chep)
        End Function

#End Region

#Region " Public Properties "

        Public ReadOnly Property Race() As Race
            Get
                ' Returns Nothing when _Race is not a known code, including when it is
                ' String.Empty.
                If Global.Lordaren.Elevage.Objets.Belterex.Race.RaceExists(_Race) Then Return Global.Lordaren.Elevage.Objets.Belterex.Race.GetRace(_Race)
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Sexe() As Sexe
            Get
                Return _Sexe
            End Get
        End Property

        Public ReadOnly Property DateNaissance() As DateTime
            Get
                Return _DtNaissance
            End Get
        End Property

        Public ReadOnly Property FournisseurIntroduction() As FournisseurMvt
            Get
                Return _FournisseurIntro
            End Get
        End Property

        Public ReadOnly Property FournisseurSortie() As FournisseurMvt
            Get
                Return _FournisseurSortie
            End Get
        End Property

        Public ReadOnly Property DateMouvementIntroduction() As DateOnly
            Get
                Return _DtMvtIntro
            End Get
        End Property

        Public ReadOnly Property DateMouvementSortie() As DateOnly
            Get
                Return _DtMvtSortie
            End Get
        End Property

        Public ReadOnly Property NumTravail() As String
            Get
                Return _NumTrav
            End Get
        End Property

        Public ReadOnly Property DateNotificationEntree() As DateOnly
            Get
                Return _DtNotifEntree
            End Get
        End Property

        Public ReadOnly Property DateNotificationSortie() As DateOnly
            Get
                Return _DtNotifSortie
            End Get
        End Property

        Public ReadOnly Property DelaiEntree() As Integer
            Get
                Return _DelaiEntree
            End Get
        End Property

        Public ReadOnly Property DelaiSortie() As Integer
            Get
                Return _DelaiSortie
            End Get
        End Property

        Public ReadOnly Property SemaineSaisieIntroduction() As String
            Get
                Return _SemaineSaisieIntro
            End Get
        End Property

        Public ReadOnly Property SemaineSaisieSortie() As String
            Get
                Return _SemaineSaisieSortie
            End Get
        End Property

        Public ReadOnly Property MoisSaisieIntroduction() As String
            Get
                Return _MoisSaisieIntro
            End Get
        End Property

        Public ReadOnly Property MoisSaisieSortie() As String
            Get
                Return _MoisSaisieSortie
            End Get
        End Property

        Public ReadOnly Property MoisReelIntroduction() As String
            Get
                Return _MoisReelIntro
            End Get
        End Property

        Public ReadOnly Property MoisReelSortie() As String
            Get
                Return _MoisReelSortie
            End Get
        End Property

        Public ReadOnly Property DatePremierVelage() As DateTime
            Get
                Return _DtPremierVelage
            End Get
        End Property

        ''' <summary>
        ''' Calls Bovin.Load with NumeroBovin on every access; the result is not stored in this
        ''' object.
        ''' </summary>
        Public ReadOnly Property Bovin() As Bovin
            Get
                Return Global.Lordaren.Elevage.Objets.Belterex.Bovin.Load(NumeroBovin)
            End Get
        End Property

        ''' <summary>
        ''' Same approach for the herd: Cheptel.Load runs on each read with NumeroCheptel.
        ''' </summary>
        Public ReadOnly Property Cheptel() As Cheptel
            Get
                Return Global.Lordaren.Elevage.Objets.Belterex.Cheptel.Load(NumeroCheptel)
            End Get
        End Property


        ''' <summary>
        ''' Shared and independent of any instance, so every Mvt reports the same date.
        ''' </summary>
        Public Shared ReadOnly Property DateChargementFichier() As DateOnly
            Get

                ' _DtFicMvt is shared by all instances, and its default value means "not loaded
                ' yet". The query runs once per process, so later rows in belterex.MVT are not
                ' seen.
                If _DtFicMvt = Nothing Then
                    Dim o As Object
                    ' This takes the latest TDNais value across the whole belterex.MVT table, not a
                    ' value for this movement.
                    o = Global.Lordaren.Data.NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.Text, "SELECT MAX(TDNais) FROM belterex.MVT;")

                    ' An empty table makes MAX return DBNull, and the value becomes 1900-01-01.
                    ' Because that date differs from the DateOnly default, the query is not run
                    ' again.
                    If o Is DBNull.Value Then
                        _DtFicMvt = New DateOnly(1900, 1, 1)
                    Else
                        ' DateOnly.FromDateTime keeps only the date part of MAX(TDNais) and drops
                        ' the time of day.
                        _DtFicMvt = DateOnly.FromDateTime(CDate(o))
                    End If
                End If

                Return _DtFicMvt
            End Get
        End Property

#End Region

    End Class

End Namespace
