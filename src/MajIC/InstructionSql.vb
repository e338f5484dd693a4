Imports Microsoft.Data.SqlClient

Namespace MajIC

    ''' <summary>
    ''' Instruction SQL utilisée pour le lancement de la mise à jour
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class InstructionSql
        Inherits NewBelterexUpdatableDataEntity
        Implements GallaTor.Objets.Core.ICopyable(Of InstructionSql)

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur par défaut. Initialise une nouvelle instance de la classe avec les valeurs par défaut.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Constructeurs privés "

        ''' <summary>
        ''' Constructeur privé utilisé pour créer une nouvelle instance de l'entité pour un enregistrement de données donné.
        ''' </summary>
        ''' <param name="dRow">L'enregistrement de données utilisé pour une initialisation des propriétés de l'entité.</param>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#End Region

#Region " Constructeur de désérialisation "

        '''' <summary>
        '''' Constructeur utilisé pour la désérialisation d'une instance de l'objet.
        '''' </summary>
        '''' <param name="info">Information de sérialisation.</param>
        '''' <param name="context">Contexte de sérialisation.</param>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation "

        '''  <summary>
        '''  Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo"/> with the data needed to serialize the target object.
        '''  </summary>
        ''' <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> to populate with data.</param>
        ''' <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"/>) for this serialization.</param>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Pas de données supplémentaire à sérialiser
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Sérialise les données propres aux sous-classes de cette instance dans le fichier de sérialisation fourni.
        ''' </summary>
        ''' <param name="writer">Le AddOnFileSerializationWriter utilisé pour la sérialisation.</param>
        ''' <param name="context">Le paramètre de sérialisation.</param>
        ''' <remarks>Lors du processus de sérialisation, la méthode InternalSerialize de la classe de base a déjà été invoquée avant cette méthode.</remarks>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")

            ' Doit commencer par appeler l'héritage !
            MyBase.InternalSerializeOwnedData(writer, context)

            ' ----- Bloc de lecture optimisée des données ------
            With writer
                ' Les données de ces objets seront optimisées :
                ' 1 - Les chaînes de caractères (String) seront écrites en UTF8
                ' 2 - Les valeurs 0 et 1 seront optimisées (sans utilisation de mémoire)
                ' 3 - Les valeurs numériques seront optimisées (elles sont compressées, la mémoire utilisée est fonction de la valeur)

                ' N'oubliez pas : Plus vous avez de null, ou de zéro, meilleur sera la compression !

                .WriteOptimized(_CdTable)
                ' The enum is written as a plain Int32. Every field here must be read back in
                ' InternalDeserializeOwnedData in exactly this order, with the matching Read
                ' method. Adding, removing or reordering a field on only one side corrupts every
                ' field after it.
                .WriteOptimized(CType(_CdConnexion, Int32))
                .WriteOptimized(_SqlText)
                .WriteOptimized(_Ordre)
                .Write(_AvecDepartement)
                .WriteOptimized(_Departement)
                ' A NULL DtMaj is held as Date.MinValue, and a NULL NbEnr or TpsExec as 0. These
                ' placeholder values go through serialization like any other value.
                .WriteOptimized(_DtMajOK)
                .WriteOptimized(_NbEnr)
                .WriteOptimized(_TpsExec)
                .WriteOptimized(_TimeOut)
                ' The loaded flag is written together with the cached table. A deserialized
                ' instance then does not query the database again for a table it already holds.
                .Write(_Loaded_Table)
                .WriteObject(_Table)
            End With

        End Sub

        ''' <summary>
        ''' Désérialise les données propres aux sous-classes de l'objet sérialisé, en utilisant le fichier de sérialisation fourni.
        ''' </summary>
        ''' <param name="reader">Le AddOnSerializationReader utilisé pour la désérialisation.</param>
        ''' <param name="context">Le paramètre de sérialisation initial.</param>
        ''' <remarks>Lors du processus de désérialisation, la méthode InternalDeserialize de la classe de base a déjà été invoquée avant cette méthode.</remarks>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)

            ' Le type de bloc de données doit être strictement identique à celui des blocs sérialisés.
            ' Doit commencer par appeler l'héritage !
            If reader Is Nothing Then Throw New ArgumentNullException("reader")

            MyBase.InternalDeserializeOwnedData(reader, context)

            ' ----- Bloc de lecture optimisée des données ------
            With reader
                ' Les données de ces objets seront optimisées :
                ' 1 - Les chaînes de caractères (String) seront lues en UTF8
                ' 2 - Les valeurs 0 et 1 seront optimisées (sans utilisation de mémoire)
                ' 3 - Les valeurs numériques seront optimisées (il sont compressés, la mémoire utilisée est fonction de la valeur)

                ' N'oubliez pas : Plus vous avez de null, ou de zéro, meilleur sera la compression !

                _CdTable = .ReadOptimizedInt32
                ' Casts the stored integer back to ConnexionRechargement. The reads must follow
                ' InternalSerializeOwnedData field for field.
                _CdConnexion = CType(.ReadOptimizedInt32, ConnexionRechargement)
                _SqlText = .ReadOptimizedString
                _Ordre = .ReadOptimizedInt32
                _AvecDepartement = .ReadBoolean
                _Departement = .ReadOptimizedString
                _DtMajOK = .ReadOptimizedDateTime
                _NbEnr = .ReadOptimizedInt32
                _TpsExec = .ReadOptimizedInt64
                _TimeOut = .ReadOptimizedInt32
                ' The flag is read before the table object, in the same order as it was written.
                _Loaded_Table = .ReadBoolean
                _Table = CType(.ReadObject, Table)
            End With

        End Sub

#End Region

#Region " Clonage "

        Public Function Copy() As InstructionSql Implements GallaTor.Objets.Core.ICopyable(Of InstructionSql).Copy

            Return CType(CopyCore(), InstructionSql)

        End Function

#End Region

#Region " Surcharge pour images de luxe "

        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                ' Reload uses the same stored procedure as Load, keyed by the id set in
                ' FillEntityFromDataRow.
                Return ReadData(IdInstuctionSql)
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            ' The database id becomes the entity key, which IdInstuctionSql and
            ' IdentiteEntiteMetier both read back.
            SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdInstructionSql")))
            _CdTable = CInt(dRow("CdTable"))
            _CdConnexion = CType(CInt(dRow("CdConnexion")), ConnexionRechargement)
            _SqlText = dRow("SqlText").ToString
            _Ordre = CInt(dRow("Ordre"))
            _AvecDepartement = CBool(dRow("AvecDepartement"))
            ' Nullable columns are mapped to an empty string, Date.MinValue or 0. The display
            ' properties show "N/A" for these, so a stored count or duration of 0 looks the same
            ' as NULL.
            _Departement = If(dRow.IsNull("Departement"), String.Empty, dRow("Departement").ToString)
            _DtMajOK = If(dRow.IsNull("DtMaj"), Date.MinValue, CDate(dRow("DtMaj")))
            _NbEnr = If(dRow.IsNull("NbEnr"), 0, CInt(dRow("NbEnr")))
            _TpsExec = If(dRow.IsNull("TpsExec"), 0, CLng(dRow("TpsExec")))
            ' TimeOut is read without a NULL check, so a NULL value makes CInt throw an
            ' InvalidCastException.
            _TimeOut = CInt(dRow("TimeOut"))

            ' Clearing the flag makes the next Table access load the table for the code just read.
            _Loaded_Table = False

        End Sub

        ''' <summary>
        ''' Validation des propriétés de l'entité
        ''' </summary>
        Protected Overrides Sub OnValidating(ByVal e As GallaTor.Objets.Core.ValidatingEventArgs)
            MyBase.OnValidating(e)

            If e Is Nothing Then Throw New ArgumentNullException("e")

            ' On liste ci-dessous les champs NOT NULL dans SQL (colonnes "Requise si nouveau")
            If _CdTable = 0 And Me.DataState <> GallaTor.Objets.Core.DataState.New Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le code de la table rattachée est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            If _CdConnexion = ConnexionRechargement.NonDefini Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le type de connexion est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            If String.IsNullOrEmpty(_SqlText) Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "La requête SQL est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' An order of 0 is rejected, so Ordre must be set explicitly.
            If _Ordre = 0 Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "L'ordre d'éxecution de cette instruction est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' These two rules keep AvecDepartement and Departement in step. A department is
            ' required when the flag is set and forbidden when it is not. An empty string counts
            ' as no department.
            If String.IsNullOrEmpty(_Departement) And _AvecDepartement Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le département est obligatoire si l'instruction est réglée sur 'AvecDepartement' !")
                e.Validated = False
                Exit Sub
            End If

            If Not (String.IsNullOrEmpty(_Departement)) And Not (_AvecDepartement) Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le département ne doit pas être renseigné si l'instruction n'est pas réglée sur 'AvecDepartement' !")
                e.Validated = False
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Identifie par une valeur unique l'instance de l'entité.
        ''' </summary>
        ''' <value>Une valeur String identifiant de façon unique l'objet dans le gestionnaire d'objets ou la collection.</value>
        ''' <remarks>Cette propriété peut facilement être chargée (réécrire pour changer le comportement).</remarks>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' Invariant formatting keeps the identity the same whatever the current culture.
                Return IdInstuctionSql.ToNumberInvariantString
            End Get
        End Property

        ''' <summary>
        ''' Retourne le type de l'entité par une valeur unique de type texte en lecture seule.
        ''' </summary>
        ''' <value>Une valeur de type texte identifiant de façon unique le type de l'entité métier.</value>
        ''' <remarks>Cette propriété peut facilement être chargée (réécrire pour changer le comportement). Le type retourné doit être une valeur pouvant s'utiliser comme texte dans un message utilisateur.</remarks>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Instruction SQL MAJIC"
            End Get
        End Property

#End Region

#Region " Propriétés "

        Public ReadOnly Property IdInstuctionSql() As Int32
            Get
                Return CInt(DatabasePrimaryKeyValue)
            End Get
        End Property

        Public Property CodeTable() As Int32
            Get
                Return _CdTable
            End Get
            Set(ByVal value As Int32)
                ' Change events fire only when the value actually differs, so assigning the same
                ' value raises nothing. The same applies to every setter below.
                If Not Object.Equals(_CdTable, value) Then
                    OnPropertyChanging("CodeTable")
                    _CdTable = value
                    _Loaded_Table = False
                    OnPropertyChanged("CodeTable")
                End If
            End Set
        End Property
        Private _CdTable As Int32

        Public Property CodeConnexion() As ConnexionRechargement
            Get
                Return _CdConnexion
            End Get
            Set(ByVal value As ConnexionRechargement)
                If Not Object.Equals(_CdConnexion, value) Then
                    OnPropertyChanging("CodeConnexion")
                    _CdConnexion = value
                    OnPropertyChanged("CodeConnexion")
                End If
            End Set
        End Property
        Private _CdConnexion As ConnexionRechargement

        Public Property RequeteSql() As String
            Get
                Return _SqlText
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(_SqlText, value) Then
                    OnPropertyChanging("RequeteSql")
                    _SqlText = value
                    OnPropertyChanged("RequeteSql")
                End If
            End Set
        End Property
        Private _SqlText As String

        Public Property Ordre() As Int32
            Get
                Return _Ordre
            End Get
            Set(ByVal value As Int32)
                If Not Object.Equals(_Ordre, value) Then
                    OnPropertyChanging("Ordre")
                    _Ordre = value
                    OnPropertyChanged("Ordre")
                End If
            End Set
        End Property
        Private _Ordre As Int32

        Public Property AvecDepartement() As Boolean
            Get
                Return _AvecDepartement
            End Get
            Set(ByVal value As Boolean)
                If Not Object.Equals(_AvecDepartement, value) Then
                    OnPropertyChanging("AvecDepartement")
                    _AvecDepartement = value
                    OnPropertyChanged("AvecDepartement")
                End If
            End Set
        End Property
        Private _AvecDepartement As Boolean

        Public Property Departement() As String
            Get
                Return _Departement
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(_Departement, value) Then
                    OnPropertyChanging("Departement")
                    _Departement = value
                    OnPropertyChanged("Departement")
                End If
            End Set
        End Property
        Private _Departement As String

        Public Property DateMajOk() As Date
            Get
                Return _DtMajOK
            End Get
            Set(ByVal value As Date)
                If Not Object.Equals(_DtMajOK, value) Then
                    ' LibelleMajOk is derived from this date, so its change is announced together
                    ' with DateMajOk. The other paired properties below follow the same rule.
                    OnPropertyChanging("DateMajOk", "LibelleMajOk")
                    _DtMajOK = value
                    OnPropertyChanged("DateMajOk", "LibelleMajOk")
                End If
            End Set
        End Property
        Private _DtMajOK As Date '-- peut être NULL
        Public ReadOnly Property LibelleMajOk() As String
            Get
                ' Date.MinValue means no successful run is recorded, whether the column was NULL
                ' or the date was never set.
                If _DtMajOK <> Date.MinValue Then
                    Return (_DtMajOK.ToShortDateString & " " & _DtMajOK.ToLongTimeString)
                Else
                    Return "N/A"
                End If
            End Get
        End Property

        Public Property NombreEnregristrements() As Int32
            Get
                Return _NbEnr
            End Get
            Set(ByVal value As Int32)
                If Not Object.Equals(_NbEnr, value) Then
                    OnPropertyChanging("NombreEnregristrements", "LibelleNombreEnregristrements")
                    _NbEnr = value
                    OnPropertyChanged("NombreEnregristrements", "LibelleNombreEnregristrements")
                End If
            End Set
        End Property
        Private _NbEnr As Int32 '-- Peut être NULL
        Public ReadOnly Property LibelleNombreEnregristrements() As String
            Get
                If _NbEnr <> 0 Then
                    Return (_NbEnr.ToNumberString)
                Else
                    Return "N/A"
                End If
            End Get
        End Property

        Public Property TicksExecution() As Int64
            Get
                Return _TpsExec
            End Get
            Set(ByVal value As Int64)
                If Not Object.Equals(_TpsExec, value) Then
                    OnPropertyChanging("TicksExecution", "DureeExecution")
                    _TpsExec = value
                    OnPropertyChanged("TicksExecution", "DureeExecution")
                End If
            End Set
        End Property
        Private _TpsExec As Int64 '-- Peut être NULL
        Public ReadOnly Property DureeExecution() As String
            Get
                If _TpsExec <> 0 Then
                    ' The value is in TimeSpan ticks of 100 ns, so 10,000,000 ticks is one second
                    ' and 600,000,000 is one minute.
                    Return (New TimeSpan(_TpsExec).ToDurationString)
                Else
                    Return "N/A"
                End If
            End Get
        End Property

        Public Property TimeOutSeconds() As Int32
            Get
                Return _TimeOut
            End Get
            Set(ByVal value As Int32)
                If Not Object.Equals(_TimeOut, value) Then
                    OnPropertyChanging("TimeOutSeconds", "TimeOutInfo")
                    _TimeOut = value
                    OnPropertyChanged("TimeOutSeconds", "TimeOutInfo")
                End If
            End Set
        End Property
        Private _TimeOut As Int32
        Public ReadOnly Property TimeOutInfo() As String
            Get
                Dim pLeft As Int32 = _TimeOut
                ' Splits the timeout, given in seconds, into hours, minutes and seconds. The /
                ' operator divides as Double and CInt rounds to the nearest whole number, so a
                ' part can round up and leave a negative remainder. TimeSpan(h, m, s) adds the
                ' parts back together, so the result always equals TimeOut seconds. Example: 5400
                ' gives 2 hours (1.5 rounded up), a remainder of -1800, 30 minutes and -3600
                ' seconds, which displays as 01:30:00.
                Dim hours As Int32 = CInt(Math.Abs(pLeft / (3600)))
                pLeft -= 3600 * hours
                Dim minutes As Int32 = CInt(Math.Abs(pLeft / 60))
                pLeft -= 60 * minutes
                Return (New TimeSpan(hours, minutes, pLeft).ToString)
            End Get
        End Property

        Public ReadOnly Property Table() As Table
            Get
                LoadRelatedTable()
                Return _Table
            End Get
        End Property
        Private _Table As Table
        Private _Loaded_Table As Boolean
        Private Sub LoadRelatedTable()
            ' The flag is set only when a table is found. While the code matches no table, every
            ' Table access queries the database again and returns Nothing.
            If Not _Loaded_Table Then
                _Table = Table.Load(_CdTable)
                If _Table IsNot Nothing Then _Loaded_Table = True
            End If
        End Sub

#End Region

#Region " Méthodes d'accès aux données "

        ''' <summary>
        ''' Returns the single row the stored procedure finds for this id.
        ''' </summary>
        Private Overloads Shared Function ReadData(ByVal idInstructionSql As Int32) As DataRow

            'Begin DacFileGen Generated Code 
            Dim oDB As Lordaren.Core.Data.NewLordarenDataWorker
            oDB = Lordaren.Data.NewEdeDataWorker.NewInstance

            Return oDB.GetDataRow( _
                CommandType.StoredProcedure, "progs.sp_get_MAJIC_INSTRUCTIONSQL", _
                New SqlParameter("@IdInstructionSql", idInstructionSql))
            'End DacFileGen Generated Code 

        End Function

        Public Overloads Shared Function Load(ByVal idInstructionSql As Int32) As InstructionSql

            'Begin DacFileGen Generated Code 
            Dim dRow As DataRow = ReadData(idInstructionSql)

            If dRow IsNot Nothing Then
                ' When no row is found, Load returns Nothing rather than an empty instance.
                Return New InstructionSql(dRow, 1)
            Else
                Return Nothing
            End If
            'End DacFileGen Generated Code 

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Collection of the SQL instructions for one table. The constructor is private, so instances
    ''' come from NewInstance or Load.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class InstructionSqlCollection
        Inherits NewBaseBelterexUpdatableDataEntityCollection(Of InstructionSql)

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur par défaut privé .
        ''' </summary>
        ''' <remarks>Rendre ce constructeur public pour instancier un objet à la main.</remarks>
        Private Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Constructeur de désérialisation "

        '''' <summary>
        '''' Constructeur utilisé pour la désérialisation d'une instance de l'objet.
        '''' </summary>
        '''' <param name="info">Information de sérialisation.</param>
        '''' <param name="context">Contexte de sérialisation.</param>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation "

        '''  <summary>
        '''  Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo"/> with the data needed to serialize the target object.
        '''  </summary>
        ''' <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> to populate with data.</param>
        ''' <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"/>) for this serialization.</param>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Pas de données supplémentaire à sérialiser
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " Conteneur Sécurisé "

        ''' <summary>
        ''' Créé une nouvelle instance de la collection
        ''' </summary>
        Public Shared Shadows Function NewInstance() As InstructionSqlCollection

            Return New InstructionSqlCollection

        End Function

        ''' <summary>
        ''' Créé une nouvelle instance de la collection et peuple sa liste interne avec les éléments de l'énumération spécifiée.
        ''' </summary>
        ''' <param name="queryResult">The query result to add to the collection.</param>
        ''' <returns>A new instance of the strongly-typed collection.</returns>
        Public Shadows Shared Function NewInstance(ByVal queryResult As IEnumerable(Of InstructionSql)) As InstructionSqlCollection

            Dim newObj As InstructionSqlCollection = NewInstance()
            newObj.InitializeCollection(queryResult)
            Return newObj

        End Function

#End Region

#Region " Méthodes de chargement "

        Public Overloads Shared Function Load(ByVal tbl As Table) As InstructionSqlCollection

            Return InternalLoad(tbl, Nothing)

        End Function

        Public Overloads Shared Function Load(ByVal tbl As Table, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As InstructionSqlCollection

            Return InternalLoad(tbl, handler)

        End Function

        ''' <summary>
        ''' Remplit la liste avec les enregistrements trouvés par la requête
        ''' </summary>
        ''' <param name="handler"></param>
        Private Overloads Shared Function InternalLoad(ByVal tbl As Table, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As InstructionSqlCollection

            ' A missing table is rejected before any database access.
            If tbl Is Nothing Then Throw New ArgumentNullException("tbl")

            'Begin DacFileGen Generated Code 
            Dim oDB As Lordaren.Core.Data.NewLordarenDataWorker
            oDB = Lordaren.Data.NewEdeDataWorker.NewInstance

            Dim oCol As InstructionSqlCollection = NewInstance()
            ' The handler is attached to the collection and the worker only while this query runs,
            ' and is detached afterwards.
            ConnectDataProcessingEvents(oCol, oDB, handler)

            Dim dTable As DataTable = oDB.GetDataTable( _
                handler, CommandType.StoredProcedure, "progs.sp_getcol_MAJIC_INSTRUCTIONSQL_Table", _
                New SqlParameter("@CdTable", tbl.IdTable))

            ' When the worker returns no DataTable, Load returns Nothing rather than an empty
            ' collection, so callers must test for it.
            If dTable Is Nothing Then
                oCol = Nothing
            Else
                oCol.Fill(True, dTable)
            End If

            DisconnectDataProcessingEvents(oCol, oDB, handler)

            Return oCol
            'End DacFileGen Generated Code 

        End Function

#End Region

    End Class

End Namespace
