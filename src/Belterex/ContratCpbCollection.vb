Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer

Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex


    ''' <summary>
    ''' Collection de ContratCpb
    ''' </summary>
    ''' 
    <Serializable()>
    Public NotInheritable Class ContratCpbCollection
        Inherits BaseDataEntityCollection(Of ContratCpb)

#Region "|   Constructeurs de la classe   |"

        ''' <summary>
        ''' Constructeur standard lors d'un chargement depuis la base de données
        ''' </summary>
        Private Sub New()
            ' Private: instances are made only through NewInstance.
            MyBase.New()
        End Sub


        ''' <summary>
        ''' Constructeur utilisé pour la sérialisation (Core.Serialization)
        ''' </summary>
        ''' <param name="info">
        ''' Les informations sur les données sérialisées
        ''' </param>
        ''' <param name="context">
        ''' Le contexte de sérialisation
        ''' </param>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo,
                        context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

        End Sub

#End Region


#Region "|   Méthodes de la classe (Core : ISerializable)   |"

        ''' <summary>
        ''' Obtient les données de sérialisation de cette instance
        ''' </summary>
        ''' <param name="info">
        ''' La destination de sérialisation.
        ''' </param>
        ''' <param name="context">
        ''' Le contexte de sérialisation.
        ''' </param>
        ' Note : voir la spécification de classe / questions de sécurité.
        <System.Security.SecurityCritical> _
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
                                           context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub


#End Region


#Region "|   Méthodes de la classe (Instanciation)   |"

        ''' <summary>
        ''' Renvoie une nouvelle instance de la classe appelante
        ''' </summary>
        ''' <returns>
        ''' Une nouvelle instance de la classe en cours de définition
        ''' </returns>
        Public Overloads Shared Function NewInstance() As ContratCpbCollection
            ' Always empty; the Load and LoadActif overloads do the database fill.
            Return New ContratCpbCollection
        End Function

        ''' <summary>
        ''' Initialise une nouvelle instance de la classe appelante depuis un résultat de requête LINQ
        ''' </summary>
        ''' <param name="queryResult">
        ''' Le résultat d'une requête LINQ
        ''' </param>
        ''' <returns>
        ''' Une instance de la collection initialisée avec queryResult comme résultat initial
        ''' </returns>
        Public Overloads Shared Function NewInstance(queryResult As IEnumerable(Of ContratCpb)) As ContratCpbCollection
            Dim ret = NewInstance()
            ' Fills from queryResult only; nothing is read from the database.
            ret.InitializeCollection(queryResult)
            Return ret
        End Function

#End Region


#Region "|   Méthodes de la classe (Requetage)   |"

        ''' <summary>
        ''' Charge les contrats CPB d'un éleveur, présents ou passés
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB du cheptel
        ''' </returns>
        Public Overloads Shared Function Load(chept As Cheptel) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

            ' False loads every contract, present or past; the LoadActif overloads pass True.
            Return LoadCheptel(chept.NumeroCheptel, False, Nothing)

        End Function

        ''' <summary>
        ''' Charge les contrats CPB d'un éleveur, présents ou passés
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <param name="handler">
        ''' Gestionnaire d'événements à associer au chargement des données
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB du cheptel
        ''' </returns>
        Public Overloads Shared Function Load(chept As Cheptel, handler As EventHandler(Of DataProcessingEventArgs)) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

            ' The handler is passed through to the worker and connected to the collection for the
            ' duration of the load.
            Return LoadCheptel(chept.NumeroCheptel, False, handler)

        End Function

        ''' <summary>
        ''' Charge les contrats CPB actifs (i.e. en cours) d'un éleveur
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB actifs du cheptel
        ''' </returns>
        Public Overloads Shared Function LoadActif(chept As Cheptel) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

            ' True asks the procedure for active contracts only; the filtering is done by
            ' belterex.sp_getcol_ECB, not in this class.
            Return LoadCheptel(chept.NumeroCheptel, True, Nothing)

        End Function

        ''' <summary>
        ''' Charge les contrats CPB actifs (i.e. en cours) d'un éleveur
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <param name="handler">
        ''' Gestionnaire d'événements à associer au chargement des données
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB actifs du cheptel
        ''' </returns>
        Public Overloads Shared Function LoadActif(chept As Cheptel, handler As EventHandler(Of DataProcessingEventArgs)) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

            Return LoadCheptel(chept.NumeroCheptel, True, handler)

        End Function


        ''' <summary>
        ''' Charge la liste des contrats de cheptel en paramètre
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numero de cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB du cheptel
        ''' </returns>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

            Return LoadCheptel(numeroCheptel, False, Nothing)

        End Function

        ''' <summary>
        ''' Charge la liste des contrats de cheptel en paramètre
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numero de cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <param name="handler">
        ''' Gestionnaire d'événements à associer au chargement des données
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB du cheptel
        ''' </returns>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of DataProcessingEventArgs)) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

            Return LoadCheptel(numeroCheptel, False, handler)

        End Function

        ''' <summary>
        ''' Charge la liste des contrats actifs du cheptel en paramètre
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numéro de cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB actifs du cheptel
        ''' </returns>
        Public Overloads Shared Function LoadActif(numeroCheptel As IdentifiantCheptel) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

            Return LoadCheptel(numeroCheptel, True, Nothing)

        End Function

        ''' <summary>
        ''' Charge la liste des contrats actifs du cheptel en paramètre
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numéro de cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <param name="handler">
        ''' Gestionnaire d'événements à associer au chargement des données
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB actifs du cheptel
        ''' </returns>
        Public Overloads Shared Function LoadActif(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of DataProcessingEventArgs)) As ContratCpbCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

            Return LoadCheptel(numeroCheptel, True, handler)

        End Function

        ''' <summary>
        ''' Charge la liste des contrats existants pour le numéro de cheptel en paramètre
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numéro de cheptel dont on cherche la liste des contrats
        ''' </param>
        ''' <param name="bOnlyActif">
        ''' <para>
        ''' Indique si l'on ne recherche que les contrats actifs.
        ''' </para>
        ''' <list type="bullet">
        ''' <item>True : Ne charge que les contrats actifs pour le cheptel référencé,</item>
        ''' <item>False : Charge tous les contrats présents ou passés dans la base.</item>
        ''' </list>
        ''' </param>
        ''' <param name="handler">
        ''' Gestionnaire d'événements à associer au chargement des données
        ''' </param>
        ''' <returns>
        ''' La collection de tous les contrats CPB du cheptel
        ''' </returns>
        Private Shared Function LoadCheptel(numeroCheptel As IdentifiantCheptel, bOnlyActif As Boolean, handler As EventHandler(Of DataProcessingEventArgs)) As ContratCpbCollection


            ' numeroCheptel is not checked here; every public overload checks it before calling.
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim ret = ContratCpbCollection.NewInstance()

            ' Connexion handlers events tables ===> Collection
            ConnectDataProcessingEvents(ret, worker, handler)

            Dim retTable As DataTable
            With worker

                ' Events are connected before this call so that both the handler and the
                ' collection see events raised during the read. Country code and number are both
                ' sent, unlike the CL procedures.
                retTable = .GetDataTable(handler,
                                         CommandType.StoredProcedure,
                                         "belterex.sp_getcol_ECB",
                                         New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                         New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                         New SqlParameter("@OnlyActif", bOnlyActif))

                ' No table yields Nothing, not an empty collection; callers must test for Nothing.
                If retTable Is Nothing Then
                    ret = Nothing
                Else
                    ' Remplissage de la collection à partir des datas lues ...
                    ret.Fill(True, retTable)
                End If

            End With

            ' Déconnexion Evènements des tables et collections ...
            DisconnectDataProcessingEvents(ret, worker, handler)
            ' Disconnection has run on both branches, so ret can be Nothing here.
            Return ret

        End Function

#End Region


    End Class


End Namespace
