Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Data.SqlServer

Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient


Namespace Belterex

    ''' <summary>
    ''' Représente une collection des contrats de conseil CL signés
    ''' par un cheptel avec le Conseil CL de l'BELTEREX ...
    ''' </summary>
    ''' 
    <Serializable()>
    Public NotInheritable Class ContratConseilCLCollection
        Inherits BaseDataEntityCollection(Of ContratConseilCL)

#Region "|   Constructeurs de la classe   |"

        ''' <summary>
        ''' Constructeur standard lors d'un chargement depuis la base de données
        ''' </summary>
        Private Sub New()
            ' Private: instances are only made through NewInstance, which the loaders use.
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
        ''' Initialise une nouvelle instance de la classe appelante
        ''' </summary>
        ''' <returns>
        ''' Une nouvelle instance de la classe en cours de définition
        ''' </returns>
        Public Overloads Shared Function NewInstance() As ContratConseilCLCollection
            ' Always returns an empty collection; the database fill is done by the Load overloads.
            Return New ContratConseilCLCollection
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
        Public Overloads Shared Function NewInstance(queryResult As IEnumerable(Of ContratConseilCL)) As ContratConseilCLCollection
            Dim ret = NewInstance()
            ' Fills from queryResult only; nothing is read from the database.
            ret.InitializeCollection(queryResult)
            Return ret
        End Function

#End Region



#Region "|   Méthodes de la classe (Requêtage de l'entité) : Accès à l'historique des contrats CL   |"

        ''' <summary>
        ''' Charge l'historique des contrats CL signés pour le cheptel de la collection ...
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel cible du chargement du contrat.
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(chept As Cheptel) As ContratConseilCLCollection

            ' Every public Load reduces to one of the two InternalLoad methods; the overloads
            ' without a handler pass Nothing.
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoad(chept.NumeroCheptel, Nothing)

        End Function


        ''' <summary>
        ''' Charge l'historique des contrats CL signés pour le cheptel de la collection ...
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel cible du chargement du contrat.
        ''' </param>
        ''' <param name="handler">
        ''' L'action à réaliser en cas de traitement
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(chept As Cheptel, handler As EventHandler(Of DataProcessingEventArgs)) As ContratConseilCLCollection

            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoad(chept.NumeroCheptel, handler)

        End Function


        ''' <summary>
        ''' Charge l'historique des contrats CL signés pour le cheptel en parametre ...
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numéro du cheptel cible du chargement du contrat.
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel) As ContratConseilCLCollection

            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, Nothing)

        End Function

        ''' <summary>
        ''' Charge l'historique des contrats CL signés pour le cheptel en parametre ...
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numéro du cheptel cible du chargement du contrat.
        ''' </param>
        ''' <param name="handler">
        ''' L'action à réaliser en cas de traitement
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of DataProcessingEventArgs)) As ContratConseilCLCollection

            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, handler)

        End Function

        ''' <summary>
        ''' Charge l'historique des contrats CL signés par le cheptel de la collection
        ''' sur une période bornée.
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel cible
        ''' </param>
        ''' <param name="dtDebPeriode">
        ''' La date de début de la période cherchée
        ''' </param>
        ''' <param name="dtFinPeriode">
        ''' La date de fin de la période cherchée
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(chept As Cheptel, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly) As ContratConseilCLCollection

            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' The Cheptel overloads only unwrap NumeroCheptel, so they behave exactly like the
            ' identifier overloads.
            Return InternalLoad(chept.NumeroCheptel, dtDebPeriode, dtFinPeriode, Nothing)

        End Function

        ''' <summary>
        ''' Charge l'historique des contrats CL signés par le cheptel de la collection
        ''' sur une période bornée.
        ''' </summary>
        ''' <param name="chept">
        ''' Le cheptel cible
        ''' </param>
        ''' <param name="dtDebPeriode">
        ''' La date de début de la période cherchée
        ''' </param>
        ''' <param name="dtFinPeriode">
        ''' La date de fin de la période cherchée
        ''' </param>
        ''' <param name="handler">
        ''' L'action à réaliser en cas de traitement
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(chept As Cheptel, dtDebPeriode As DateOnly, dtFinPeriode As DateOnly, handler As EventHandler(Of DataProcessingEventArgs)) As ContratConseilCLCollection

            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoad(chept.NumeroCheptel, dtDebPeriode, dtFinPeriode, handler)

        End Function

        ''' <summary>
        ''' Charge l'historique des contrats CL signés pour
        ''' le numeroCheptel en parametre sur une période bornée.
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numéro du cheptel cible du chargement du contrat.
        ''' </param>
        ''' <param name="dtDebPeriode">
        ''' La date de début de la période cherchée
        ''' </param>
        ''' <param name="dtFinPeriode">
        ''' La date de fin de la période cherchée
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                              dtDebPeriode As DateOnly,
                                              dtFinPeriode As DateOnly
                                             ) As ContratConseilCLCollection

            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, dtDebPeriode, dtFinPeriode, Nothing)

        End Function

        ''' <summary>
        ''' Charge l'historique des contrats CL signés pour
        ''' le numeroCheptel en parametre sur une période bornée.
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' Le numéro du cheptel cible du chargement du contrat.
        ''' </param>
        ''' <param name="dtDebPeriode">
        ''' La date de début de la période cherchée
        ''' </param>
        ''' <param name="dtFinPeriode">
        ''' La date de fin de la période cherchée
        ''' </param>
        ''' <param name="handler">
        ''' L'action à réaliser en cas de traitement
        ''' </param>
        ''' <returns>
        ''' La collection de l'historique des contrats CL signés par le cheptel
        ''' </returns>
        ''' <remarks>
        ''' Le cheptel est supposé connu par l'interlocuteur BELTEREX  ...
        ''' </remarks>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                              dtDebPeriode As DateOnly,
                                              dtFinPeriode As DateOnly,
                                              handler As EventHandler(Of DataProcessingEventArgs)
                                             ) As ContratConseilCLCollection

            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, dtDebPeriode, dtFinPeriode, handler)

        End Function


        ''' <summary>
        ''' Charge l'historique des contrats CL signés par le cheptel en paramètre ...
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' L'identifiant de l'élevage considérée.
        ''' </param>
        ''' <param name="handler">
        ''' Une méthode de traitement de l'élevage trouvé
        ''' </param>
        ''' <returns>
        ''' La collection des contrats CL signés par l'élevage cherché.
        ''' </returns>
        Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel,
                                             handler As EventHandler(Of DataProcessingEventArgs)
                                            ) As ContratConseilCLCollection


            ' Checked again here because both InternalLoad methods are the single path used by the
            ' Cheptel and identifier overloads alike.
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            ' A fresh worker is created per call; the collection only listens to it between the
            ' connect and disconnect calls.
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim retColl = ContratConseilCLCollection.NewInstance

            ' Connexion handlers events tables ===> Collection
            ConnectDataProcessingEvents(retColl, worker, handler)

            ' Events are connected before this call so that both the handler and the collection
            ' receive processing events raised while the table is read. Only the herd number is
            ' sent, not the country code.
            Dim retTable As DataTable = worker.GetDataTable(handler,
                                                            CommandType.StoredProcedure,
                                                            "belterex.sp_getcol_CL_HIS_ADHCL_Cheptel",
                                                            New SqlParameter("@Cheptel", numeroCheptel.Numero))

            ' When the worker returns no table the method returns Nothing rather than an empty
            ' collection, so callers must test for Nothing before iterating.
            If retTable Is Nothing Then
                retColl = Nothing
            Else
                ' Remplissage de la collection à partir des datas lues ...
                retColl.Fill(True, retTable)
            End If

            ' Déconnexion Evènements des tables et collections ...
            DisconnectDataProcessingEvents(retColl, worker, handler)
            ' Disconnection runs on both branches, so retColl may already be Nothing when it is
            ' passed here.
            Return retColl

        End Function

        ''' <summary>
        ''' Charge l'historique des contrats signés par le cheptel en paramètre ...
        ''' </summary>
        ''' <param name="numeroCheptel">
        ''' L'identifiant de l'élevage considéré.
        ''' </param>
        ''' <param name="dtDebPeriode">
        ''' La date de début de la période cherchée
        ''' </param>
        ''' <param name="dtFinPeriode">
        ''' La date de fin de la période cherchée
        ''' </param>
        ''' <param name="handler">
        ''' Une méthode de traitement de l'élevage trouvé
        ''' </param>
        ''' <returns>
        ''' La collection de contrats CL signés par l'élevage ciblé sur la période bornée.
        ''' </returns>
        Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel,
                                             dtDebPeriode As DateOnly,
                                             dtFinPeriode As DateOnly,
                                             handler As EventHandler(Of DataProcessingEventArgs)
                                            ) As ContratConseilCLCollection

            ' Same sequence as the unbounded InternalLoad; only the procedure name and the two
            ' period parameters differ.
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim retColl = ContratConseilCLCollection.NewInstance

            ' Connexion handlers events tables ===> Collection
            ConnectDataProcessingEvents(retColl, worker, handler)

            ' The period bounds reach the procedure exactly as given; their ordering and whether
            ' they are inclusive are decided by the procedure.
            Dim retTable As DataTable = worker.GetDataTable(handler,
                                                            CommandType.StoredProcedure,
                                                            "belterex.sp_getcol_CL_HIS_ADHCL_CheptelPeriode",
                                                            New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                            New SqlParameter("@DtDebPeriode", dtDebPeriode),
                                                            New SqlParameter("@DtFinPeriode", dtFinPeriode))

            ' Same rule as the unbounded load: Nothing, not an empty collection, when no table
            ' comes back.
            If retTable Is Nothing Then
                retColl = Nothing
            Else
                ' Remplissage de la collection à partir des datas lues ...
                retColl.Fill(True, retTable)
            End If

            ' Déconnexion Evènements des tables et collections ...
            DisconnectDataProcessingEvents(retColl, worker, handler)
            Return retColl

        End Function


#End Region

    End Class

End Namespace
