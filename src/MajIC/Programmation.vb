Imports Microsoft.Data.SqlClient

Namespace MajIC

    ''' <summary>
    ''' Ligne de programmation de MAJIC pour définir par élément les quantitatifs et libellés
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class Programmation
        Inherits NewBelterexUpdatableDataEntity
        Implements GallaTor.Objets.Core.ICopyable(Of Programmation)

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

                .WriteOptimized(_CdProg)
                ' _CdProg is written as a string and _CdElement as an Int32. The reader must use
                ' ReadOptimizedString and then ReadOptimizedInt32, in the same order.
                .WriteOptimized(_CdElement)

                ' The cached element and its loaded flag travel with the entity, so a deserialized
                ' copy does not reload it.
                .Write(_Loaded_Element)
                .WriteObject(_Element)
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

                _CdProg = .ReadOptimizedString
                ' The read order must match InternalSerializeOwnedData exactly.
                _CdElement = .ReadOptimizedInt32

                _Loaded_Element = .ReadBoolean
                _Element = CType(.ReadObject, Element)

            End With

        End Sub

#End Region

#Region " Clonage "

        Public Function Copy() As Programmation Implements GallaTor.Objets.Core.ICopyable(Of Programmation).Copy

            Return CType(CopyCore(), Programmation)

        End Function

#End Region

#Region " Surcharge pour images de luxe "

        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                ' The entity has no single database id. It is reloaded, like Load, by the pair of
                ' element code and programme code.
                Return ReadData(CodeElement, CodeProgramme)
            End Get
        End Property

        ''' <summary>
        ''' One stored procedure handles the save, and mode is passed through to it as a single
        ''' character.
        ''' </summary>
        Protected Overrides Function InternalSaveEntityToDatabase(ByVal mode As String) As Boolean

            Dim result As GallaTor.Data.QueryResult

            Dim paramMODE As New SqlParameter("@MODE", SqlDbType.Char, 1)
            ' Programme codes are sent as fixed-length values of two characters.
            Dim paramCdProg As New SqlParameter("@CdProg", SqlDbType.Char, 2)
            Dim paramCdElt As New SqlParameter("@CdElement", SqlDbType.Int)
            Dim paramUSER As New SqlParameter("@UserId", SqlDbType.Int)

            paramMODE.Value = FillParameter(mode)
            paramCdProg.Value = FillParameter(Me.CodeProgramme)
            paramCdElt.Value = FillParameter(Me.CodeElement)
            paramUSER.Value = 1

            ' With CommandType.StoredProcedure, SqlClient binds parameters by name, so this order
            ' need not match the order they were declared in.
            result = ExecuteNonQuery(CommandType.StoredProcedure, "progs.Action_MAJIC_PROG", paramMODE, paramCdElt, paramCdProg, paramUSER)

            ' Résultat du storeproc :
            Return ProcessEntityWithUpdateResults(result)

        End Function

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)

            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            ' No primary key value is set here; the entity is keyed by CdProg and CdElement.
            _CdProg = dRow("CdProg").ToString
            _CdElement = CInt(dRow("CdElement"))

            ' On vide les propriétés "lazy load" externes
            _Element = Nothing
            _Loaded_Element = False

        End Sub

        ''' <summary>
        ''' Validation des propriétés de l'entité
        ''' </summary>
        Protected Overrides Sub OnValidating(ByVal e As GallaTor.Objets.Core.ValidatingEventArgs)
            MyBase.OnValidating(e)

            If e Is Nothing Then Throw New ArgumentNullException("e")

            ' On liste ci-dessous les champs NOT NULL dans SQL (colonnes "Requise si nouveau")
            If String.IsNullOrEmpty(_CdProg) Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le code du programme est obligatoire !")
                e.Validated = False
                Exit Sub
            End If
            ' An element code of 0 counts as missing.
            If _CdElement = 0 Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le code de l'élément rattaché est obligatoire !")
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
                ' Both key parts are combined; for example, programme "AB" and element 12 give "AB
                ' - Elt:12".
                Return "{0} - Elt:{1}".ToFormatInvariant(_CdProg, _CdElement.ToNumberInvariantString)
            End Get
        End Property

        ''' <summary>
        ''' Retourne le type de l'entité par une valeur unique de type texte en lecture seule.
        ''' </summary>
        ''' <value>Une valeur de type texte identifiant de façon unique le type de l'entité métier.</value>
        ''' <remarks>Cette propriété peut facilement être chargée (réécrire pour changer le comportement). Le type retourné doit être une valeur pouvant s'utiliser comme texte dans un message utilisateur.</remarks>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Programmation MAJIC"
            End Get
        End Property

#End Region

#Region " Propriétés "

        Public Property CodeElement() As Int32
            Get
                Return _CdElement
            End Get
            Set(ByVal value As Int32)
                If Not Object.Equals(_CdElement, value) Then
                    OnPropertyChanging("CodeElement")
                    _CdElement = value
                    _Loaded_Element = False
                    OnPropertyChanged("CodeElement")
                End If
            End Set
        End Property
        Private _CdElement As Int32

        Public Property CodeProgramme() As String
            Get
                Return _CdProg
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(_CdProg, value) Then
                    OnPropertyChanging("CodeProgramme")
                    _CdProg = value
                    OnPropertyChanged("CodeProgramme")
                End If
            End Set
        End Property
        Private _CdProg As String

        Public ReadOnly Property Element() As Element
            Get
                LoadRelatedElement()
                Return _Element
            End Get
        End Property
        Private _Element As Element
        Private _Loaded_Element As Boolean
        Private Sub LoadRelatedElement()
            If Not _Loaded_Element Then
                ' The flag is set only when an element is found, so an unknown code is queried
                ' again on each Element access.
                _Element = Element.Load(_CdElement)
                If _Element IsNot Nothing Then _Loaded_Element = True
            End If
        End Sub

#End Region

#Region " Méthodes d'accès aux données "

        Private Overloads Shared Function ReadData(ByVal cdElement As Int32, ByVal cdProg As String) As DataRow

            'Begin DacFileGen Generated Code 
            Dim oDB As Lordaren.Core.Data.NewLordarenDataWorker
            oDB = Lordaren.Data.NewEdeDataWorker.NewInstance

            Return oDB.GetDataRow( _
                CommandType.StoredProcedure, "progs.sp_get_MAJIC_PROG", _
                New SqlParameter("@CdElement", cdElement), _
                New SqlParameter("@CdProg", cdProg))
            'End DacFileGen Generated Code 

        End Function

        Public Overloads Shared Function Load(ByVal cdElement As Int32, ByVal cdProg As String) As Programmation

            'Begin DacFileGen Generated Code 
            Dim dRow As DataRow = ReadData(cdElement, cdProg)

            ' Nothing is returned when no row matches the pair.
            If dRow IsNot Nothing Then
                Return New Programmation(dRow, 1)
            Else
                Return Nothing
            End If
            'End DacFileGen Generated Code 

        End Function

#End Region

    End Class

End Namespace
