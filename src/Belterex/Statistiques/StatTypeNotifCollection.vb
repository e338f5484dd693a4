Option Explicit On
Option Infer Off
Option Strict On

Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data

Namespace Belterex.Statistiques
''' <summary>
''' Collection of StatTypeNotif
''' </summary>
<Serializable> _
Public NotInheritable Class StatTypeNotifCollection
    Inherits BaseDataEntityCollection(Of StatTypeNotif)

#Region "Constructeurs"
    ''' <summary>
    ''' New
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' New ()
    ''' </summary>
    ''' <param name="info">Serialization information.</param>
    ''' <param name="context">Streaming context.</param>
    Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Serialization de l'objet"
    ''' <summary>
    ''' Implémente l'interface ISerializable
    ''' </summary>
    ''' <param name="info">SerializationInfo information about the data needed to serialize the target object.</param>
    ''' <param name="context">StreamingContext information about the source or destination of the serialization stream.</param>
    <Security.SecurityCritical> _
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
                                       context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
#End Region

#Region "Pseudo constructeurs"
    ''' <summary>
    ''' NewInstance
    ''' </summary>
    Public Shared Function NewInstance() As StatTypeNotifCollection
        ' The constructor is private, so instances come only from NewInstance or the Load
        ' functions.
        Return New StatTypeNotifCollection()
    End Function

    ''' <summary>
    ''' NewInstance
    ''' </summary>
    Public Shared Function NewInstance(queryResult As IEnumerable(Of StatTypeNotif)) As StatTypeNotifCollection
        Dim aCol As StatTypeNotifCollection = NewInstance()
        ' Builds a collection from entities that are already loaded, without a database call.
        aCol.InitializeCollection(queryResult)
        Return aCol
    End Function
#End Region

#Region "Fonctions de Load de la collection"
    ''' <summary>
    ''' LOAD : statistiques par type de notification d'un cheptel
    ''' </summary>
    ''' <param name="chept">Cheptel</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(chept As Cheptel) As StatTypeNotifCollection
        If chept Is Nothing Then Throw New ArgumentNullException("chept")
        ' Every public Load checks its argument and funnels into InternalLoad. The overloads
        ' without a handler pass Nothing.
        Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function

    ''' <summary>
    ''' LOAD : statistiques par type de notification d'un cheptel
    ''' </summary>
    ''' <param name="chept">Cheptel</param>
    ''' <param name="handler">Handler d'exception</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(chept As Cheptel, handler As EventHandler(Of DataProcessingEventArgs)) As StatTypeNotifCollection
        If chept Is Nothing Then Throw New ArgumentNullException("chept")
        Return InternalLoad(chept.NumeroCheptel, handler)
    End Function

    ''' <summary>
    ''' LOAD : statistiques par type de notification d'un cheptel
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(numeroCheptel As IdentifiantCheptel) As StatTypeNotifCollection
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")
        Return InternalLoad(numeroCheptel, Nothing)
    End Function

    ''' <summary>
    ''' LOAD : statistiques par type de notification d'un cheptel
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <param name="handler">Handler d'exception</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of DataProcessingEventArgs)) As StatTypeNotifCollection
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")
        Return InternalLoad(numeroCheptel, handler)
    End Function

    ''' <summary>
    ''' LOAD : statistiques par type de notification d'un cheptel
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <returns>Collection </returns>
    Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of DataProcessingEventArgs)) As StatTypeNotifCollection
        Dim wrk As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim aCol As StatTypeNotifCollection = NewInstance()
        ' The worker's processing events are connected before the query so that the handler
        ' receives what is raised while this table is read.
        ConnectDataProcessingEvents(aCol, wrk, handler)
        Dim queryResult As DataTable = wrk.GetDataTable(handler,
                                                        CommandType.StoredProcedure,
                                                        "stats.sp_getcol_STAT_TYPE_NOTIF",
                                                        New SqlClient.SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                        New SqlClient.SqlParameter("@NumCheptel", numeroCheptel.Numero))
        ' When GetDataTable returns Nothing, the function returns Nothing and not an empty
        ' collection, so callers must test for Nothing.
        If (queryResult Is Nothing) Then
            aCol = Nothing
        Else
            aCol.Fill(True, queryResult)
        End If
        ' Must stay paired with ConnectDataProcessingEvents above. Any return added between the
        ' two calls would skip this disconnection.
        DisconnectDataProcessingEvents(aCol, wrk, handler)
        Return aCol

    End Function
#End Region

End Class
End Namespace
