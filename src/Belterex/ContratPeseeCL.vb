' Represents one weighing contract for a herd, read through the
' belterex.sp_get_CL_CONTRAT_ChepDtRech stored procedure for a given search date. Load runs the
' query and, when a row comes back, builds the object from it; FillEntityFromDataRow maps each
' column into a private field, rebuilding the herd identifier from the Cheptel column and deriving
' the department from it. The same fields go through the fast serializer in a fixed order that the
' reader mirrors. Most properties return the stored fields, while Cheptel, TypeProtocolePeseeCL
' and its label query other objects on every read, and reloading from the database is refused.
Imports Lordaren.Data
Imports Lordaren.Elevage.Objets.Belterex.DictionarySpecialized
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports GallaTor.TimeDateHelpers

Namespace Belterex
''' <summary>
'''Contrat de pes�es CL. Ex-'RV-Contrat'
''' </summary>
<Serializable()> _
Public NotInheritable Class ContratPeseeCL
    Inherits DataEntity
    Implements ICopyable(Of ContratPeseeCL)

#Region "Champs"

    ''' <summary>
    ''' Each field mirrors one column of the contract row, and the declaration order matches the
    ''' order used by the fast serializer below.
    ''' </summary>
    Private _CodPays As String
    Private _UL As String
    Private _AdhCLDeb As DateOnly
    Private _NatureContrat As String
    Private _CodRespMesur As String
    Private _CodRobTrai As String
    Private _FRPACL As String
    Private _LibRobTrai As String
    Private _AdhCLFin As DateOnly
    Private _CodPreRobTrai As Boolean
    Private _SectCL As String

    ''' <summary>
    ''' When filled from a row, _Cheptel is built with country "FR" and _Departement is computed
    ''' from it, so the two must be changed together.
    ''' </summary>
    Private _Cheptel As IdentifiantCheptel
    Private _Departement As Departement

#End Region 'Champs

#Region "Ctor"

    ''' <summary>
    ''' Private: instances are created by Load, which passes the fetched row with position 1.
    ''' </summary>
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    ''' <summary>
    ''' Deserialization constructor; the owned fields are restored by InternalDeserializeOwnedData.
    ''' </summary>
    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region 'Ctor

#Region "S�rialisation"

    ''' <summary>
    ''' Adds nothing to the base data; the contract fields travel through InternalSerializeOwnedData
    ''' instead.
    ''' </summary>
    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    '''S�rialisation des donn�es perso de l'objet
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <param name="context"></param>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ' The base data is written first, so InternalDeserializeOwnedData must also read the base
        ' part before its own fields.
        If (writer Is Nothing) Then Throw (New ArgumentNullException(NameOf(writer)))
        MyBase.InternalSerializeOwnedData(writer, context)

        ' Fields are written in a fixed order; InternalDeserializeOwnedData must read them back in
        ' exactly this order and with the matching method, or every later field is misread.
        writer.WriteOptimized(_CodPays)
        writer.WriteOptimized(_UL)
        writer.WriteOptimized(_AdhCLDeb)
        writer.WriteOptimized(_NatureContrat)
        writer.WriteOptimized(_CodRespMesur)
        writer.WriteOptimized(_CodRobTrai)
        writer.WriteOptimized(_FRPACL)
        writer.WriteOptimized(_LibRobTrai)
        writer.WriteOptimized(_AdhCLFin)
        ' The flag uses plain Write rather than an optimized writer, so it must be read back with
        ' ReadBoolean.
        writer.Write(_CodPreRobTrai)
        writer.WriteOptimized(_SectCL)
        writer.WriteObject(_Cheptel)
        ' The enum is stored as its Int32 value and cast back to Departement on read.
        writer.WriteOptimized(CInt(_Departement))
    End Sub

    ''' <summary>
    '''D�s�rialisation des donn�es perso de l'objet
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <param name="context"></param>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ' Reads the base part first, mirroring the write order.
        If (reader Is Nothing) Then Throw (New ArgumentNullException(NameOf(reader)))
        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            _CodPays = .ReadOptimizedString
            _UL = .ReadOptimizedString
            _AdhCLDeb = .ReadOptimizedDateOnly
            _NatureContrat = .ReadOptimizedString
            _CodRespMesur = .ReadOptimizedString
            _CodRobTrai = .ReadOptimizedString
            _FRPACL = .ReadOptimizedString
            _LibRobTrai = .ReadOptimizedString
            _AdhCLFin = .ReadOptimizedDateOnly
            _CodPreRobTrai = reader.ReadBoolean()
            _SectCL = .ReadOptimizedString
            ' DirectCast fails if the stream holds an object of another type at this position.
            _Cheptel = DirectCast(.ReadObject, IdentifiantCheptel)
            _Departement = CType(.ReadOptimizedInt32, Departement)
        End With
    End Sub

#End Region 'S�rialisation

#Region "Interface IEntiteMetier"

    ''' <summary>
    ''' The copy comes from CopyCore and is cast back to this type.
    ''' </summary>
    Public Function Copy() As ContratPeseeCL Implements ICopyable(Of ContratPeseeCL).Copy
        Return DirectCast(CopyCore(), ContratPeseeCL)
    End Function

    ''' <summary>
    ''' The contract is identified by its UL number.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            'Retourne le N�UL
            Return _UL
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Contrat Pes�ee CL"
        End Get
    End Property

#End Region 'Interface IEntiteMetier

#Region "Rechargement initial"

    ''' <summary>
    ''' ToString on a DBNull column yields an empty string, so nullable text columns here end up as
    ''' String.Empty rather than Nothing.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        If (dRow Is Nothing) Then Throw (New ArgumentNullException(NameOf(dRow)))

        _CodPays = dRow.Item("CodPays").ToString
        _UL = dRow.Item("UL").ToString
        _AdhCLDeb = DateOnlyHelper.FromDB(dRow, "AdhCLDeb")
        _NatureContrat = dRow.Item("NatureContrat").ToString
        _CodRespMesur = dRow.Item("CodRespMesur").ToString
        _CodRobTrai = If(dRow.IsNull("CodRobTrai") = False, dRow.Item("CodRobTrai").ToString, String.Empty)
        ' Trailing spaces are removed at load; for example a stored "A  " becomes "A", which is
        ' the value later passed to the protocol lookup.
        _FRPACL = dRow.Item("FRPACL").ToString.Trim
        _LibRobTrai = dRow.Item("LibRobTrai").ToString
        _AdhCLFin = DateOnlyHelper.FromDB(dRow, "AdhCLFin")
        ' CBool needs a non-null value here, so the CodPreRobTrai column must always be filled.
        _CodPreRobTrai = CBool(dRow.Item("CodPreRobTrai"))
        _SectCL = If(dRow.IsNull("SectCL") = False, dRow.Item("SectCL").ToString, String.Empty)
        ' The country is fixed to "FR" whatever CodPays holds.
        _Cheptel = New IdentifiantCheptel("FR", dRow.Item("Cheptel").ToString)
        _Departement = _Cheptel.ToDepartement
    End Sub

    ''' <summary>
    ''' Reloading is refused through ThrowNoReloadSupportException; the Return that follows gives
    ''' the getter a value on every code path.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

#End Region 'Rechargement initial

#Region "Propri�t�s"

    ''' <summary>
    '''Code pays
    ''' </summary>
    Public ReadOnly Property PaysUL As String
        Get
            Return _CodPays
        End Get
    End Property

    ''' <summary>
    '''Num�ro UL
    ''' </summary>
    Public ReadOnly Property NumeroUL As String
        Get
            Return _UL
        End Get
    End Property

    ''' <summary>
    '''Date de d�but du contrat
    ''' </summary>
    Public ReadOnly Property DateDebutContrat As DateOnly
        Get
            Return _AdhCLDeb
        End Get
    End Property

    ''' <summary>
    '''Nature du contrat
    ''' </summary>
    Public ReadOnly Property NatureContrat As String
        Get
            Return _NatureContrat
        End Get
    End Property

    ''' <summary>
    '''Responsable des mesures
    ''' </summary>
    Public ReadOnly Property ResponsableMesure As String
        Get
            Return _CodRespMesur
        End Get
    End Property

    ''' <summary>
    '''Nombre de traites observ�
    ''' </summary>
    Public ReadOnly Property CodeNombreTraiteObserve As String
        Get
            Return _CodRobTrai
        End Get
    End Property

    ''' <summary>
    '''Fr�quence de passage
    ''' </summary>
    Public ReadOnly Property FrequencePassage As String
        Get
            ' Trimmed again on read, so values restored by deserialization are also returned
            ' without padding.
            Return _FRPACL.Trim
        End Get
    End Property

    ''' <summary>
    '''Libell� du nombre de traitst observ�s
    ''' </summary>
    Public ReadOnly Property LibelleNombreTraiteObserve As String
        Get
            Return _LibRobTrai
        End Get
    End Property

    ''' <summary>
    '''Date de fin du contrat
    ''' </summary>
    Public ReadOnly Property DateFinContrat As DateOnly
        Get
            Return _AdhCLFin
        End Get
    End Property

    ''' <summary>
    '''Pr�sence d'un robot (?)
    ''' </summary>
    Public ReadOnly Property PresenceRobot As Boolean
        Get
            Return _CodPreRobTrai
        End Get
    End Property

    ''' <summary>
    '''Secteur
    ''' </summary>
    Public ReadOnly Property Secteur As String
        Get
            Return _SectCL
        End Get
    End Property

    ''' <summary>
    '''Num�ro du cheptel
    ''' </summary>
    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return _Cheptel
        End Get
    End Property

    ''' <summary>
    '''D�partement
    ''' </summary>
    Public ReadOnly Property Departement As Departement
        Get
            Return _Departement
        End Get
    End Property

    ''' <summary>
    '''Cheptel
    ''' </summary>
    Public ReadOnly Property Cheptel As Cheptel
        Get
            ' Not cached: each read loads the herd again from its identifier.
            Return Cheptel.Load(_Cheptel)
        End Get
    End Property

    ''' <summary>
    '''Type de protocole de pesee associ�
    ''' </summary>
    Public ReadOnly Property TypeProtocolePeseeCL As TypageProtocolePeseeCL
        Get
            'Pour r�cup�rer la clef du type de contrat, il faut utiliser le dictionnaire de conversion.

            'Est ce qu'on est en clef ?
            Dim uL = UniteLaitiere.Load(_Cheptel)
            ' isClef is False when no milk unit is found for the herd, otherwise it takes the
            ' unit's CodeClef; the dictionary then resolves the protocol type from the measuring
            ' party, the observed milking code, the visit frequency and this flag.
            Dim isClef As Boolean = If(uL IsNot Nothing, uL.CodeClef, False)

            'R�cup�ration via le dictionnaire de d�finition des types de contrat.
            Return TypeProtocolePeseeCLDictionary.GetTypeContratCL(_CodRespMesur, _CodRobTrai, _FRPACL, isClef)
        End Get
    End Property

    ''' <summary>
    '''Libell� du type de protocole de pesee associ�
    ''' </summary>
    Public ReadOnly Property LibelleTypeProtocolePeseeCL As String
        Get
            ' A new dictionary is created on each call.
            Dim dico As New TypeProtocolePeseeCLDictionary
            ' TypeProtocolePeseeCL is evaluated twice below, so the milk unit lookup runs twice
            ' per call; a type missing from the dictionary yields the text "## ERROR ##".
            If dico.ContainsKey(Me.TypeProtocolePeseeCL) = False Then Return "## ERROR ##"
            Return dico(Me.TypeProtocolePeseeCL)
        End Get
    End Property

    ''' <summary>
    '''Indique si le contrat est clos ou non
    ''' </summary>
    Public ReadOnly Property ContratClos As Boolean
        Get
            ' Compares with Nothing, the default value of the date type, so an open contract is
            ' one whose AdhCLFin holds that default.
            Return Me.DateFinContrat <> Nothing
        End Get
    End Property

#End Region 'Propri�t�s

#Region "Shared"

    ''' <summary>
    ''' Delegates to the overload taking the herd identifier, after rejecting a null herd.
    ''' </summary>
    Public Shared Function Load(ByVal chept As Cheptel, ByVal dtRech As DateOnly) As ContratPeseeCL
        If (chept Is Nothing) Then Throw (New ArgumentNullException(NameOf(chept)))
        Return Load(chept.NumeroCheptel, dtRech)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtRech As DateOnly) As ContratPeseeCL
        If (numeroCheptel Is Nothing) Then Throw (New ArgumentNullException(NameOf(numeroCheptel)))
        ' The procedure receives the search date and the herd number; the row it returns describes
        ' the contract matching that date.
        Dim dt = NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_CL_CONTRAT_ChepDtRech",
                                                                New Microsoft.Data.SqlClient.SqlParameter("@DtRech", dtRech),
                                                                New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero))
        ' No row means no contract for that herd and date, and the caller gets Nothing.
        If dt IsNot Nothing Then Return New ContratPeseeCL(dt, 1)

        Return Nothing
    End Function

#End Region 'Shared

End Class
End Namespace
