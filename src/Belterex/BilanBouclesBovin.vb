Option Explicit On
Option Infer Off
Option Strict On

Imports System.Math
Imports GallaTor
Imports GallaTor.ComponentModel
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Extensions
Imports GallaTor.Objets
Imports GallaTor.Objets.Constraints
Imports GallaTor.Objets.Core
Imports GallaTor.Validation
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>Bilan des boucles bovines commandées par les éleveurs</summary>
    <Serializable()>
    Public Class BilanBoucleBovin : Inherits DataEntity : Implements ICopyable(Of BilanBoucleBovin)

#Region " Champs "
        ''' <summary>
        ''' Each row holds the number of tags for one herd, one tag type and one electronic flag;
        ''' these three values also make up IdentiteEntiteMetier.
        ''' </summary>
        Private _Cheptel As IdentifiantCheptel
        Private _TypBou As String
        Private _NbBoucles As Integer
        Private _Electro As String
#End Region

#Region " Constructeurs "
        ''' <summary>
        ''' Initialise une nouvelle instance de l'objet <see cref="BilanBoucleBovin"/> à partir d'
        ''' une ligne provenant d'une source de données alimentée automatiquement.
        ''' </summary>
        ''' <param name="dRow">La ligne source.</param>
        ''' <param name="rowPosition">Position de cette ligne dans la source.</param>
        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Initialise une nouvelle instance de l'objet <see cref="BilanBoucleBovin"/> à partir d'
        ''' un flux binaire issu d'une précédente sérialisation.
        ''' </summary>
        ''' <param name="info">Données de sérialisation.</param>
        ''' <param name="context">Contexte de la sérialisation.</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
         ByVal context As System.Runtime.Serialization.StreamingContext)
            'Appel du constructeur de la classe mère (obligatoire).
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Cette méthode est appelée par le moteur de sérialisation lorsque l'infrastructure de
        ''' sérialisation a besoin des données sérialisables de l'objet. Elle doit être
        ''' surchargée dans toutes les classes filles afin d'exporter toutes les données
        ''' supplémentaires introduites au niveau de la classe fille.
        ''' </summary>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
         ByVal context As System.Runtime.Serialization.StreamingContext)
            'Appel de la méthode de la classe mère (obligatoire)
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

#Region " DataEntity Members "
        ''' <summary>Envoi les données propres à la classe écrites dans le flux.</summary>
        ''' <param name="writer">Writer prèt à écrire les données de l'entité.</param>
        ''' <param name="context">Données supplémentaires et éventuelles dans le flux.</param>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As FastSerializer.SerializationWriter, ByVal context As Object)
            If (writer Is Nothing) Then Throw New ArgumentNullException("writer")
            ' The base class writes its data first. After it, _Cheptel, _TypBou, _NbBoucles and
            ' _Electro must be written in the order InternalDeserializeOwnedData reads them.
            ' Adding, removing or reordering a field on only one side shifts every later value,
            ' and streams written before such a change no longer read back correctly.
            MyBase.InternalSerializeOwnedData(writer, context)
            'Propriétés de type DataEntity :
            'Exportation d'une propriété de type DataEntity avec WriteObject
            writer.WriteObject(_Cheptel)
            'Propriétés de type primitif :
            'Exportation des valeurs d'index avec WriteOptimized
            writer.WriteOptimized(_TypBou)
            writer.WriteOptimized(_NbBoucles)
            writer.WriteOptimized(_Electro)
        End Sub

        ''' <summary>Renseigne les données propres à la classe lues dans le flux.</summary>
        ''' <param name="reader">Reader prêt à lire une entité.</param>
        ''' <param name="context">Données supplémentaires et éventuelles dans le flux.</param>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As FastSerializer.SerializationReader, ByVal context As Object)
            If (reader Is Nothing) Then Throw New ArgumentNullException("reader")
            ' Reads mirror InternalSerializeOwnedData: base data first, then the herd as an
            ' object, then type, count and electronic flag.
            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                'Surcharge du champ privé correspondant
                _Cheptel = CType(.ReadObject(), IdentifiantCheptel)
                _TypBou = .ReadOptimizedString
                _NbBoucles = .ReadOptimizedInt32
                _Electro = .ReadOptimizedString
            End With
        End Sub

        ''' <summary>
        ''' Crée et retourne une copie indépendante de cette entité.
        ''' </summary>
        Public Function Copy() As BilanBoucleBovin Implements ICopyable(Of BilanBoucleBovin).Copy
            Return CType(MyBase.CopyCore(), BilanBoucleBovin)
        End Function
#End Region

#Region " Entity Identification "
        ''' <summary>Retourne une chaîne identifiant le type métier de cet objet.</summary>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Bilan Boucles bovines"
            End Get
        End Property

        ''' <summary>
        ''' Retourne une chaîne identifiant cet objet dans un contexte métier de portée générale
        ''' (Nom, Référence, ...).
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' Without a herd, the text is empty even when type and flag are set. With type "4"
                ' and flag "TR", the text reads "<herd> - Type 4 (TR)".
                If (_Cheptel IsNot Nothing) Then
                    Return StringExtensions.ToFormatInvariant(
                     "{0} - Type {1} ({2})",
                     _Cheptel.ToString,
                     _TypBou,
                     _Electro)
                End If
                Return String.Empty
            End Get
        End Property
#End Region

#Region " DataEntity Privates Methods "
        ''' <summary>
        ''' Lors de la construction d'une entité, initialise ses propriétés à partir des données fournies.
        ''' </summary>
        ''' <param name="dRow">La ligne de la source de données source.</param>
        ''' <param name="rowPosition">Position de cette ligne dans la source.</param>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            If (dRow Is Nothing) Then Throw New ArgumentNullException("dRow")
            ' A null herd leaves _Cheptel as Nothing, and IdentiteEntiteMetier then returns an
            ' empty string. A non-null herd number always gets the "FR" country code, whatever the
            ' row holds.
            _Cheptel = If(Not dRow.IsNull("Cheptel"), New IdentifiantCheptel("FR", dRow("Cheptel").ToString), Nothing)
            ' Null type and electronic flag become empty strings, so entities filled from a row
            ' never return Nothing for them.
            _TypBou = If(Not dRow.IsNull("TypeBou"), dRow("TypeBou").ToString, String.Empty)
            ' A null count becomes 0. CType needs a value convertible to Integer; a number beyond
            ' the Integer range throws OverflowException.
            _NbBoucles = If(Not dRow.IsNull("NbBoucles"), CType(dRow("NbBoucles"), Integer), 0)
            _Electro = If(Not dRow.IsNull("Electro"), dRow("Electro").ToString, String.Empty)
        End Sub

        ''' <summary>
        ''' Retourne la ligne destinée à recharger cette entité depuis sa source de données.
        ''' </summary>
        ''' <exception cref="NotSupportedException">Rechargement non supporté par cette classe.</exception>
        ''' <remarks>
        ''' Il est recommandé d'utiliser le moteur interne de redirection (déclenché en surchargeant
        ''' la propriété <see cref="FieldRedirectable" />, plutôt que de surcharger cette méthode qui
        ''' ne doit être redéfinie que dans des circonstances particulières.
        ''' <seealso cref="FieldRedirectable" />
        ''' <seealso cref="ReloadSource" />
        ''' </remarks>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                ' Reloading is not supported and raises the exception documented above; the Return
                ' line only satisfies the compiler.
                ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property
#End Region

#Region " Accesseurs "
        ''' <summary>Retourne le numéro de cheptel.</summary>
        Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
            Get
                Return _Cheptel
            End Get
        End Property

        Public ReadOnly Property TypeBoucle() As String
            Get
                Return _TypBou
            End Get
        End Property

        Public ReadOnly Property NombreBoucles() As Integer
            Get
                Return _NbBoucles
            End Get
        End Property

        Public ReadOnly Property TypeElectronique() As String
            Get
                Return _Electro
            End Get
        End Property
#End Region

#Region " Relationships "
        ''' <summary>Retourne le cheptel détenteur des bovins contrôlés.</summary>
        Public ReadOnly Property CheptelDetenteur() As Cheptel
            Get
                ' This entity keeps no Cheptel. Each read calls Cheptel.Load again with the stored
                ' herd number, which is Nothing when the row had no herd.
                Return Cheptel.Load(_Cheptel)
            End Get
        End Property
#End Region

    End Class

    ''' <summary>Collection d'objets Bilan boucles bovines</summary>
    <Serializable()>
    Public NotInheritable Class BilanBoucleBovinCollection
        Inherits BaseDataEntityCollection(Of BilanBoucleBovin)

#Region " Constructeurs "
        ''' <summary>Création d'un nouvel objet</summary>
        Private Sub New()
            ' Private, so collections are created only through NewInstance and the load functions.
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Initialise une nouvelle instance de la collection à partir d'
        ''' un flux binaire issu d'une précédente sérialisation.
        ''' </summary>
        ''' <param name="info">Données de sérialisation.</param>
        ''' <param name="context">Contexte de la sérialisation.</param>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
         ByVal context As System.Runtime.Serialization.StreamingContext)
            'Appel du constructeur de la classe mère (obligatoire).
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Cette méthode est appelée par le moteur de sérialisation lorsque l'infrastructure de
        ''' sérialisation a besoin des données sérialisables de la collection. Elle doit être
        ''' surchargée dans toutes les classes filles afin d'exporter toutes les données
        ''' supplémentaires introduites au niveau de la classe fille.
        ''' </summary>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
         ByVal context As System.Runtime.Serialization.StreamingContext)
            'Appel de la méthode de la classe mère (obligatoire).
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " Constructeurs publics spécifiques de la classe "
        ''' <summary>
        '''Création d'un nouvel "DataEntityCollection" (Collectio vide)
        ''' </summary>
        Public Shared Function NewInstance() As BilanBoucleBovinCollection
            Return New BilanBoucleBovinCollection()
        End Function

        ''' <summary>
        '''Création d'un nouvel "DataEntityCollection" à partir d'un résultat de requête
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of BilanBoucleBovin)) As BilanBoucleBovinCollection
            ' Création d'un nouvel objet
            Dim col As BilanBoucleBovinCollection = NewInstance()
            ' Initialisation des données de la collection.
            col.InitializeCollection(queryResult)
            Return col
        End Function
#End Region

#Region " Méthodes de Chargement "
        ''' <summary>
        ''' Retourne la liste des bilans des boucles bovines electroniques entre deux dates.
        ''' </summary>
        ''' <param name="dtMin">Date minimum de filtre de création des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre de création des boucles à charger</param>
        Public Shared Function LoadBilanElec(ByVal dtMin As DateOnly, ByVal dtMax As DateOnly, ByVal typeBoucle As String) As BilanBoucleBovinCollection
            ' An empty or Nothing typeBoucle loads every type; the handler overload receives the
            ' same filters.
            Return InternalLoadBilanElec(dtMin, dtMax, typeBoucle, Nothing)
        End Function

        ''' <summary>
        ''' Retourne la liste des bilans des boucles bovines electroniques entre deux dates.
        ''' </summary>
        ''' <param name="dtMin">Date minimum de filtre de création des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre de création des boucles à charger</param>
        Public Shared Function LoadBilanElec(ByVal dtMin As DateOnly, ByVal dtMax As DateOnly, ByVal typeBoucle As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BilanBoucleBovinCollection
            Return InternalLoadBilanElec(dtMin, dtMax, typeBoucle, handler)
        End Function

        ''' <summary>
        ''' Retourne la liste des bilans des boucles bovines conventionnelles issues de la base de données EDE
        ''' </summary>
        ''' <param name="dtMin">Date minimum de filtre de création des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre de création des boucles à charger</param>
        Public Shared Function LoadBilanConv(ByVal dtMin As DateOnly, ByVal dtMax As DateOnly, ByVal typeBoucle As String) As BilanBoucleBovinCollection
            ' Same filters as LoadBilanElec, but read through the conventional procedure.
            Return InternalLoadBilanConv(dtMin, dtMax, typeBoucle, Nothing)
        End Function

        ''' <summary>
        ''' Retourne la liste des bilans des boucles bovines conventionnelles issues de la base de données EDE
        ''' </summary>
        ''' <param name="dtMin">Date minimum de filtre de création des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre de création des boucles à charger</param>
        Public Shared Function LoadBilanConv(ByVal dtMin As DateOnly, ByVal dtMax As DateOnly, ByVal typeBoucle As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BilanBoucleBovinCollection
            Return InternalLoadBilanConv(dtMin, dtMax, typeBoucle, handler)
        End Function
#End Region

        ''' <summary>
        ''' Retourne une collection de bilan des boucles bovines electroniques
        ''' </summary>
        ''' <param name="dtMin">Date minimum de filtre de création des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre de création des boucles à charger</param>
        Private Shared Function InternalLoadBilanElec(ByVal dtMin As DateOnly, ByVal dtMax As DateOnly, ByVal typeBoucle As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BilanBoucleBovinCollection
            ' Obtention du DataWorker
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            '  Instanciation d'une collection vide.
            Dim col As BilanBoucleBovinCollection = NewInstance()
            ' Connexion des events pour permettrela remontée des infos
            ConnectDataProcessingEvents(col, worker, handler)
            ' An empty or Nothing type is sent as "%", so the procedure never receives an empty
            ' type. InternalLoadBilanConv makes the same substitution.
            If String.IsNullOrEmpty(typeBoucle) Then typeBoucle = "%"
            Dim dt As DataTable = worker.GetDataTable(
             handler,
             CommandType.StoredProcedure,
             "belterex.sp_getcol_Bilan_SKB_Electronique",
             New SqlParameter("@DtMin", dtMin),
             New SqlParameter("@DtMax", dtMax),
             New SqlParameter("@TypeBou", typeBoucle))
            ' Si le worker n'a pas réussi à obtenir une table, un problème est survenu.
            If (dt Is Nothing) Then
                ' A failed query returns Nothing, not an empty collection, so callers can tell a
                ' failure from a period with no tags. An empty table still gives an empty
                ' collection, so callers must test for Nothing before using the result.
                col = Nothing
            Else
                ' Remplissage de la collection.
                col.Fill(True, dt)
            End If
            ' Disconnection runs on both the filled and the failed path before the result is
            ' returned.
            DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function

        ''' <summary>
        ''' Retourne une collection de bilan des boucles bovines conventionnelles
        ''' </summary>
        ''' <param name="dtMin">Date minimum de filtre de création des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre de création des boucles à charger</param>
        Private Shared Function InternalLoadBilanConv(ByVal dtMin As DateOnly, ByVal dtMax As DateOnly, ByVal typeBoucle As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BilanBoucleBovinCollection
            ' Obtention du DataWorker
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            ' Instanciation d'une collection vide.
            Dim col As BilanBoucleBovinCollection = NewInstance()
            ' Connexion des events pour permettrela remontée des infos
            ConnectDataProcessingEvents(col, worker, handler)
            ' Same substitution as in InternalLoadBilanElec: an empty or Nothing type is sent as
            ' "%".
            If String.IsNullOrEmpty(typeBoucle) Then typeBoucle = "%"
            Dim dt As DataTable = worker.GetDataTable(
             handler,
             CommandType.StoredProcedure,
             "belterex.sp_getcol_Bilan_SKB_Conventionelle",
             New SqlParameter("@DtMin", dtMin),
             New SqlParameter("@DtMax", dtMax),
             New SqlParameter("@TypeBou", typeBoucle))
            ' Si le worker n'a pas réussi à obtenir une table, un problème est survenu.
            If (dt Is Nothing) Then
                ' Same rule as the electronic load: Nothing means the query failed, an empty
                ' collection means no rows.
                col = Nothing
            Else
                ' Remplissage de la collection.
                col.Fill(True, dt)
            End If
            ' Disconnection runs on both paths, as in InternalLoadBilanElec.
            DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function

    End Class

End Namespace
