' Represents one configured table of a load process: its title, the local target table, how that
' table is cleared (a mode plus optional WHERE conditions), the mandatory loading stored procedure
' with optional ones run before and after it, and run statistics (last successful update, row
' count, duration). Rows come from progs.sp_get_MAJIC_TABLES through ReadData and are mapped by
' FillEntityFromDataRow. The parent Element and the child SQL instruction collection are loaded
' lazily on first property access. Saving follows the base entity pipeline: OnValidating gates the
' save, and the DependanceUpdate overrides persist the child instructions around the table row.
' Binary state goes through InternalSerializeOwnedData and InternalDeserializeOwnedData, which
' must keep the same field order.
Option Strict ON
Option Explicit ON
Option Infer OFF

Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports GallaTor.Data
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.Core.SqlServer
Imports Microsoft.Data.SqlClient
Imports GallaTor.UI.Core

Namespace MajIC
    <Serializable()>
    Public NotInheritable Class Table
        Inherits NewBelterexUpdatableDataEntity
        Implements ICopyable(Of Table)

#Region "Donn�es"
        ' ID
        Private _CdElement As Int32

        ' Attributes
        Private _TitreTable As String
        ''' <summary>
        ''' Optional procedure for before the load; when set, OnValidating requires it to be in the
        ''' same database as _SpChargement.
        ''' </summary>
        Private _SpDebut As StoredProcs
        Private _NomTableLocale As String
        Private _ModeEffacement As ModeEffacement
        ''' <summary>
        ''' WHERE-clause conditions only, used when the mode is EffacementParSql;
        ''' FillEntityFromDataRow sets String.Empty when the database column is null.
        ''' </summary>
        Private _CondEffacement As String
        Private _SpChargement As StoredProcs
        Private _SpFin As StoredProcs

        ' Valeurs de contr�le:
        Private _DtMajOK As Date
        Private _NbEnr As Int32
        ''' <summary>
        ''' Execution time in TimeSpan ticks (100 ns units); 0 means not measured and shows as N/A.
        ''' </summary>
        Private _TpsExec As Int64

        ' Related Objects
        Private _Loaded_Element As Boolean
        ''' <summary>
        ''' Lazy-loaded parent element, valid only while _Loaded_Element is True.
        ''' </summary>
        Private _Element As Element

        ''' <summary>
        ''' Set once the collection has been read or created; DependanceUpdateBeforeModifying relies
        ''' on it to avoid loading instructions just to save them.
        ''' </summary>
        Private _Loaded_InstructionsSql As Boolean
        ''' <summary>
        ''' Declared WithEvents, so every assignment, including the one in deserialization, moves
        ''' the ListChanged handler to the new collection instance.
        ''' </summary>
        Private WithEvents _InstructionsSql As InstructionSqlCollection
#End Region

#Region "Initialisation"
        ''' <summary>
        ''' A new entity gets empty StoredProcs objects so the FullName getters, which dereference
        ''' these fields, work before anything is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me._SpChargement = New StoredProcs
            Me._SpDebut = New StoredProcs
            Me._SpFin = New StoredProcs
        End Sub

        ''' <summary>
        ''' Row constructor used by Load, which passes the row from ReadData and 1 as its position.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#End Region

#Region "Persistable"
#Region "Serializable"

#Region "SerializationInfo"
        ''' <summary>
        ''' Both serialization hooks only delegate to the base; this class's fields travel through
        ''' the InternalSerializeOwnedData and InternalDeserializeOwnedData overrides below.
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

#Region "Serialization optimis�e"
        'Note : La s�rialisation des collections est effectu�e directement
        'par les objets eux m�me, notamment pour des raisons d'optimisation.
        'De ce fait, les 3 m�thodes overrider du pattern d'impl�mentation
        'IPersistable sont �galement utilis�es pour les collections imbriqu�es
        '(objets propri�taires d'objets)

        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")

            ' Base data is written first; InternalDeserializeOwnedData reads in exactly this
            ' order, so any field added here must be added at the same position there.
            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(Me._CdElement) 'Le code de l'�l�ment doit figurer avant sa d�finition dans le cache de s�rialiation et uniquement comme cl�.

            writer.WriteOptimized(Me._TitreTable)
            writer.WriteObject(Me._SpDebut)
            writer.WriteOptimized(Me._NomTableLocale)
            ' The enum is stored as its Int32 value and cast back to ModeEffacement on read.
            writer.WriteOptimized(CInt(Me._ModeEffacement))
            writer.WriteOptimized(Me._CondEffacement)
            writer.WriteObject(Me._SpChargement)
            writer.WriteObject(Me._SpFin)

            'Valeurs de contr�le:
            writer.WriteOptimized(Me._DtMajOK)
            writer.WriteOptimized(Me._NbEnr)
            writer.WriteOptimized(Me._TpsExec)

            'Related Objects
            writer.Write(Me._Loaded_Element)
            ' Each related object follows its loaded flag, so a deserialized copy keeps its
            ' lazy-loading state instead of querying again for objects it already carries.
            writer.WriteObject(Me._Element)

            writer.Write(Me._Loaded_InstructionsSql)
            writer.WriteObject(Me._InstructionsSql)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                ' Reads mirror the write order field for field; a mismatch would shift every later
                ' value.
                Me._CdElement = .ReadOptimizedInt32
                Me._TitreTable = .ReadOptimizedString
                Me._SpDebut = CType(.ReadObject(), StoredProcs)
                Me._NomTableLocale = .ReadOptimizedString
                Me._ModeEffacement = CType(.ReadOptimizedInt32, ModeEffacement)
                Me._CondEffacement = .ReadOptimizedString
                Me._SpChargement = CType(.ReadObject(), StoredProcs)
                Me._SpFin = CType(.ReadObject(), StoredProcs)

                'Valeurs de contr�le:
                Me._DtMajOK = .ReadOptimizedDateTime
                Me._NbEnr = .ReadOptimizedInt32
                Me._TpsExec = .ReadOptimizedInt64

                'Related Objects
                Me._Loaded_Element = .ReadBoolean
                Me._Element = CType(.ReadObject(), Element)

                Me._Loaded_InstructionsSql = .ReadBoolean
                ' Assigning the WithEvents field reconnects the ListChanged handler to the
                ' deserialized collection.
                Me._InstructionsSql = CType(.ReadObject(), InstructionSqlCollection)
            End With
        End Sub

#End Region

#Region "ICopyable"
        Public Function Copy() As Table Implements ICopyable(Of Table).Copy
            Return CType(MyBase.CopyCore(), Table)
        End Function
#End Region

#End Region

#End Region

#Region "Gestion de la connexion � la base de donn�es"
        Protected Overloads Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Reload reuses the same single-row stored procedure as Load, keyed by the current
                ' primary key.
                Return Table.ReadData(Me.IdTable)
            End Get
        End Property

        ''' <summary>
        ''' Maps one row onto the fields by assigning them directly, so no PropertyChanging or
        ''' PropertyChanged events are raised while loading.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            ' The primary key is held by the base class; IdTable reads it back.
            MyBase.SetObjectDatabasePrimaryKeyValue(CInt(dRow("IdTable")))

            ' CdElement and ModeEffacement are cast without a null check, so a DBNull in either
            ' column raises InvalidCastException.
            Me._CdElement = CType(dRow("CdElement"), Int32)
            ' DBNull.ToString returns an empty string, so null titles and local table names become
            ' String.Empty.
            Me._TitreTable = dRow("TitreTable").ToString
            Me._NomTableLocale = dRow("NomTableLocale").ToString
            Me._ModeEffacement = CType(dRow("ModeEffacement"), ModeEffacement)
            Me._CondEffacement = If(dRow.IsNull("SqlEffacement"), String.Empty, dRow("SqlEffacement").ToString)

            ' A null DtMaj becomes the default Date, which LibelleMajOk shows as N/A; null NbEnr
            ' and TpsExec become 0, which their display properties also show as N/A.
            Me._DtMajOK = If(dRow.IsNull("DtMaj"), Nothing, CType(dRow("DtMaj"), Date))
            Me._NbEnr = If(dRow.IsNull("NbEnr"), 0, CType(dRow("NbEnr"), Int32))
            Me._TpsExec = If(dRow.IsNull("TpsExec"), 0, CType(dRow("TpsExec"), Long))

            'Proc�dures stock�es:
            Dim bdName As String = If(dRow.IsNull("BDLocale"), String.Empty, dRow("BDLocale").ToString)
            ' All three procedures are built with the same BDLocale database name. A null
            ' ProcChargement also gives an empty name through DBNull.ToString, so it becomes an
            ' empty StoredProcs that OnValidating rejects.
            Dim spName As String = dRow("ProcChargement").ToString()
            If String.IsNullOrEmpty(spName) Then
                Me._SpChargement = New StoredProcs()
            Else
                Me._SpChargement = New StoredProcs(bdName, spName)
            End If

            spName = If(dRow.IsNull("ProcDebut"), String.Empty, dRow("ProcDebut").ToString())
            If String.IsNullOrEmpty(spName) Then
                Me._SpDebut = New StoredProcs()
            Else
                Me._SpDebut = New StoredProcs(bdName, spName)
            End If

            spName = If(dRow.IsNull("ProcFin"), String.Empty, dRow("ProcFin").ToString())
            If String.IsNullOrEmpty(spName) Then
                Me._SpFin = New StoredProcs()
            Else
                Me._SpFin = New StoredProcs(bdName, spName)
            End If

            'Si les donn�es sont recharg�es, on force la d�connexion de l'objet li�:            
            Me._Loaded_Element = False
        End Sub

        ''' <summary>
        ''' Runs after the table row is inserted, when IdTable is known: each instruction that is
        ''' not Clean gets the new id as CodeTable and is saved on its own; the first failed save
        ''' returns False before the base step runs.
        ''' </summary>
        Protected Overrides Function DependanceUpdateAfterAdding() As Boolean

            For Each SQL As InstructionSql In Me.InstructionsSql
                If SQL.DataState = DataState.Clean Then Continue For 'Ligne jamais modifi�e par l'utilisateur
                SQL.CodeTable = Me.IdTable
                If Not SQL.SaveToDatabase Then Return False
            Next

            Return MyBase.DependanceUpdateAfterAdding
        End Function

        Protected Overrides Function DependanceUpdateBeforeModifying() As Boolean
            ' Saves instructions only if they were already loaded and are dirty; AndAlso
            ' short-circuits, so a collection never read is not fetched from the database just to
            ' be saved, and a failed save returns False.
            If Me._Loaded_InstructionsSql AndAlso
               Not Me.InstructionsSql Is Nothing AndAlso
               Me.InstructionsSql.IsDirty AndAlso
                Not Me.InstructionsSql.SaveToDatabase() Then Return False

            Return MyBase.DependanceUpdateBeforeModifying
        End Function

        Protected Overrides Function DependanceUpdateBeforeDeleting() As Boolean
            ' Unlike the modify path, reading InstructionsSql here triggers the lazy load when it
            ' has not happened yet.
            If Not Me.InstructionsSql Is Nothing AndAlso
                Me.InstructionsSql.IsDirty AndAlso
                Not Me.InstructionsSql.SaveToDatabase() Then Return False

            Return MyBase.DependanceUpdateBeforeDeleting
        End Function
#End Region

#Region "Validations"
        ''' <summary>
        ''' Checks run in a fixed order and stop at the first failure: one warning is shown,
        ''' e.Validated is set to False and the remaining checks are skipped.
        ''' </summary>
        Protected Overrides Sub OnValidating(e As GallaTor.Objets.Core.ValidatingEventArgs)
            MyBase.OnValidating(e)

            If e Is Nothing Then Throw New ArgumentNullException("e")

            ' On recherche le maximum de cas simple possibles avec une gestion
            ' appropri�e des valeurs par d�faut par rapport aux valeurs null de la BDD

            ' Validations des donn�es de type Integer
            If Me._CdElement = 0 And Me.DataState <> GallaTor.Objets.Core.DataState.Deleted Then
                ' The element code is not required when the entity is in the Deleted state.
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le code de l'élément rattaché est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' Validations des donn�es string -----------------------------------------------------------

            ' Titre de la table
            If String.IsNullOrEmpty(Me._TitreTable) Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le nom de la table est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' Mode d'effacement
            If Me._ModeEffacement = Lordaren.Elevage.Objets.MajIC.ModeEffacement.NonDefini Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le mode d'effacement doit être défini !")
                e.Validated = False
                Exit Sub
            End If

            ' Conditions d'effacement
            If String.IsNullOrEmpty(Me._CondEffacement) And
                Me._ModeEffacement = Lordaren.Elevage.Objets.MajIC.ModeEffacement.EffacementParSql Then
                ' Example: mode EffacementParSql with an empty condition stops here; with 'Annee =
                ' 2020' it passes this check and the three keyword checks below.
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Les conditions d'effacement de la table locale sont obligatoire si l'effacement de la table locale est réglé sur 'EffacementParSql' !")
                e.Validated = False
                Exit Sub
            End If

            ' Conditions d'effacement sans clause 'DELETE FROM <table-name> WHERE' : info renseign� automatiquement par le moteur de traitement
            If If(Me._CondEffacement, String.Empty).Contains("DELETE") And
                 Me._ModeEffacement = Lordaren.Elevage.Objets.MajIC.ModeEffacement.EffacementParSql Then
                ' If(..., String.Empty) keeps Contains from running on Nothing; the match is
                ' case-sensitive, so 'WHERE Annee = 2020' passes the DELETE and FROM checks and is
                ' rejected by the WHERE check.
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Les conditions d'effacement doivent se limiter aux conditions de la clause 'WHERE' car l'instruction SQL d'effacement ('DELETE FROM table WHERE conditions;') est construite automatiquement lors du traitement.")
                e.Validated = False
                Exit Sub
            End If

            ' Conditions d'effacement sans clause 'FROM <table-name>' : info renseign� automatiquement par le moteur de traitement
            If If(Me._CondEffacement, String.Empty).Contains("FROM") And
                 Me._ModeEffacement = Lordaren.Elevage.Objets.MajIC.ModeEffacement.EffacementParSql Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Les conditions d'effacement doivent se limiter aux conditions de la clause 'WHERE' car l'instruction SQL d'effacement ('DELETE FROM table WHERE conditions;') est construite automatiquement lors du traitement.")
                e.Validated = False
                Exit Sub
            End If

            ' Conditions d'effacement sans clause 'WHERE' : info renseign� automatiquement par le moteur de traitement
            If If(Me._CondEffacement, String.Empty).Contains("WHERE") And
                 Me._ModeEffacement = Lordaren.Elevage.Objets.MajIC.ModeEffacement.EffacementParSql Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Les conditions d'effacement doivent se limiter aux conditions de la clause 'WHERE' car l'instruction SQL d'effacement ('DELETE FROM table WHERE conditions;') est construite automatiquement lors du traitement.")
                e.Validated = False
                Exit Sub
            End If

            ' Nom de la table locale
            If String.IsNullOrEmpty(Me._NomTableLocale) Then
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "Le nom de la table locale est obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' Objets proc�dures stock�es (obligatoire):

            ' Proc�dure stock�e de chargement de la table (obligatoire)            
            If Me._SpChargement Is Nothing OrElse
                Me._SpChargement.IsEmpty Then
                ' Checking the loading procedure first also ensures _SpChargement is not Nothing
                ' when its DBName is compared below.
                UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "La procédure de chargement obligatoire !")
                e.Validated = False
                Exit Sub
            End If

            ' Proc�dure stock�e � traiter avant le chargement de la table (facultative mais doit �tre coh�rente si d�finie)         
            If Not Me._SpDebut Is Nothing AndAlso
                Not Me._SpDebut.IsEmpty Then
                ' Optional procedures are compared only when set; a mismatch can come from the
                ' FullName setters, which build each StoredProcs from its own full name.
                If Me._SpDebut.DBName <> Me._SpChargement.DBName Then
                    UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "La procédure à traiter avant le chargement doit figurer dans la même base de données que la procédure de chargement !")
                    e.Validated = False
                    Exit Sub
                End If
            End If

            ' Proc�dure stock�e � traiter apr�s le chargement de la table (facultative mais doit �tre coh�rente si d�finie)          
            If Not Me._SpFin Is Nothing AndAlso
                Not Me._SpFin.IsEmpty Then
                If Me._SpFin.DBName <> Me._SpChargement.DBName Then
                    UserMessage.MessageWarning(WarnTitleSaisieIncomplete, "La procédure à traiter après le chargement doit figurer dans la même base de données que la procédure de chargement !")
                    e.Validated = False
                    Exit Sub
                End If
            End If

        End Sub
#End Region

#Region "Delete"
        ''' <summary>
        ''' Calls DeleteAll on the instruction collection, loading it first if needed, before the
        ''' base deletion, so the table's SQL instructions are handled ahead of the table row.
        ''' </summary>
        Public Overrides Function Delete() As Boolean
            'On efface tous les ordres SQL

            Me.InstructionsSql.DeleteAll()

            Return MyBase.Delete()
        End Function
#End Region

#Region "Propri�t�s"

#Region "Informations d'identit�"
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return Me.IdTable.ToNumberInvariantString
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Table MAJIC"
            End Get
        End Property
#End Region

#Region "Cl� primaire"
        Public ReadOnly Property IdTable() As Int32
            Get
                Return CType(MyBase.DatabasePrimaryKeyValue, Int32)
            End Get
        End Property
#End Region

        Public Property CodeElement As Int32
            Get
                Return Me._CdElement
            End Get
            Set(ByVal value As Int32)
                ' Object.Equals skips assignments of an equal value, so PropertyChanging and
                ' PropertyChanged fire only on a real change; every setter below follows the same
                ' pattern.
                If Not Object.Equals(Me._CdElement, value) Then
                    MyBase.OnPropertyChanging("CodeElement")
                    Me._CdElement = value
                    ' Changing the code invalidates the cached Element so the next read of Element
                    ' loads the one matching the new code.
                    Me._Loaded_Element = False
                    MyBase.OnPropertyChanged("CodeElement")
                End If
            End Set
        End Property

        Public Property TitreTable As String
            Get
                Return Me._TitreTable
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(Me._TitreTable, value) Then
                    MyBase.OnPropertyChanging("TitreTable")
                    Me._TitreTable = value
                    MyBase.OnPropertyChanged("TitreTable")
                End If
            End Set
        End Property

        Public Property ProcDebutFullName As String
            Get
                Return Me._SpDebut.Id
            End Get
            Set(value As String)
                ' Compares full names, then replaces the whole StoredProcs object built from the
                ' new name; both ProcDebutFullName and ProcDebut are notified because ProcDebut
                ' returns that object.
                If Not Object.Equals(Me._SpDebut.Id, value) Then
                    MyBase.OnPropertyChanging("ProcDebutFullName", "ProcDebut")
                    Me._SpDebut = New StoredProcs(value)
                    MyBase.OnPropertyChanged("ProcDebutFullName", "ProcDebut")
                End If
            End Set
        End Property

        Public ReadOnly Property ProcDebut As StoredProcs
            Get
                Return Me._SpDebut
            End Get
        End Property

        Public Property ProcChargementFullName As String
            Get
                Return Me._SpChargement.Id
            End Get
            Set(value As String)
                If Not Object.Equals(Me._SpChargement.Id, value) Then
                    MyBase.OnPropertyChanging("ProcChargementFullName", "ProcChargement")
                    Me._SpChargement = New StoredProcs(value)
                    MyBase.OnPropertyChanged("ProcChargementFullName", "ProcChargement")
                End If
            End Set
        End Property

        Public ReadOnly Property ProcChargement As StoredProcs
            Get
                Return Me._SpChargement
            End Get
        End Property

        Public Property NomTableLocale() As String
            Get
                Return Me._NomTableLocale
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(Me._NomTableLocale, value) Then
                    MyBase.OnPropertyChanging("NomTableLocale")
                    Me._NomTableLocale = value
                    MyBase.OnPropertyChanged("NomTableLocale")
                End If
            End Set
        End Property

        Public Property ModeEffacement() As ModeEffacement
            Get
                Return Me._ModeEffacement
            End Get
            Set(ByVal value As ModeEffacement)
                If Not Object.Equals(Me._ModeEffacement, value) Then
                    MyBase.OnPropertyChanging("ModeEffacement")
                    Me._ModeEffacement = value
                    MyBase.OnPropertyChanged("ModeEffacement")
                End If
            End Set
        End Property

        Public Property SqlEffacement() As String
            Get
                Return Me._CondEffacement
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(Me._CondEffacement, value) Then
                    MyBase.OnPropertyChanging("SqlEffacement")
                    Me._CondEffacement = value
                    MyBase.OnPropertyChanged("SqlEffacement")
                End If
            End Set
        End Property

        Public Property ProcFinFullName() As String
            Get
                Return Me._SpFin.Id
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(Me._SpFin.Id, value) Then
                    MyBase.OnPropertyChanging("ProcFinFullName", "ProcFin")
                    Me._SpFin = New StoredProcs(value)
                    MyBase.OnPropertyChanged("ProcFinFullName", "ProcFin")
                End If
            End Set
        End Property

        Public ReadOnly Property ProcFin() As StoredProcs
            Get
                Return Me._SpFin
            End Get
        End Property

        Public Property DateMajOk() As Date
            Get
                Return Me._DtMajOK
            End Get

            Set(ByVal value As Date)
                If Not Object.Equals(Me._DtMajOK, value) Then
                    ' LibelleMajOk is derived from this date, so its change is announced together
                    ' with DateMajOk.
                    MyBase.OnPropertyChanging("DateMajOk", "LibelleMajOk")
                    Me._DtMajOK = value
                    MyBase.OnPropertyChanged("DateMajOk", "LibelleMajOk")
                End If
            End Set
        End Property

        Public ReadOnly Property LibelleMajOk As String
            Get
                ' Nothing is the default Date, the value FillEntityFromDataRow assigns for a null
                ' DtMaj; any other date is shown as short date plus long time in the current
                ' culture.
                Return If(Me._DtMajOK <> Nothing, Me._DtMajOK.ToShortDateString & " " & Me._DtMajOK.ToLongTimeString, "N/A")
            End Get
        End Property

        Public Property NombreEnregristrements() As Int32
            Get
                Return Me._NbEnr
            End Get
            Set(ByVal value As Int32)
                If Not Object.Equals(Me._NbEnr, value) Then
                    MyBase.OnPropertyChanging("NombreEnregristrements", "LibelleNombreEnregristrements")
                    Me._NbEnr = value
                    MyBase.OnPropertyChanged("NombreEnregristrements", "LibelleNombreEnregristrements")
                End If
            End Set
        End Property

        Public ReadOnly Property LibelleNombreEnregristrements As String
            Get
                ' A count of 0 displays as N/A, whether it came from a null column or a real zero.
                Return If(Me._NbEnr <> 0, Me._NbEnr.ToNumberString, "N/A")
            End Get
        End Property

        Public Property TicksExecution() As Int64
            Get
                Return Me._TpsExec
            End Get
            Set(ByVal value As Int64)
                If Not Object.Equals(Me._TpsExec, value) Then
                    MyBase.OnPropertyChanging("TicksExecution", "DureeExecution")
                    ' DureeExecution is derived from the ticks, so both names are notified
                    ' together.
                    Me._TpsExec = value
                    MyBase.OnPropertyChanged("TicksExecution", "DureeExecution")
                End If
            End Set
        End Property

        Public ReadOnly Property DureeExecution As String
            Get
                ' The value is in ticks: 50,000,000 becomes a 5-second TimeSpan before
                ' ToDurationString formats it; 0 shows N/A.
                Return If(Me._TpsExec <> 0, New TimeSpan(Me._TpsExec).ToDurationString, "N/A")
            End Get

        End Property

#End Region

#Region "Objets li�s (de type 'Parent' ou de type 'R�f�rentiel'):"

        Public ReadOnly Property Element() As Element
            Get
                Me.LoadRelatedElement()
                Return Me._Element
            End Get
        End Property

        Public ReadOnly Property InstructionsSql As InstructionSqlCollection
            Get
                Me.LoadRelatedInstructionsSql()
                Return Me._InstructionsSql
            End Get
        End Property

#Region "Lazy Loading"
        Private Sub LoadRelatedElement()
            If Not Me._Loaded_Element Then
                ' Element.Load is keyed by _CdElement; a Nothing result leaves the flag False, so
                ' every later read of Element queries again.
                Me._Element = Element.Load(Me._CdElement)
                If Not Me._Element Is Nothing Then Me._Loaded_Element = True
            End If
        End Sub

        Private Sub LoadRelatedInstructionsSql()
            If Not Me._Loaded_InstructionsSql Then
                ' A Nothing result is replaced by an empty collection and the flag is set either
                ' way, so after this runs InstructionsSql returns a collection and is not queried
                ' again.
                Me._InstructionsSql = InstructionSqlCollection.Load(Me)
                If (Me._InstructionsSql Is Nothing) Then Me._InstructionsSql = InstructionSqlCollection.NewInstance
                Me._Loaded_InstructionsSql = True
            End If
        End Sub

#End Region

#Region "D�tection des modifications dans les objets embarqu�s"
        Private Sub _InstructionsSql_ListChanged(sender As Object, e As ListChangedEventArgs) Handles _InstructionsSql.ListChanged
            ' Any list change in the child collection is surfaced as a change of the
            ' InstructionsSql property; when GetElementIsProcessingMajSync returns True for the
            ' event, OnPropertyChangedWithKeepDatastate is used instead of OnPropertyChanged.
            If GetElementIsProcessingMajSync(e) Then
                MyBase.OnPropertyChangedWithKeepDatastate("InstructionsSql")
            Else
                MyBase.OnPropertyChanged("InstructionsSql")
            End If
        End Sub
#End Region

#End Region

#Region "Shared"

#Region "Shared readers"
        Private Overloads Shared Function ReadData(ByVal idTable As Int32) As DataRow
            ' Single-row read by primary key through progs.sp_get_MAJIC_TABLES; shared by Load and
            ' ReloadDataRow.
            Return Lordaren.Data.NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "progs.sp_get_MAJIC_TABLES", New SqlParameter("@IdTable", idTable))
        End Function
#End Region

#Region "Shared loaders"
        Public Overloads Shared Function Load(ByVal idTable As Int32) As Table
            Dim dRow As DataRow = Table.ReadData(idTable)

            ' A missing row yields Nothing instead of an exception, so callers must check the
            ' result.
            If Not dRow Is Nothing Then
                Return New Table(dRow, 1)
            Else
                Return Nothing
            End If

        End Function
#End Region

#End Region
    End Class
End Namespace
