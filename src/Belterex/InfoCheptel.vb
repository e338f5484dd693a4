Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

Imports Microsoft.Data.SqlClient

Imports GallaTor
Imports GallaTor.Data.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core

Imports Lordaren.Data
Imports Lordaren.InterServices.Objets

Namespace Belterex
''' <summary>
''' Cette classe repr�sente un objet m�tier "Information sur un cheptel" persistant (Belterex).
''' </summary>
''' 
<Serializable()>
Public NotInheritable Class InfoCheptel
    Inherits DataEntity
    REM : 01/24 : passage en immuable (la synchro BELTEREX est � sens unique...) : On supprime IEditableObject.
    Implements ICheptelInfo
    Implements ICopyable(Of InfoCheptel)

#Region "Champs propres (suite)"

    ''' <summary>
    ''' The record is immutable: fields are set only by FillEntityFromDataRow or
    ''' InternalDeserializeOwnedData and exposed through read-only properties. A new field has to be
    ''' added in three places: the row fill, the binary writer and the binary reader.
    ''' </summary>
    Private _NumeroCheptel As IdentifiantCheptel

    Private _AdhHCP As Boolean
    Private _AdhCCBV As Boolean
    Private _AdhFil As Boolean
    Private _AdhCIA As Boolean
    Private _AdhGDS As Boolean
    Private _AdhCL As Boolean
    Private _AtelEngr As Boolean
    Private _ProdComm As Boolean
    Private _ProdEmb As Boolean
    Private _GenVia As Boolean
    Private _GenLai As Boolean
    Private _ProdRepro As Boolean
    Private _NaisEngr As Boolean
    Private _VacLai As Boolean
    Private _VeauSSMer As Boolean
    Private _VeauSev As Boolean
    Private _BovPens As Boolean
    Private _VeauBouc As Boolean
    Private _NaisBrout As Boolean
    Private _CaprinLai As Boolean
    Private _CaprinVia As Boolean
    Private _OvinLai As Boolean
    Private _OvinVia As Boolean
    Private _Chevaux As Boolean
    Private _AviCuni As Boolean
    Private _Apicult As Boolean
    Private _Piscicult As Boolean
    Private _FlagDAB As Boolean
    Private _Habilit As Boolean
    Private _PorcEngr As Boolean
    Private _PorcNaisEng As Boolean
    Private _PorcNais As Boolean
    Private _CodEdiRecap As Boolean
    Private _GrBovins As Boolean
    Private _GrOvins As Boolean
    Private _GrCaprins As Boolean
    Private _GrPorcins As Boolean
    Private _GrVolailleLapin As Boolean
    Private _GrPisciculture As Boolean
    Private _GrApiculture As Boolean
    Private _GrEquins As Boolean
    Private _Agenthabit As String
    Private _TypeRecap As String
    Private _LambX As String
    Private _LambY As String
    Private _LambRef As String
    Private _TypExp As String
    Private _GrpV As String
    Private _Categorie As String
    Private _DerNumFolEdi As Integer
    Private _DerNumFolSai As Integer
    Private _TDaAniListe As DateOnly
    Private _TDaDerEdiListe As DateOnly
    Private _TDaAniLivBov As DateOnly
    Private _TDaDerEdiLivBov As DateOnly
    Private _TDContratDet As DateOnly
    Private _HabilR2 As Boolean
    Private _Electro As String
    Private _TDContratCPB As DateOnly
    Private _FabR2 As String
    Private _FabN98 As String
    Private _TDElectro As DateOnly

#End Region

#Region "Constructeurs"

    ''' <summary>
    ''' Private, so instances only come from Load, Copy or deserialization. rowPosition is handed to
    ''' the base class unchanged.
    ''' </summary>
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    ''' <summary>
    ''' The SerializationInfo constructor is required by the Serializable pattern. It can stay
    ''' private because the runtime finds it by reflection.
    ''' </summary>
    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "IDeserializationCallback"

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Adds nothing of its own to info. The fields of this class are not written here.
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region "Persistance binaire"

    ''' <summary>
    ''' Binary layout: base data first, then the fields of this class in exactly this order and
    ''' encoding. InternalDeserializeOwnedData must read them back in the same sequence with the
    ''' matching Read call. Moving one line, or switching Write and WriteOptimized, shifts every
    ''' later value, so streams already written become unreadable.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        MyBase.InternalSerializeOwnedData(writer, context)

        ' Written with WriteObject because the reader uses ReadObject and then DirectCast to
        ' IdentifiantCheptel.
        writer.WriteObject(_NumeroCheptel)

        ' Membership flags come first here but last in the row fill. Only the order shared by this
        ' writer and the reader matters.
        writer.Write(_AdhHCP)
        writer.Write(_AdhCCBV)
        writer.Write(_AdhFil)
        writer.Write(_AdhCIA)
        writer.Write(_AdhGDS)
        writer.Write(_AdhCL)
        writer.Write(_AtelEngr)
        writer.Write(_ProdComm)
        writer.Write(_ProdEmb)
        writer.Write(_GenVia)
        writer.Write(_GenLai)
        writer.Write(_ProdRepro)
        writer.Write(_NaisEngr)
        writer.Write(_VacLai)
        writer.Write(_VeauSSMer)
        writer.Write(_VeauSev)
        writer.Write(_BovPens)
        writer.Write(_VeauBouc)
        writer.Write(_NaisBrout)
        writer.Write(_CaprinLai)
        writer.Write(_CaprinVia)
        writer.Write(_OvinLai)
        writer.Write(_OvinVia)
        writer.Write(_Chevaux)
        writer.Write(_AviCuni)
        writer.Write(_Apicult)
        writer.Write(_Piscicult)
        writer.Write(_FlagDAB)
        writer.Write(_Habilit)
        writer.Write(_PorcEngr)
        writer.Write(_PorcNaisEng)
        writer.Write(_PorcNais)
        writer.Write(_CodEdiRecap)
        writer.Write(_GrBovins)
        writer.Write(_GrOvins)
        writer.Write(_GrCaprins)
        writer.Write(_GrPorcins)
        writer.Write(_GrVolailleLapin)
        writer.Write(_GrPisciculture)
        writer.Write(_GrApiculture)
        writer.Write(_GrEquins)

        ' String fields are written with WriteOptimized and must be read back with
        ' ReadOptimizedString.
        writer.WriteOptimized(_Agenthabit)
        writer.WriteOptimized(_TypeRecap)
        writer.WriteOptimized(_LambX)
        writer.WriteOptimized(_LambY)
        writer.WriteOptimized(_LambRef)
        writer.WriteOptimized(_TypExp)
        writer.WriteOptimized(_GrpV)
        writer.WriteOptimized(_Categorie)
        ' Both folio numbers are read back with ReadOptimizedInt32.
        writer.WriteOptimized(_DerNumFolEdi)
        writer.WriteOptimized(_DerNumFolSai)
        ' The dates pair with ReadOptimizedDateOnly in the reader.
        writer.WriteOptimized(_TDaAniListe)
        writer.WriteOptimized(_TDaDerEdiListe)
        writer.WriteOptimized(_TDaAniLivBov)
        writer.WriteOptimized(_TDaDerEdiLivBov)
        writer.WriteOptimized(_TDContratDet)
        ' _HabilR2 uses plain Write in the middle of the optimized fields, matching the plain
        ' ReadBoolean at the same position in the reader. Keep this pairing.
        writer.Write(_HabilR2)
        writer.WriteOptimized(_Electro)
        writer.WriteOptimized(_TDContratCPB)
        writer.WriteOptimized(_FabR2)
        writer.WriteOptimized(_FabN98)
        writer.WriteOptimized(_TDElectro)

    End Sub

    ''' <summary>
    ''' Must mirror InternalSerializeOwnedData line for line, with base data consumed first.
    ''' </summary>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader

            ' DirectCast throws InvalidCastException if the stream holds another type here, for
            ' example a stream written with a different field order.
            _NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
            _AdhHCP = .ReadBoolean()
            _AdhCCBV = .ReadBoolean()
            _AdhFil = .ReadBoolean()
            _AdhCIA = .ReadBoolean()
            _AdhGDS = .ReadBoolean()
            _AdhCL = .ReadBoolean()
            _AtelEngr = .ReadBoolean()
            _ProdComm = .ReadBoolean()
            _ProdEmb = .ReadBoolean()
            _GenVia = .ReadBoolean()
            _GenLai = .ReadBoolean()
            _ProdRepro = .ReadBoolean()
            _NaisEngr = .ReadBoolean()
            _VacLai = .ReadBoolean()
            _VeauSSMer = .ReadBoolean()
            _VeauSev = .ReadBoolean()
            _BovPens = .ReadBoolean()
            _VeauBouc = .ReadBoolean()
            _NaisBrout = .ReadBoolean()
            _CaprinLai = .ReadBoolean()
            _CaprinVia = .ReadBoolean()
            _OvinLai = .ReadBoolean()
            _OvinVia = .ReadBoolean()
            _Chevaux = .ReadBoolean()
            _AviCuni = .ReadBoolean()
            _Apicult = .ReadBoolean()
            _Piscicult = .ReadBoolean()
            _FlagDAB = .ReadBoolean()
            _Habilit = .ReadBoolean()
            _PorcEngr = .ReadBoolean()
            _PorcNaisEng = .ReadBoolean()
            _PorcNais = .ReadBoolean()
            _CodEdiRecap = .ReadBoolean()
            _GrBovins = .ReadBoolean()
            _GrOvins = .ReadBoolean()
            _GrCaprins = .ReadBoolean()
            _GrPorcins = .ReadBoolean()
            _GrVolailleLapin = .ReadBoolean()
            _GrPisciculture = .ReadBoolean()
            _GrApiculture = .ReadBoolean()
            _GrEquins = .ReadBoolean()

            ' Strings resume after the 41 booleans, in the writer's order.
            _Agenthabit = .ReadOptimizedString()
            _TypeRecap = .ReadOptimizedString()
            _LambX = .ReadOptimizedString()
            _LambY = .ReadOptimizedString()
            _LambRef = .ReadOptimizedString()
            _TypExp = .ReadOptimizedString()
            _GrpV = .ReadOptimizedString()
            _Categorie = .ReadOptimizedString()
            ' The two Int32 values sit between the strings and the dates, as in the writer.
            _DerNumFolEdi = .ReadOptimizedInt32()
            _DerNumFolSai = .ReadOptimizedInt32()
            _TDaAniListe = .ReadOptimizedDateOnly()
            _TDaDerEdiListe = .ReadOptimizedDateOnly()
            _TDaAniLivBov = .ReadOptimizedDateOnly()
            _TDaDerEdiLivBov = .ReadOptimizedDateOnly()
            _TDContratDet = .ReadOptimizedDateOnly()
            ' Plain boolean, read between optimized values to match the writer.
            _HabilR2 = .ReadBoolean()
            _Electro = .ReadOptimizedString()
            _TDContratCPB = .ReadOptimizedDateOnly()
            _FabR2 = .ReadOptimizedString()
            _FabN98 = .ReadOptimizedString()
            _TDElectro = .ReadOptimizedDateOnly()

        End With

    End Sub

#End Region

#Region "M�thodes de ICopyable"

    ''' <summary>
    ''' Shadows hides the base Copy so callers get a typed InfoCheptel. DirectCast throws if
    ''' CopyCore returns another type.
    ''' </summary>
    Public Shadows Function Copy() As InfoCheptel Implements ICopyable(Of InfoCheptel).Copy
        Return DirectCast(CopyCore(), InfoCheptel)
    End Function

#End Region

#Region "Impl�mentation de EntiteMetier"

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            ' Returns an empty string when no herd number is set, rather than Nothing.
            If _NumeroCheptel IsNot Nothing Then
                Return _NumeroCheptel.ToString()
            End If
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            ' A fixed label for the entity type. It does not depend on the instance.
            Return "Caract�ristiques d'un cheptel"
        End Get
    End Property

#End Region

#Region "M�thodes de DataEntity"

    ''' <summary>
    ''' Every boolean column must be non-null: CBool on DBNull throws InvalidCastException, which
    ''' fails the whole load. Nullable text columns are turned into empty strings, so after a row
    ''' load the string properties never return Nothing. Each named column must exist in the result
    ''' of belterex.sp_get_CHS, because the DataRow indexer throws ArgumentException for an unknown
    ''' column name.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        With dRow

            ' The identifier is built from the country code and number columns. DBNull.ToString()
            ' gives an empty string, so a null key column is passed in as an empty string and does
            ' not throw here.
            _NumeroCheptel = New IdentifiantCheptel(.Item("CpCheptel").ToString(), .Item("Cheptel").ToString())

            ' These flags have no IsNull guard, so the procedure must never return null for them.
            _AtelEngr = CBool(dRow("AtelEngr"))
            _ProdComm = CBool(dRow("ProdComm"))
            _ProdEmb = CBool(dRow("ProdEmb"))
            _GenVia = CBool(dRow("GenVia"))
            _GenLai = CBool(dRow("GenLai"))
            _ProdRepro = CBool(dRow("ProdRepro"))
            _NaisEngr = CBool(dRow("NaisEngr"))
            _VacLai = CBool(dRow("VacLai"))
            _VeauSSMer = CBool(dRow("VeauSSMer"))
            _VeauSev = CBool(dRow("VeauSev"))
            _BovPens = CBool(dRow("BovPens"))
            _VeauBouc = CBool(dRow("VeauBouc"))
            _NaisBrout = CBool(dRow("NaisBrout"))
            _CaprinLai = CBool(dRow("CaprinLai"))
            _CaprinVia = CBool(dRow("CaprinVia"))
            _OvinLai = CBool(dRow("OvinLai"))
            _OvinVia = CBool(dRow("OvinVia"))
            _Chevaux = CBool(dRow("Chevaux"))
            _AviCuni = CBool(dRow("AviCuni"))
            _Apicult = CBool(dRow("Apicult"))
            _Piscicult = CBool(dRow("Piscicult"))
            _FlagDAB = CBool(dRow("FlagDAB"))
            _Habilit = CBool(dRow("Habilit"))
            _PorcEngr = CBool(dRow("PorcEngr"))
            _PorcNaisEng = CBool(dRow("PorcNaisEng"))
            _PorcNais = CBool(dRow("PorcNais"))
            _CodEdiRecap = CBool(dRow("CodEdiRecap"))
            _GrBovins = CBool(dRow("GrBovins"))
            _GrOvins = CBool(dRow("GrOvins"))
            _GrCaprins = CBool(dRow("GrCaprins"))
            _GrPorcins = CBool(dRow("GrPorcins"))
            _GrVolailleLapin = CBool(dRow("GrVolailleLapin"))
            _GrPisciculture = CBool(dRow("GrPisciculture"))
            _GrApiculture = CBool(dRow("GrApiculture"))
            _GrEquins = CBool(dRow("GrEquins"))

            ' The order of reads from the row is free; only the binary order is fixed.
            _AdhHCP = CBool(dRow("AdhHCP"))
            _AdhCCBV = CBool(dRow("AdhCCBV"))
            _AdhFil = CBool(dRow("AdhFil"))
            _AdhCIA = CBool(dRow("AdhCIA"))
            _AdhGDS = CBool(dRow("AdhGDS"))
            _AdhCL = CBool(dRow("AdhCL"))

            ' Null becomes an empty string so that GroupeViande never returns Nothing after a row
            ' load.
            If Not .IsNull("GrpV") Then
                _GrpV = dRow("GrpV").ToString()
            Else
                _GrpV = String.Empty
            End If

            If Not .IsNull("Categorie") Then
                _Categorie = dRow("Categorie").ToString()
            Else
                _Categorie = String.Empty
            End If

            If Not .IsNull("Agenthabit") Then
                _Agenthabit = dRow("Agenthabit").ToString()
            Else
                _Agenthabit = String.Empty
            End If

            ' No IsNull test is needed: DBNull.ToString() already returns an empty string, the
            ' same result as the guarded fields.
            _TypeRecap = dRow("TypeRecap").ToString()

            If Not .IsNull("LambX") Then
                _LambX = dRow("LambX").ToString()
            Else
                _LambX = String.Empty
            End If
            If Not .IsNull("LambY") Then
                _LambY = dRow("LambY").ToString()
            Else
                _LambY = String.Empty
            End If
            If Not .IsNull("LambRef") Then
                _LambRef = dRow("LambRef").ToString()
            Else
                _LambRef = String.Empty
            End If

            ' Same as TypeRecap: a null column yields an empty string.
            _TypExp = dRow("TypExp").ToString()

            ' The value is converted through its text form. For example, 37 in the column gives
            ' "37", which gives 37. Text that is not numeric throws InvalidCastException, and a
            ' value outside the Int32 range throws OverflowException.
            If Not .IsNull("DerNumFolEdi") Then
                _DerNumFolEdi = CInt(dRow("DerNumFolEdi").ToString())
            Else
                ' A null column gives 0, so 0 means either no folio or a stored 0.
                _DerNumFolEdi = 0
            End If
            If Not .IsNull("DerNumFolSai") Then
                _DerNumFolSai = CInt(dRow("DerNumFolSai").ToString())
            Else
                _DerNumFolSai = 0
            End If

            ' Null handling for dates is left to DateOnlyHelper.FromDB. DateOnly is a value type,
            ' so a null column must come back as some date value, never Nothing.
            _TDaAniLivBov = TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDaAniLivBov")
            _TDaDerEdiLivBov = TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDaDerEdiLivBov")
            _TDaAniListe = TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDaAniListe")
            _TDaDerEdiListe = TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDaDerEdiListe")
            _TDContratDet = TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDContratDet")
            ' Like the other flags, HabilR2 has no null guard and must be non-null.
            _HabilR2 = CBool(dRow("HabilR2"))
            ' Null becomes an empty string, as with the other optional text columns.
            If Not .IsNull("Electro") Then
                _Electro = dRow("Electro").ToString()
            Else
                _Electro = String.Empty
            End If
            _TDContratCPB = TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDContratCPB")
            If Not .IsNull("FabR2") Then
                _FabR2 = dRow("FabR2").ToString()
            Else
                _FabR2 = String.Empty
            End If
            If Not .IsNull("FabN98") Then
                _FabN98 = dRow("FabN98").ToString()
            Else
                _FabN98 = String.Empty
            End If
            _TDElectro = TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDElectro")
        End With

    End Sub

    ''' <summary>
    ''' A reload runs the same procedure with the current number. When the number is Nothing, it
    ''' returns Nothing without touching the database.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            Return ReadData(_NumeroCheptel)
        End Get
    End Property

#End Region

#Region "Impl�mentation de ICheptelInfo"

    ''' <summary>
    ''' Le num�ro unique du cheptel.
    ''' </summary>
    Public ReadOnly Property NumeroCheptel As IdentifiantTiers Implements ICheptelInfo.NumeroCheptel
        Get
            ' Nothing only if the instance was never filled. Load always fills it from the row.
            Return _NumeroCheptel
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur est adh�rent HCP.
    ''' </summary>
    Public ReadOnly Property EstAdherantHcp As Boolean Implements ICheptelInfo.EstAdherantHcp
        Get
            Return _AdhHCP
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur est adh�rent CCBV.
    ''' </summary>
    Public ReadOnly Property EstAdherantCcbv As Boolean Implements ICheptelInfo.EstAdherantCcbv
        Get
            Return _AdhCCBV
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur suit le livre de filiation.
    ''' </summary>
    Public ReadOnly Property EstAdherantFiliation As Boolean Implements ICheptelInfo.EstAdherantFiliation
        Get
            Return _AdhFil
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur adh�re � API Croissance CIA.
    ''' </summary>
    Public ReadOnly Property EstAdherantCia As Boolean Implements ICheptelInfo.EstAdherantCia
        Get
            Return _AdhCIA
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur adh�re � GDS.
    ''' </summary>
    Public ReadOnly Property EstAdherantGds As Boolean Implements ICheptelInfo.EstAdherantGds
        Get
            Return _AdhGDS
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur adh�re � API CL CIA.
    ''' </summary>
    Public ReadOnly Property EstAdherantCL As Boolean Implements ICheptelInfo.EstAdherantCL
        Get
            Return _AdhCL
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un atelier d'engraissement.
    ''' </summary>
    Public ReadOnly Property EstAtelierEngraisseur As Boolean Implements ICheptelInfo.EstAtelierEngraisseur
        Get
            Return _AtelEngr
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un producteur commercial.
    ''' </summary>
    Public ReadOnly Property EstProducteurCommercial As Boolean Implements ICheptelInfo.EstProducteurCommercial
        Get
            Return _ProdComm
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un producteur embouche.
    ''' </summary>
    Public ReadOnly Property EstProducteurEmbouche As Boolean Implements ICheptelInfo.EstProducteurEmbouche
        Get
            Return _ProdEmb
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des g�nisses de viande.
    ''' </summary>
    Public ReadOnly Property GenisseViande As Boolean Implements ICheptelInfo.GenisseViande
        Get
            Return _GenVia
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des g�nisses laiti�res.
    ''' </summary>
    Public ReadOnly Property GenisseLaitiere As Boolean Implements ICheptelInfo.GenisseLaitiere
        Get
            Return _GenLai
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un producteur reproducteurs.
    ''' </summary>
    Public ReadOnly Property EstProducteurReproducteurs As Boolean Implements ICheptelInfo.EstProducteurReproducteurs
        Get
            Return _ProdRepro
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un �leveur naisseur engraisseur.
    ''' </summary>
    Public ReadOnly Property EstNaisseurEngraisseur As Boolean Implements ICheptelInfo.EstNaisseurEngraisseur
        Get
            Return _NaisEngr
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des vaches laiti�res.
    ''' </summary>
    Public ReadOnly Property VacheLaitiere As Boolean Implements ICheptelInfo.VacheLaitiere
        Get
            Return _VacLai
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des veaux sous m�re.
    ''' </summary>
    Public ReadOnly Property VeauSousMere As Boolean Implements ICheptelInfo.VeauSousMere
        Get
            Return _VeauSSMer
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des veaux sevr�s.
    ''' </summary>
    Public ReadOnly Property VeauSevre As Boolean Implements ICheptelInfo.VeauSevre
        Get
            Return _VeauSev
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des bovins en pension.
    ''' </summary>
    Public ReadOnly Property BovinPension As Boolean Implements ICheptelInfo.BovinPension
        Get
            Return _BovPens
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des veaux de boucherie.
    ''' </summary>
    Public ReadOnly Property VeauBoucherie As Boolean Implements ICheptelInfo.VeauBoucherie
        Get
            Return _VeauBouc
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des broutards.
    ''' </summary>
    Public ReadOnly Property NaisseurBroutards As Boolean Implements ICheptelInfo.NaisseurBroutards
        Get
            Return _NaisBrout
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des caprins de lait.
    ''' </summary>
    Public ReadOnly Property CaprinLait As Boolean Implements ICheptelInfo.CaprinLait
        Get
            Return _CaprinLai
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des caprins de viande.
    ''' </summary>
    Public ReadOnly Property CaprinViande As Boolean Implements ICheptelInfo.CaprinViande
        Get
            Return _CaprinVia
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des ovins de lait.
    ''' </summary>
    Public ReadOnly Property OvinLait As Boolean Implements ICheptelInfo.OvinLait
        Get
            Return _OvinLai
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des ovins de viande.
    ''' </summary>
    Public ReadOnly Property OvinViande As Boolean Implements ICheptelInfo.OvinViande
        Get
            Return _OvinVia
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a des chevaux.
    ''' </summary>
    Public ReadOnly Property Chevaux As Boolean Implements ICheptelInfo.Chevaux
        Get
            Return _Chevaux
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation a une activit� d'aviculture ou de cuniculture.
    ''' </summary>
    Public ReadOnly Property AvicultureCuniculture As Boolean Implements ICheptelInfo.AvicultureCuniculture
        Get
            Return _AviCuni
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a une activit� d'apiculture.
    ''' </summary>
    Public ReadOnly Property Apiculture As Boolean Implements ICheptelInfo.Apiculture
        Get
            Return _Apicult
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur a une activit� de pisciculture.
    ''' </summary>
    Public ReadOnly Property Pisciculture As Boolean Implements ICheptelInfo.Pisciculture
        Get
            Return _Piscicult
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur est flagu� passeport.
    ''' </summary>
    Public ReadOnly Property EstFlaguePasseport As Boolean Implements ICheptelInfo.EstFlaguePasseport
        Get
            Return _FlagDAB
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est habilit�e au standard N98.
    ''' </summary>
    Public ReadOnly Property EstHabiliteN98 As Boolean Implements ICheptelInfo.EstHabiliteN98
        Get
            Return _Habilit
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un porcin engraisseur.
    ''' </summary>
    Public ReadOnly Property EstPorcinEngraisseur As Boolean Implements ICheptelInfo.EstPorcinEngraisseur
        Get
            Return _PorcEngr
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un porcin naisseur engraisseur.
    ''' </summary>
    Public ReadOnly Property EstPorcinNaisseurEngraisseur As Boolean Implements ICheptelInfo.EstPorcinNaisseurEngraisseur
        Get
            Return _PorcNaisEng
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'exploitation est un porcin naisseur.
    ''' </summary>
    Public ReadOnly Property EstPorcinNaisseur As Boolean Implements ICheptelInfo.EstPorcinNaisseur
        Get
            Return _PorcNais
        End Get
    End Property

    ''' <summary>
    ''' Indique si le r�capitulatif fiscal doit �tre �dit�.
    ''' </summary>
    Public ReadOnly Property EditerRecapitulatifFiscal As Boolean Implements ICheptelInfo.EditerRecapitulatifFiscal
        Get
            Return _CodEdiRecap
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des bovins actifs.
    ''' </summary>
    Public ReadOnly Property EstActifBovins As Boolean Implements ICheptelInfo.EstActifBovins
        Get
            Return _GrBovins
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des ovins actifs.
    ''' </summary>
    Public ReadOnly Property EstActifOvins As Boolean Implements ICheptelInfo.EstActifOvins
        Get
            Return _GrOvins
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des caprins actifs.
    ''' </summary>
    Public ReadOnly Property EstActifCaprins As Boolean Implements ICheptelInfo.EstActifCaprins
        Get
            Return _GrCaprins
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des porcins actifs.
    ''' </summary>
    Public ReadOnly Property EstActifPorcins As Boolean Implements ICheptelInfo.EstActifPorcins
        Get
            Return _GrPorcins
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des volailles ou lapins actifs.
    ''' </summary>
    Public ReadOnly Property EstActifVolailleLapin As Boolean Implements ICheptelInfo.EstActifVolailleLapin
        Get
            Return _GrVolailleLapin
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des poissons actifs.
    ''' </summary>
    Public ReadOnly Property EstActifPisciculture As Boolean Implements ICheptelInfo.EstActifPisciculture
        Get
            Return _GrPisciculture
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des abeilles actives.
    ''' </summary>
    Public ReadOnly Property EstActifApiculture As Boolean Implements ICheptelInfo.EstActifApiculture
        Get
            Return _GrApiculture
        End Get
    End Property

    ''' <summary>
    ''' Renvoie <b>True</b> si le cheptel poss�de des Equins actifs.
    ''' </summary>
    Public ReadOnly Property EstActifEquins As Boolean Implements ICheptelInfo.EstActifEquins
        Get
            Return _GrEquins
        End Get
    End Property

    ''' <summary>
    ''' Code de l'agent habituel (stock� dans le cheptel).
    ''' </summary>
    Public ReadOnly Property CodeAgentHabituel As String Implements ICheptelInfo.CodeAgentHabituel
        Get
            ' An empty string, not Nothing, when the column was null in the loaded row.
            Return _Agenthabit
        End Get
    End Property

    ''' <summary>
    ''' Le type de r�capitulatif fiscal.
    ''' </summary>
    Public ReadOnly Property TypeRecapitulatifFiscal As String Implements ICheptelInfo.TypeRecapitulatifFiscal
        Get
            ' Can be empty but not Nothing after a row load, because DBNull.ToString() gives an
            ' empty string.
            Return _TypeRecap
        End Get
    End Property

    ''' <summary>
    ''' La coordonn�e Lambert X
    ''' </summary>
    Public ReadOnly Property CoordoneesLambertX As String Implements ICheptelInfo.CoordoneesLambertX
        Get
            ' Lambert coordinates are kept as text exactly as read. They are not parsed or
            ' validated here.
            Return _LambX
        End Get
    End Property

    ''' <summary>
    ''' La coordonn�e Lambert Y
    ''' </summary>
    Public ReadOnly Property CoordoneesLambertY As String Implements ICheptelInfo.CoordoneesLambertY
        Get
            Return _LambY
        End Get
    End Property

    ''' <summary>
    ''' La coordonn�e Lambert R�f�rence
    ''' </summary>
    Public ReadOnly Property CoordoneesLambertReference As String Implements ICheptelInfo.CoordoneesLambertReference
        Get
            Return _LambRef
        End Get
    End Property

    ''' <summary>
    ''' Type d'exploitation
    ''' </summary>
    Public ReadOnly Property TypeExploitation As String Implements ICheptelInfo.TypeExploitation
        Get
            Return _TypExp
        End Get
    End Property

    ''' <summary>
    ''' Groupement de races monte (bovins viande)
    ''' </summary>
    Public ReadOnly Property GroupeViande As String Implements ICheptelInfo.GroupeViande
        Get
            Return _GrpV
        End Get
    End Property

    ''' <summary>
    ''' La cat�gorie de l'exploitation
    ''' </summary>
    Public ReadOnly Property Categorie As String Implements ICheptelInfo.Categorie
        Get
            Return _Categorie
        End Get
    End Property

    ''' <summary>
    ''' Num�ro du dernier folio �dit�
    ''' </summary>
    Public ReadOnly Property DernierNumeroFolioEdite As Integer Implements ICheptelInfo.DernierNumeroFolioEdite
        Get
            ' 0 when the column was null, which cannot be told apart from a real 0.
            Return _DerNumFolEdi
        End Get
    End Property

    ''' <summary>
    ''' Num�ro du dernier folio saisi
    ''' </summary>
    Public ReadOnly Property DernierNumeroFolioSaisi As Integer Implements ICheptelInfo.DernierNumeroFolioSaisi
        Get
            ' Same as DernierNumeroFolioEdite: 0 covers both null and 0.
            Return _DerNumFolSai
        End Get
    End Property

    ''' <summary>
    ''' Date anniversaire de la liste des bovins
    ''' </summary>
    Public ReadOnly Property DateAnniversaireListeBovins As DateOnly Implements ICheptelInfo.DateAnniversaireListeBovins
        Get
            Return _TDaAniListe
        End Get
    End Property

    ''' <summary>
    ''' Date d'�dition de la liste des bovins
    ''' </summary>
    Public ReadOnly Property DateDerniereEditionListeBovins As DateOnly Implements ICheptelInfo.DateDerniereEditionListeBovins
        Get
            Return _TDaDerEdiListe
        End Get
    End Property

    ''' <summary>
    ''' Date anniversaire du livre des bovins
    ''' </summary>
    Public ReadOnly Property DateAnniversaireLivreBovins As DateOnly Implements ICheptelInfo.DateAnniversaireLivreBovins
        Get
            Return _TDaAniLivBov
        End Get
    End Property

    ''' <summary>
    ''' Date d'�dition du livre des bovins
    ''' </summary>
    Public ReadOnly Property DateDerniereEditionLivreBovins As DateOnly Implements ICheptelInfo.DateDerniereEditionLivreBovins
        Get
            Return _TDaDerEdiLivBov
        End Get
    End Property

    ''' <summary>
    ''' Date de signature du contrat de d�tention
    ''' </summary>
    Public ReadOnly Property DateSignatureEngagementDetenteur As DateOnly Implements ICheptelInfo.DateSignatureEngagementDetenteur
        Get
            Return _TDContratDet
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'�leveur est habilit� R2
    ''' </summary>
    Public ReadOnly Property EstHabiliteR2 As Boolean Implements ICheptelInfo.EstHabiliteR2
        Get
            Return _HabilR2
        End Get
    End Property

    ''' <summary>
    ''' Type de boucle �lectronique bovine
    ''' </summary>
    Public ReadOnly Property TypeBoucleElectroniqueBovine As String Implements ICheptelInfo.TypeBoucleElectroniqueBovine
        Get
            Return _Electro
        End Get
    End Property

    ''' <summary>
    ''' Date de signature du contrat CPB
    ''' </summary>
    Public ReadOnly Property DateSignatureContratCpb As DateOnly Implements ICheptelInfo.DateSignatureContratCpb
        Get
            Return _TDContratCPB
        End Get
    End Property

    ''' <summary>
    ''' Fabricant R2
    ''' </summary>
    Public ReadOnly Property FabricantR2 As String Implements ICheptelInfo.FabricantR2
        Get
            Return _FabR2
        End Get
    End Property

    ''' <summary>
    ''' Fabricant N98
    ''' </summary>
    Public ReadOnly Property FabricantN98 As String Implements ICheptelInfo.FabricantN98
        Get
            Return _FabN98
        End Get
    End Property

    ''' <summary>
    ''' Date de signature �lectronique
    ''' </summary>
    Public ReadOnly Property DateSignatureElectronique As DateOnly Implements ICheptelInfo.DateSignatureElectronique
        Get
            Return _TDElectro
        End Get
    End Property

#End Region

#Region "Cr�ation et remplissage"

    ''' <summary>
    ''' Returns Nothing for a missing number without opening a connection. The Load overloads
    ''' already reject Nothing, so this branch only matters for ReloadDataRow.
    ''' </summary>
    Private Overloads Shared Function ReadData(ByVal numeroCheptel As IdentifiantCheptel) As DataRow

        If numeroCheptel Is Nothing Then
            Return Nothing
        End If

        ' A new worker is created on every call; nothing is cached between loads.
        Dim worker As SqlServerWorker = NewEdeDataWorker.NewInstance()

        ' The names must match the parameters of belterex.sp_get_CHS. The key is split into the same
        ' two parts that FillEntityFromDataRow reads back from CpCheptel and Cheptel.
        Dim p1 As New SqlParameter("@CpCheptel", numeroCheptel.CodePays)
        Dim p2 As New SqlParameter("@Cheptel", numeroCheptel.Numero)

        ' Only one row is used. Load treats a Nothing result as a herd that was not found.
        Return worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_CHS", New SqlParameter() {p1, p2})

    End Function

    Public Overloads Shared Function Load(ByVal chept As Cheptel) As InfoCheptel
        ' Only chept is checked here. If chept.NumeroCheptel is Nothing, the other overload throws
        ' ArgumentNullException for numeroCheptel.
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
        Return Load(chept.NumeroCheptel)
    End Function

    Public Overloads Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As InfoCheptel
        ' Throws for Nothing instead of returning Nothing. Only ReadData handles a missing number
        ' quietly.
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Dim row As DataRow = ReadData(numeroCheptel)

        If row IsNot Nothing Then
            ' The single row is passed to the base class with position 1.
            Return New InfoCheptel(row, 1)
        Else
            ' A herd that was not found gives Nothing, not an exception, so callers must check the
            ' result.
            Return Nothing
        End If
    End Function

#End Region

End Class

End Namespace
