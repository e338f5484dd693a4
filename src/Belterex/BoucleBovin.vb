Option Explicit On
Option Infer Off
Option Strict On

Imports System.Math
Imports GallaTor
Imports GallaTor.ComponentModel
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets
Imports GallaTor.Objets.Constraints
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports GallaTor.Validation
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>Boucle bovine commandée par les éleveurs</summary>
    <Serializable()>
    Public Class BoucleBovin : Inherits DataEntity : Implements ICopyable(Of BoucleBovin)

#Region " Champs "
        ''' <summary>
        ''' Fields are set only by FillEntityFromDataRow or by deserialization, so an entity does
        ''' not change once built.
        ''' </summary>
        Private _CodUtil As UtilisationBoucleBovin
        Private _TDaUtil As DateOnly
        Private _NuCom As Integer
        Private _NuCompRendu As Integer
        Private _NuEnt As String
        Private _TypeBou As String
        Private _Cheptel As IdentifiantCheptel
        Private _Bovin As IdentifiantBovin
        Private _NuSerie As String
        Private _NuTrav As String
        Private _CodReb As String
        Private _TDComm As DateOnly
        Private _TDLivr As DateOnly
        Private _TDRetour As DateOnly
        Private _NuComFab As String
        Private _DtAttribution As DateOnly
        Private _Departement As String
        Private _CodRetour As String
        Private _Electro As String
        Private _CodeFab As String
        Private _CodeEspece As String
        Private _TypePdt As String
        Private _RepPdt1 As String
        Private _RepPdt2 As String
        Private _TypeBoucle As String
        ''' <summary>
        ''' Shared, so it belongs to no entity. It is not serialized with an instance and holds the
        ''' same value for every caller in the process. Its default DateOnly value means "not yet
        ''' loaded".
        ''' </summary>
        Private Shared _DtFicSkb As DateOnly
#End Region

#Region " Constructeurs "
        ''' <summary>
        ''' Initialise une nouvelle instance de l'objet <see cref="BoucleBovin"/> à partir d'
        ''' une ligne provenant d'une source de données alimentée automatiquement.
        ''' </summary>
        ''' <param name="dRow">La ligne source.</param>
        ''' <param name="rowPosition">Position de cette ligne dans la source.</param>
        Protected Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Initialise une nouvelle instance de l'objet <see cref="BoucleBovin"/> à partir d'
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
            ' Base data is written first. After it, the 25 writes below form a contract with
            ' InternalDeserializeOwnedData. _CodUtil goes out as its Integer value. The two
            ' identifiers, at positions 7 and 8, use WriteObject; everything else uses
            ' WriteOptimized. Adding, removing or reordering a field must happen at the same
            ' position on both sides. A mismatch shifts every later value, and streams written
            ' before the change no longer read back correctly.
            MyBase.InternalSerializeOwnedData(writer, context)
            'Propriétés de type primitif et valeurs :
            'Exportation des valeurs d'index avec WriteOptimized
            'Propriétés de type DataEntity :
            'Exportation d'une propriété de type DataEntity avec WriteObject
            writer.WriteOptimized(CInt(_CodUtil))
            writer.WriteOptimized(_TDaUtil)
            writer.WriteOptimized(_NuCom)
            writer.WriteOptimized(_NuCompRendu)
            writer.WriteOptimized(_NuEnt)
            writer.WriteOptimized(_TypeBou)
            writer.WriteObject(_Cheptel)
            writer.WriteObject(_Bovin)
            writer.WriteOptimized(_NuSerie)
            writer.WriteOptimized(_NuTrav)
            writer.WriteOptimized(_CodReb)
            writer.WriteOptimized(_TDComm)
            writer.WriteOptimized(_TDLivr)
            writer.WriteOptimized(_TDRetour)
            writer.WriteOptimized(_NuComFab)
            writer.WriteOptimized(_DtAttribution)
            writer.WriteOptimized(_Departement)
            writer.WriteOptimized(_CodRetour)
            writer.WriteOptimized(_Electro)
            writer.WriteOptimized(_CodeFab)
            writer.WriteOptimized(_CodeEspece)
            writer.WriteOptimized(_TypePdt)
            writer.WriteOptimized(_RepPdt1)
            writer.WriteOptimized(_RepPdt2)
            writer.WriteOptimized(_TypeBoucle)
        End Sub

        ''' <summary>Renseigne les données propres à la classe lues dans le flux.</summary>
        ''' <param name="reader">Reader prêt à lire une entité.</param>
        ''' <param name="context">Données supplémentaires et éventuelles dans le flux.</param>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As FastSerializer.SerializationReader, ByVal context As Object)
            If (reader Is Nothing) Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)
            ' Reads follow the write order exactly. _CodUtil comes back as an Int32 cast to the
            ' enum, and the herd and animal identifiers come back through ReadObject at positions
            ' 7 and 8.
            With reader
                'Surcharge du champ privé correspondant
                _CodUtil = CType(.ReadOptimizedInt32, UtilisationBoucleBovin)
                _TDaUtil = .ReadOptimizedDateOnly
                _NuCom = .ReadOptimizedInt32
                _NuCompRendu = .ReadOptimizedInt32
                _NuEnt = .ReadOptimizedString
                _TypeBou = .ReadOptimizedString
                _Cheptel = CType(.ReadObject(), IdentifiantCheptel)
                _Bovin = CType(.ReadObject(), IdentifiantBovin)
                _NuSerie = .ReadOptimizedString
                _NuTrav = .ReadOptimizedString
                _CodReb = .ReadOptimizedString
                _TDComm = .ReadOptimizedDateOnly
                _TDLivr = .ReadOptimizedDateOnly
                _TDRetour = .ReadOptimizedDateOnly
                _NuComFab = .ReadOptimizedString
                _DtAttribution = .ReadOptimizedDateOnly
                _Departement = .ReadOptimizedString
                _CodRetour = .ReadOptimizedString
                _Electro = .ReadOptimizedString
                _CodeFab = .ReadOptimizedString
                _CodeEspece = .ReadOptimizedString
                _TypePdt = .ReadOptimizedString
                _RepPdt1 = .ReadOptimizedString
                _RepPdt2 = .ReadOptimizedString
                _TypeBoucle = .ReadOptimizedString
            End With
        End Sub

        ''' <summary>
        ''' Crée et retourne une copie indépendante de cette entité.
        ''' </summary>
        Public Function Copy() As BoucleBovin Implements ICopyable(Of BoucleBovin).Copy
            Return CType(MyBase.CopyCore(), BoucleBovin)
        End Function
#End Region

#Region " Entity Identification "
        ''' <summary>Retourne une chaîne identifiant le type métier de cet objet.</summary>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Boucles bovines"
            End Get
        End Property

        ''' <summary>
        ''' Retourne une chaîne identifiant cet objet dans un contexte métier de portée générale
        ''' (Nom, Référence, ...).
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' Reads through the Bovin property, which returns _Bovin; rows without an animal
                ' number give an empty string.
                If (Me.Bovin IsNot Nothing) Then
                    Return _Bovin.ToString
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
            ' A null CodUtil becomes 0. The Integer is cast to UtilisationBoucleBovin without a
            ' check, so a code with no matching member is kept as its raw number.
            _CodUtil = CType(If(Not dRow.IsNull("CodUtil"), CType(dRow("CodUtil"), Integer), 0), UtilisationBoucleBovin)
            _TDaUtil = DateOnlyHelper.FromDB(dRow, "TDaUtil")
            _NuCom = If(Not dRow.IsNull("NuCom"), CType(dRow("NuCom"), Integer), 0)
            _NuCompRendu = If(Not dRow.IsNull("NuCompRendu"), CType(dRow("NuCompRendu"), Integer), 0)
            _NuEnt = If(Not dRow.IsNull("NuEnt"), dRow("NuEnt").ToString, String.Empty)
            _TypeBou = If(Not dRow.IsNull("TypeBou"), dRow("TypeBou").ToString, String.Empty)
            ' A non-null herd number always gets the "FR" country code; a null one leaves _Cheptel
            ' as Nothing.
            _Cheptel = If(Not dRow.IsNull("Cheptel"), New IdentifiantCheptel("FR", dRow("Cheptel").ToString), Nothing)
            ' Country and number are held in locals and combined at the end, because the default
            ' country depends on _TypeBou.
            Dim cpBov As String = If(Not dRow.IsNull("CpBovin"), dRow("CpBovin").ToString, String.Empty)
            Dim bov As String = If(Not dRow.IsNull("Bovin"), dRow("Bovin").ToString, String.Empty)
            _NuSerie = If(Not dRow.IsNull("NuSerie"), dRow("NuSerie").ToString, String.Empty)
            _NuTrav = If(Not dRow.IsNull("NuTrav"), dRow("NuTrav").ToString, String.Empty)
            _CodReb = If(Not dRow.IsNull("CodReb"), dRow("CodReb").ToString, String.Empty)
            _TDComm = DateOnlyHelper.FromDB(dRow, "TDComm")
            _TDLivr = DateOnlyHelper.FromDB(dRow, "TDLivr")
            _TDRetour = DateOnlyHelper.FromDB(dRow, "TDRetour")
            _NuComFab = If(Not dRow.IsNull("NuComFab"), dRow("NuComFab").ToString, String.Empty)
            ' The column is TDAttribution, not the field name.
            _DtAttribution = DateOnlyHelper.FromDB(dRow, "TDAttribution")
            ' No IsNull test here: DBNull.ToString returns an empty string, so a null department
            ' gives the same result as the other string columns.
            _Departement = dRow("Departement").ToString
            _CodRetour = If(Not dRow.IsNull("CodRetour"), dRow("CodRetour").ToString, String.Empty)
            _Electro = If(Not dRow.IsNull("Electro"), dRow("Electro").ToString, String.Empty)
            _CodeFab = If(Not dRow.IsNull("CodeFab"), dRow("CodeFab").ToString, String.Empty)
            _CodeEspece = If(Not dRow.IsNull("CodeEspece"), dRow("CodeEspece").ToString, String.Empty)
            ' The column is TypPdt, not the field name.
            _TypePdt = If(Not dRow.IsNull("TypPdt"), dRow("TypPdt").ToString, String.Empty)
            _RepPdt1 = If(Not dRow.IsNull("RepPdt1"), dRow("RepPdt1").ToString, String.Empty)
            _RepPdt2 = If(Not dRow.IsNull("RepPdt2"), dRow("RepPdt2").ToString, String.Empty)
            ' The TypeBoucle column holds a different value from TypeBou. It is exposed by
            ' TypeRepere, not by the TypeBoucle property.
            _TypeBoucle = If(Not dRow.IsNull("TypeBoucle"), dRow("TypeBoucle").ToString, String.Empty)
            ' This must stay after the read of _TypeBou. When the row gives no country for the
            ' animal, type "4" falls back to "FR"; every other type keeps an empty country.
            If String.IsNullOrEmpty(cpBov) Then cpBov = If(_TypeBou = "4", "FR", String.Empty)
            ' Without an animal number no identifier is built, even when a country is present.
            ' Bovin is then Nothing and IdentiteEntiteMetier returns an empty string.
            _Bovin = If(String.IsNullOrEmpty(bov), Nothing, New IdentifiantBovin(cpBov, bov))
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
                ' Reloading a single tag is not supported and raises the exception documented
                ' above; the Return line only satisfies the compiler.
                ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property
#End Region

#Region " Accesseurs "

        ''' <summary>Retourne le code utilisation</summary>
        Public ReadOnly Property CodeUtilisation As UtilisationBoucleBovin
            Get
                Return _CodUtil
            End Get
        End Property

        ''' <summary>Retourne la date d'utilisation</summary>
        Public ReadOnly Property DateUtilisation As DateOnly
            Get
                Return _TDaUtil
            End Get
        End Property

        ''' <summary>Retourne le numéro de commande</summary>
        Public ReadOnly Property NumeroCommande As Integer
            Get
                Return _NuCom
            End Get
        End Property

        ''' <summary>Retourne le numéro de compte rendu</summary>
        Public ReadOnly Property NumeroCompteRendu As Integer
            Get
                Return _NuCompRendu
            End Get
        End Property

        ''' <summary>Retourne le numéro d'entité</summary>
        Public ReadOnly Property NumeroEntite As String
            Get
                Return _NuEnt
            End Get
        End Property

        ''' <summary>Retourne le type de boucle</summary>
        Public ReadOnly Property TypeBoucle As String
            Get
                ' Returns _TypeBou, read from the TypeBou column; the TypeBoucle column is exposed
                ' by TypeRepere.
                Return _TypeBou
            End Get
        End Property

        ''' <summary>Retourne le numéro de cheptel détenteur des bovins contrôlés</summary>
        Public ReadOnly Property NumeroCheptelDet As IdentifiantCheptel
            Get
                Return _Cheptel
            End Get
        End Property

        ''' <summary> Retourne l'identifiant du bovin  concerné par la boucle </summary>
        Public ReadOnly Property Bovin As IdentifiantBovin
            Get
                Return _Bovin
            End Get
        End Property

        ''' <summary>Retourne d'identifiant série </summary>
        Public ReadOnly Property NumeroSerie As String
            Get
                Return _NuSerie
            End Get
        End Property

        ''' <summary>Retourne le numéro de travail</summary>
        Public ReadOnly Property NumeroTravail As String
            Get
                Return _NuTrav
            End Get
        End Property

        ''' <summary>Retourne le code rebouclage</summary>
        Public ReadOnly Property CodeRebouclage As String
            Get
                Return _CodReb
            End Get
        End Property

        ''' <summary>Retourne la date de commande</summary>
        Public ReadOnly Property DateCommande As DateOnly
            Get
                Return _TDComm
            End Get
        End Property

        ''' <summary> Retourne la date de livraison (dans le stock) </summary>
        Public ReadOnly Property DateLivraison As DateOnly
            Get
                Return _TDLivr
            End Get
        End Property

        ''' <summary> Retourne la date de retour (boucle retour)</summary>
        Public ReadOnly Property DateRetour As DateOnly
            Get
                Return _TDRetour
            End Get
        End Property

        ''' <summary>Retourne le numéro de commande fabricant de la boucle</summary>
        Public ReadOnly Property NumeroCommandeFabricant As String
            Get
                Return _NuComFab
            End Get
        End Property

        ''' <summary>Retourne la date d'attribution</summary>
        Public ReadOnly Property DateAttribution As DateOnly
            Get
                Return _DtAttribution
            End Get
        End Property

        ''' <summary>Retourne le département</summary>
        Public ReadOnly Property Departement As String
            Get
                Return _Departement
            End Get
        End Property

        ''' <summary>Retourne le code retour</summary>
        Public ReadOnly Property CodeRetour As String
            Get
                Return _CodRetour
            End Get
        End Property

        ''' <summary> TR si electronique </summary>
        Public ReadOnly Property TypeElectronique As String
            Get
                Return _Electro
            End Get
        End Property

        ''' <summary> Retourne le code fabricant</summary>
        Public ReadOnly Property CodeFabricant As String
            Get
                Return _CodeFab
            End Get
        End Property

        ''' <summary> Retourne le code de l'espece</summary>
        Public ReadOnly Property CodeEspece As String
            Get
                Return _CodeEspece
            End Get
        End Property

        ''' <summary>Retourne le type de produit</summary>
        Public ReadOnly Property TypeProduit As String
            Get
                Return _TypePdt
            End Get
        End Property

        ''' <summary> Retourne le repère produit pour la première ligne</summary>
        Public ReadOnly Property RepereProduit1 As String
            Get
                Return _RepPdt1
            End Get
        End Property

        ''' <summary> Retourne le repère produit pour la deuxième ligne</summary>
        Public ReadOnly Property RepereProduit2 As String
            Get
                Return _RepPdt2
            End Get
        End Property

        ''' <summary>Retourne le type de repère</summary>
        Public ReadOnly Property TypeRepere As String
            Get
                ' Value of the TypeBoucle column, not of the TypeBoucle property.
                Return _TypeBoucle
            End Get
        End Property

#End Region

#Region " Relationships "
        ''' <summary>Retourne le cheptel détenteur des bovins contrôlés.</summary>
        Public ReadOnly Property CheptelDetenteur() As Cheptel
            Get
                ' This entity keeps no Cheptel. Each read calls Cheptel.Load again with the stored
                ' herd number, which is Nothing when the row had none.
                Return Cheptel.Load(_Cheptel)
            End Get
        End Property
#End Region

#Region " Shared Acceesseurs "
        ''' <summary> Retourne la date de chargement du fichier </summary>
        Public Shared ReadOnly Property DateChargementFichier As DateOnly
            Get
                ' The default DateOnly value marks "not loaded", so the query runs on the first
                ' read only. After that, the cached date is returned for the rest of the process,
                ' even if a newer file is loaded later. No lock is taken, so concurrent first
                ' reads may each run the query.
                If (_DtFicSkb = CType(Nothing, DateOnly)) Then
                    ' The date is the latest TDaUtil over the whole belterex.SKB table, not the
                    ' date of one herd or one tag.
                    _DtFicSkb = DateOnly.FromDateTime(CDate(NewEdeDataWorker.NewInstance().ExecuteScalar(CommandType.Text, "SELECT MAX(TDaUtil) FROM belterex.SKB;")))
                End If
                Return _DtFicSkb
            End Get
        End Property
#End Region

    End Class

    ''' <summary>Collection d'objets Boucles bovines commandées par les éleveurs</summary>
    <Serializable()>
    Public NotInheritable Class BoucleBovinCollection
        Inherits BaseDataEntityCollection(Of BoucleBovin)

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
        Public Shared Function NewInstance() As BoucleBovinCollection
            Return New BoucleBovinCollection()
        End Function

        ''' <summary>
        '''Création d'un nouvel "DataEntityCollection" à partir d'un résultat de requête
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of BoucleBovin)) As BoucleBovinCollection
            ' Création d'un nouvel objet
            Dim col As BoucleBovinCollection = NewInstance()
            ' Initialisation des données de la collection.
            col.InitializeCollection(queryResult)
            Return col
        End Function
#End Region

#Region " Méthodes de Chargement "
        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        ''' <param name="typeElectro">par defaut toutes les boucles electronique ou conventionnelle</param>
        Public Shared Function LoadElec(ByVal chept As Cheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, _
        ByVal typeElectro As String) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (chept Is Nothing) Then Throw New ArgumentNullException("chept")
            ' The Cheptel overloads only reject Nothing and pass on its NumeroCheptel. All four
            ' LoadElec overloads end in LoadListeElec, where the herd number must not be Nothing
            ' because its Numero is read.
            Return LoadListeElec(chept.NumeroCheptel, dtMin, dtMax, typeBoucle, typeElectro, Nothing)
        End Function

        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        ''' <param name="typeElectro">par defaut toutes les boucles electronique ou conventionnelle</param>
        Public Shared Function LoadElec(ByVal chept As Cheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, _
        ByVal typeElectro As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (chept Is Nothing) Then Throw New ArgumentNullException("chept")
            Return LoadListeElec(chept.NumeroCheptel, dtMin, dtMax, typeBoucle, typeElectro, handler)
        End Function

        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="numeroCheptel">Numéro de cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        ''' <param name="typeElectro">par defaut toutes les boucles electronique ou conventionnelle</param>
        Public Shared Function LoadElec(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, _
        ByVal typeElectro As String) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")
            Return LoadListeElec(numeroCheptel, dtMin, _
             dtMax, typeBoucle, typeElectro, Nothing)
        End Function

        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="numeroCheptel">Numéro de cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        ''' <param name="typeElectro">par defaut toutes les boucles electronique ou conventionnelle</param>
        Public Shared Function LoadElec(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, _
        ByVal typeElectro As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")
            Return LoadListeElec(numeroCheptel, dtMin, _
             dtMax, typeBoucle, typeElectro, handler)
        End Function
        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        Public Shared Function LoadConv(ByVal chept As Cheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (chept Is Nothing) Then Throw New ArgumentNullException("chept")
            ' The LoadConv overloads follow the same pattern and end in LoadListeConv, which also
            ' reads Numero from the herd number.
            Return LoadListeConv(chept.NumeroCheptel, dtMin, dtMax, typeBoucle, Nothing)
        End Function

        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="chept">Cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        Public Shared Function LoadConv(ByVal chept As Cheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (chept Is Nothing) Then Throw New ArgumentNullException("chept")
            Return LoadListeConv(chept.NumeroCheptel, dtMin, dtMax, typeBoucle, handler)
        End Function

        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="numeroCheptel">Numéro de cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        Public Shared Function LoadConv(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")
            Return LoadListeConv(numeroCheptel, dtMin, dtMax, typeBoucle, Nothing)
        End Function

        ''' <summary>
        ''' RSelect - Retourne la liste des boucles bovines valides du cheptel demandés entre deux dates.
        ''' </summary>
        ''' <param name="numeroCheptel">Numéro de cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        Public Shared Function LoadConv(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BoucleBovinCollection
            ' Validation des paramètres non gérée par la couche d'abstraction.
            If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")
            Return LoadListeConv(numeroCheptel, dtMin, dtMax, typeBoucle, handler)
        End Function
#End Region

        ''' <summary>
        ''' Retourne une collection de boucles bovines valides du cheptel demandé
        ''' </summary>
        ''' <param name="numeroCheptel">Numéro de cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        Private Shared Function LoadListeElec(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, _
         ByVal typeElectro As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BoucleBovinCollection
            ' Obtention du DataWorker
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            ' Instanciation d'une collection vide.
            Dim col As BoucleBovinCollection = NewInstance()
            ' Connexion des events pour permettrela remontée des infos
            ConnectDataProcessingEvents(col, worker, handler)
            ' Empty or Nothing filters are sent as "%", so neither filter reaches the procedure
            ' empty. The typeElectro doc describes this default as all electronic or conventional
            ' tags.
            If String.IsNullOrEmpty(typeBoucle) Then typeBoucle = "%"
            If String.IsNullOrEmpty(typeElectro) Then typeElectro = "%"
            Dim dt As DataTable = worker.GetDataTable(
             handler,
             CommandType.StoredProcedure,
             "belterex.sp_getcol_SKB_ForListe_Elec",
             New SqlParameter("@DtMin", dtMin),
             New SqlParameter("@DtMax", dtMax),
             New SqlParameter("@Cheptel", numeroCheptel.Numero),
             New SqlParameter("@TypeBou", typeBoucle),
             New SqlParameter("@Electro", typeElectro))
            ' Si le worker n'a pas réussi à obtenir une table, un problème est survenu.
            If (dt Is Nothing) Then
                ' Nothing signals a failed query. An empty table still gives an empty collection,
                ' so callers must test for Nothing before using the result.
                col = Nothing
            Else
                ' Remplissage de la collection.
                col.Fill(True, dt)
            End If
            ' Disconnection runs on both the filled and the failed path before returning.
            DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function

        ''' <summary>
        ''' Retourne une collection de boucles bovines valides du cheptel demandé
        ''' </summary>
        ''' <param name="numeroCheptel">Numéro de cheptel</param>
        ''' <param name="dtMin">Date minimum de filtre des boucles à charger</param>
        ''' <param name="dtMax">Date maximum de filtre des boucles à charger</param>
        ''' <param name="typeBoucle">Type de boucle</param>
        Private Shared Function LoadListeConv(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtMin As DateOnly, _
         ByVal dtMax As DateOnly, ByVal typeBoucle As String, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BoucleBovinCollection
            ' Obtention du DataWorker
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            ' Instanciation d'une collection vide.
            Dim col As BoucleBovinCollection = NewInstance()
            ' Connexion des events pour permettrela remontée des infos
            ConnectDataProcessingEvents(col, worker, handler)
            ' The conventional load takes no electronic filter; only the type defaults to "%".
            If String.IsNullOrEmpty(typeBoucle) Then typeBoucle = "%"
            Dim dt As DataTable = worker.GetDataTable(
             handler,
             CommandType.StoredProcedure,
             "belterex.sp_getcol_SKB_ForListe_Conv",
             New SqlParameter("@DtMin", dtMin),
             New SqlParameter("@DtMax", dtMax),
             New SqlParameter("@Cheptel", numeroCheptel.Numero),
             New SqlParameter("@TypeBou", typeBoucle))
            ' Si le worker n'a pas réussi à obtenir une table, un problème est survenu.
            If (dt Is Nothing) Then
                ' Same rule as LoadListeElec: Nothing means the query failed, an empty collection
                ' means no rows.
                col = Nothing
            Else
                ' Remplissage de la collection.
                col.Fill(True, dt)
            End If
            ' Disconnection runs on both paths, as in LoadListeElec.
            DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function

    End Class

End Namespace
