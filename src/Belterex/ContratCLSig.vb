' Holds one CL contract row for a cheptel, either the row found for a search date through Load or
' one of every row loaded by ContratCLSigCollection. FillEntityFromDataRow maps fixed column names
' to private fields, and the fast serializer writes and reads those fields in the same order. Most
' properties return the stored fields. Cheptel and TypeContratCL load related objects on each
' read, and TypeContratCL combines the measure, treatment and frequency codes with the
' UniteLaitiere key flag through a dictionary. The entity cannot be reloaded from the database.
Namespace Belterex

<Serializable()>
Public NotInheritable Class ContratCLSig
    Inherits GallaTor.Objets.Core.DataEntity
    Implements GallaTor.Objets.Core.ICopyable(Of ContratCLSig)

#Region " Constructeurs "

    ''' <summary>
    ''' The constructor is private, so callers obtain instances through Load rather than building
    ''' them directly.
    ''' </summary>
    Private Sub New(dRow As DataRow, rowPosition As Integer)

        MyBase.New(dRow, rowPosition)

        'Les constructeurs doivent être obligatoirement IMP
        ' et dans l'ordre

        '// 1) Remplissage des champs
        '// 2) LoadXXXXX,         procédures de chargement internes
        '// 3) NAO,               inits. d'Automate

    End Sub

#End Region

#Region " Contrat de sérialisation "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ContratCLSig"/> class with serialized data.
    ''' </summary>
    ''' <param name="info">The <see cref="SerializationInfo"/> that holds the serialized object data.</param>
    ''' <param name="context">The <see cref="StreamingContext"/> that contains contextual information about the source or destination.</param>
    ''' <filterpriority>2</filterpriority>
    Private Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Gets object data for serialization.
    ''' </summary>
    ''' <param name="info">The <see cref="SerializationInfo"/> to populate with data. </param>
    ''' <param name="context">The destination (see <see cref="StreamingContext"/>) for this serialization.</param>
    ''' <filterpriority>2</filterpriority>
    ''' <remarks>
    ''' Do not override this method. Whenever possible, implement the serialization contract by using the
    ''' <see cref="InternalSerializeOwnedData">InternalSerializeOwnedData</see> and the
    ''' <see cref="InternalDeserializeOwnedData">InternalDeserializeOwnedData</see> methods.
    ''' </remarks>
    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <inheritdoc />
    Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)

        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        MyBase.InternalSerializeOwnedData(writer, context)

        ' The write order must match InternalDeserializeOwnedData field by field, or every later
        ' value shifts. The Boolean fields use Write and ReadBoolean, not the optimized forms.
        writer.WriteOptimized(Me._CpUL)
        writer.WriteOptimized(Me._NumUL)
        writer.WriteOptimized(Me._DtDebutCL)
        writer.WriteOptimized(Me._NatureCL)
        writer.WriteOptimized(Me._ResponsableMesure)
        writer.WriteOptimized(Me._NbTraiteObserve)
        writer.WriteOptimized(Me._FreqPassage)
        writer.WriteOptimized(Me._MaitreOeuvreCL)
        writer.WriteOptimized(Me._DtFinCL)
        writer.Write(Me._PresenceRobot)
        writer.WriteOptimized(Me._Secteur)
        writer.Write(Me._CodeSituCourante)
        writer.WriteObject(Me._NumeroCheptel)
        ' The department enum is stored as its Int32 value and cast back on read, so OBasRhin,
        ' OHautRhin and the 0 value all round-trip.
        writer.WriteOptimized(CInt(Me._Departement))

    End Sub

    ''' <inheritdoc />
    Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)

        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._CpUL = .ReadOptimizedString
            Me._NumUL = .ReadOptimizedString
            Me._DtDebutCL = .ReadOptimizedDateOnly
            Me._NatureCL = .ReadOptimizedString
            Me._ResponsableMesure = .ReadOptimizedString
            Me._NbTraiteObserve = .ReadOptimizedString
            Me._FreqPassage = .ReadOptimizedString
            Me._MaitreOeuvreCL = .ReadOptimizedString
            Me._DtFinCL = .ReadOptimizedDateOnly
            Me._PresenceRobot = .ReadBoolean
            Me._Secteur = .ReadOptimizedString
            Me._CodeSituCourante = .ReadBoolean
            ' This cast holds only if the writer stored an IdentifiantCheptel or Nothing.
            Me._NumeroCheptel = CType(.ReadObject, IdentifiantCheptel)
            Me._Departement = CType(.ReadOptimizedInt32, GallaTor.Objets.References.Departement)
        End With

    End Sub

    ''' <summary>
    ''' Crée une copie exacte de l'objet (copie en profondeur).
    ''' </summary>
    ''' <returns>Une copie exacte (en profondeur) de cette instance.</returns>
    Public Shadows Function Copy() As ContratCLSig Implements GallaTor.Objets.Core.ICopyable(Of ContratCLSig).Copy
        Return DirectCast(MyBase.CopyCore(), ContratCLSig)
    End Function

#End Region

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            ' The entity is identified by its UL number.
            Return Me._NumUL
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Contrat C.L SIG (ULTYCO)"
        End Get
    End Property

#Region " Champs automate "

    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        ' This is the column-to-field map. Each field is also written and read by the serializer
        ' methods, so adding a column means adding a field, a write and a matching read.
        Me._CpUL = dRow("COPAUL").ToString
        Me._NumUL = dRow("NUMEUL").ToString
        ' Dates are converted by DateOnlyHelper.FromDB, which takes the row and the column name.
        Me._DtDebutCL = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DACOCL")
        Me._NatureCL = dRow("NACOCL").ToString
        Me._ResponsableMesure = dRow("REMESU").ToString
        Me._NbTraiteObserve = dRow("TROBCL").ToString
        ' The frequency is trimmed here and again in FrequencePassage, because it is one of the
        ' codes passed to GetTypeContratCL.
        Me._FreqPassage = dRow("FRPACL").ToString.Trim
        Me._MaitreOeuvreCL = dRow("NUMOCL").ToString
        Me._DtFinCL = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DAFICL")
        ' PRROTR and COSICO are converted with CBool directly. SECHCL is the only column checked
        ' with IsNull, and a null sector becomes String.Empty.
        Me._PresenceRobot = CBool(dRow("PRROTR"))
        Me._Secteur = If(Not dRow.IsNull("SECHCL"), dRow("SECHCL").ToString, String.Empty)
        Me._CodeSituCourante = CBool(dRow("COSICO"))
        ' The cheptel identifier is always built with country "FR" and the text of the Cheptel
        ' column.
        Me._NumeroCheptel = New IdentifiantCheptel("FR", dRow("Cheptel").ToString)
        ' Department codes "67" and "68" map to the two named values. Any other text, including an
        ' empty string, leaves the enum at its 0 value.
        Select Case dRow("Departement").ToString
            Case "67"
                Me._Departement = GallaTor.Objets.References.Departement.OBasRhin
            Case "68"
                Me._Departement = GallaTor.Objets.References.Departement.OHautRhin
            Case Else
                Me._Departement = CType(0, GallaTor.Objets.References.Departement)
        End Select

    End Sub

    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ' Reload is not supported: the getter calls ThrowNoReloadSupportException, and the
            ' Return after it is reached only if that call returns.
            MyBase.ThrowNoReloadSupportException()
            Return Nothing
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Pays de l'UL
    ''' </summary>
    Public ReadOnly Property PaysUL As String
        Get
            Return Me._CpUL
        End Get
    End Property

    ''' <summary>
    ''' Numéro de l'UL
    ''' </summary>
    Public ReadOnly Property NumeroUL As String
        Get
            Return Me._NumUL
        End Get
    End Property

    ''' <summary>
    ''' Date de lancement du Contrat de CL
    ''' </summary>
    Public ReadOnly Property DateDebutContrat As DateOnly
        Get
            Return Me._DtDebutCL
        End Get
    End Property

    Private _CpUL As String
    Private _NumUL As String
    Private _DtDebutCL As DateOnly
    Private _NatureCL As String
    Private _ResponsableMesure As String
    Private _NbTraiteObserve As String
    Private _FreqPassage As String
    Private _MaitreOeuvreCL As String
    Private _DtFinCL As DateOnly
    Private _PresenceRobot As Boolean
    Private _Secteur As String
    Private _CodeSituCourante As Boolean
    Private _Departement As GallaTor.Objets.References.Departement

    Private _NumeroCheptel As IdentifiantCheptel

    ''' <summary>
    ''' Nature du contrôle laitier au Démarrage
    ''' </summary>
    Public ReadOnly Property NatureControle As String
        Get
            Return Me._NatureCL
        End Get
    End Property

    ''' <summary>
    ''' Responsable des mesures au Démarrage
    ''' </summary>
    Public ReadOnly Property ResponsableMesure As String
        Get
            Return Me._ResponsableMesure
        End Get
    End Property

    ''' <summary>
    ''' Type de Contrôle  
    ''' </summary>
    Public ReadOnly Property CodeNombreTraiteObserve As String
        Get
            Return Me._NbTraiteObserve
        End Get
    End Property

    ''' <summary>
    ''' Fréquence de passage du contrôleur
    ''' </summary>
    Public ReadOnly Property FrequencePassage As String
        Get
            ' The value is trimmed again, which covers values restored from serialization as well
            ' as freshly filled ones.
            Return Me._FreqPassage.Trim
        End Get
    End Property

    ''' <summary>
    ''' Maitreoeuvre au démarrage
    ''' </summary>
    Public ReadOnly Property MaitreOeuvreCL As String
        Get
            Return Me._MaitreOeuvreCL
        End Get
    End Property

    ''' <summary>
    ''' Date de fin du contrât de CL
    ''' </summary>
    Public ReadOnly Property DateFinContrat As DateOnly
        Get
            Return Me._DtFinCL
        End Get
    End Property

    ''' <summary>
    ''' CL avec Robot
    ''' </summary>
    Public ReadOnly Property PresenceRobot As Boolean
        Get
            Return Me._PresenceRobot
        End Get
    End Property

    Public ReadOnly Property Secteur As String
        Get
            Return Me._Secteur
        End Get
    End Property

    Public ReadOnly Property EstSituationCourante As Boolean
        Get
            Return Me._CodeSituCourante
        End Get
    End Property

    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    Public ReadOnly Property Departement As GallaTor.Objets.References.Departement
        Get
            Return Me._Departement
        End Get
    End Property

    Public ReadOnly Property Cheptel As Cheptel
        Get
            ' The cheptel is loaded on every read with no caching.
            Return Cheptel.Load(Me._NumeroCheptel)
        End Get
    End Property

    Public ReadOnly Property TypeContratCL As TypageProtocolePeseeCL
        Get
            ' The UniteLaitiere is loaded on every read, and only its CodeClef flag is used.
            Dim uL As UniteLaitiere = UniteLaitiere.Load(Me._NumeroCheptel)
            ' isClef is True only when a UniteLaitiere is found and its CodeClef is True.
            Dim isClef As Boolean = uL IsNot Nothing AndAlso uL.CodeClef = True

            ' The type comes from GetTypeContratCL with the measure responsible, the treatment
            ' code, the frequency and the key flag. A change in the UniteLaitiere key can change
            ' the result even when no field of this entity has changed.
            Return DictionarySpecialized.TypeProtocolePeseeCLDictionary.GetTypeContratCL(Me._ResponsableMesure, Me._NbTraiteObserve, Me._FreqPassage, isClef)
        End Get
    End Property

    Public ReadOnly Property LibelleTypeContratCL As String
        Get
            ' A new dictionary is built on each read. TypeContratCL is evaluated once for the key
            ' test and again for the value, and each evaluation reloads the UniteLaitiere.
            Dim dico As New DictionarySpecialized.TypeProtocolePeseeCLDictionary

            If dico.ContainsKey(TypeContratCL) Then
                Return dico(TypeContratCL)
            End If

            ' A type with no dictionary entry gives the literal text "## ERROR ##" instead of an
            ' exception.
            Return "## ERROR ##"
        End Get
    End Property

    Public ReadOnly Property ContratClos As Boolean
        Get
            ' Any end date other than the default DateOnly marks the contract as closed.
            Return Me._DtFinCL <> Nothing
        End Get
    End Property

    Public Shared Shadows Function Load(chept As Cheptel, dtRech As DateOnly) As ContratCLSig
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        ' After rejecting a null cheptel, the call passes on with the cheptel's identifier.
        Return Load(chept.NumeroCheptel, dtRech)
    End Function

    Public Shared Shadows Function Load(numeroCheptel As IdentifiantCheptel, dtRech As DateOnly) As ContratCLSig
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        ' The query sends the search date and only the Numero part of the identifier. A returned
        ' row becomes the contract, and no row gives Nothing.
        Dim dRow As DataRow = Lordaren.Data.NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_ULTYCO_CheptelDt",
                                                                      New Microsoft.Data.SqlClient.SqlParameter("@DtRech", dtRech),
                                                                      New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero))

        If dRow IsNot Nothing Then
            Return New ContratCLSig(dRow, 1)
        End If

        Return Nothing
    End Function

End Class
End Namespace
