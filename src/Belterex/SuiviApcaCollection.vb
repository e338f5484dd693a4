Option Explicit On
Option Strict On

Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data

Namespace Belterex
''' <summary>
''' Collection of SuiviApca
''' </summary>
<Serializable> _
Public NotInheritable Class SuiviApcaCollection
    Inherits BaseDataEntityCollection(Of SuiviApca)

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
    Public Shared Function NewInstance() As SuiviApcaCollection
        Return New SuiviApcaCollection()
    End Function

    ''' <summary>
    ''' NewInstance
    ''' </summary>
    Public Shared Function NewInstance(queryResult As IEnumerable(Of SuiviApca)) As SuiviApcaCollection
        ' Builds a collection from entities that are already loaded, without a database call.
        Dim aCol As SuiviApcaCollection = NewInstance()
        aCol.InitializeCollection(queryResult)
        Return aCol
    End Function
#End Region

#Region "Fonctions de Load de la collection"
    ''' <summary>
    ''' LOAD : suivi APCA d'un cheptel pour une période
    ''' </summary>
    ''' <param name="chept">Cheptel</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(chept As Cheptel, periode As String) As SuiviApcaCollection
        If chept Is Nothing Then Throw New ArgumentNullException("chept")

        ' The Cheptel overloads reduce the herd to its number and share LoadCheptel with the
        ' identifier overloads.
        Return LoadCheptel(chept.NumeroCheptel, periode, Nothing)
    End Function

    ''' <summary>
    ''' LOAD : suivi APCA d'un cheptel pour une période
    ''' </summary>
    ''' <param name="chept">Cheptel</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(chept As Cheptel, periode As String, handler As EventHandler(Of DataProcessingEventArgs)) As SuiviApcaCollection
        If chept Is Nothing Then Throw New ArgumentNullException("chept")

        Return LoadCheptel(chept.NumeroCheptel, periode, handler)
    End Function

    ''' <summary>
    ''' LOAD : suivi APCA d'un cheptel pour une période
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(numeroCheptel As IdentifiantCheptel, periode As String) As SuiviApcaCollection
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")

        Return LoadCheptel(numeroCheptel, periode, Nothing)
    End Function

    ''' <summary>
    ''' LOAD : suivi APCA d'un cheptel pour une période
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <returns>Collection </returns>
    Public Shared Function Load(numeroCheptel As IdentifiantCheptel, periode As String, handler As EventHandler(Of DataProcessingEventArgs)) As SuiviApcaCollection
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")

        Return LoadCheptel(numeroCheptel, periode, handler)
    End Function

    ''' <summary>
    ''' LOAD : suivi APCA pour une période et un critère
    ''' </summary>
    ''' <returns>Collection </returns>
    Public Shared Function Load(periode As String, critere As String) As SuiviApcaCollection
        ' No argument check: periode and critere go straight to the procedure, and there is no
        ' herd parameter, so rows are not limited to one herd.
        Return LoadPeriodeCritere(periode, critere, Nothing)
    End Function

    ''' <summary>
    ''' LOAD : suivi APCA pour une période et un critère
    ''' </summary>
    ''' <returns>Collection </returns>
    Public Shared Function Load(periode As String, critere As String, handler As EventHandler(Of DataProcessingEventArgs)) As SuiviApcaCollection
        Return LoadPeriodeCritere(periode, critere, handler)
    End Function


    ''' <summary>
    ''' LOAD : suivi APCA d'un cheptel pour une période
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <returns>Collection </returns>
    Private Shared Function LoadCheptel(numeroCheptel As IdentifiantCheptel, periode As String, handler As EventHandler(Of DataProcessingEventArgs)) As SuiviApcaCollection
        Dim wrk As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim aCol As SuiviApcaCollection = NewInstance()
        ' The worker's events are connected before the query so that the handler receives what is
        ' raised while this table is read.
        ConnectDataProcessingEvents(aCol, wrk, handler)
        ' The herd load filters by herd and period only. No criterion is sent, unlike the
        ' single-entity read, which also takes one.
        Dim queryResult As DataTable = wrk.GetDataTable(handler,
                                                        CommandType.StoredProcedure,
                                                        "belterex.sp_getcol_V_SUIVI_APCA",
                                                        New SqlClient.SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                        New SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                        New SqlClient.SqlParameter("@Periode", periode))
        ' When GetDataTable returns Nothing, the function returns Nothing rather than an empty
        ' collection, so callers must test for Nothing.
        If (queryResult Is Nothing) Then
            aCol = Nothing
        Else
            aCol.Fill(True, queryResult)
        End If
        ' Must stay paired with ConnectDataProcessingEvents above. A return added between them
        ' would skip the disconnection.
        DisconnectDataProcessingEvents(aCol, wrk, handler)
        Return aCol
    End Function

    ''' <summary>
    ''' LOAD : suivi APCA pour une période et un critère
    ''' </summary>
    ''' <returns>Collection </returns>
    Private Shared Function LoadPeriodeCritere(periode As String, critere As String, handler As EventHandler(Of DataProcessingEventArgs)) As SuiviApcaCollection
        Dim wrk As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
        Dim aCol As SuiviApcaCollection = NewInstance()
        ' Same connect, query, disconnect sequence as LoadCheptel, with its pairing rule.
        ConnectDataProcessingEvents(aCol, wrk, handler)
        Dim queryResult As DataTable = wrk.GetDataTable(handler,
                                                        CommandType.StoredProcedure,
                                                        "belterex.sp_getcol_V_SUIVI_APCA_PeriodeCritere",
                                                        New SqlClient.SqlParameter("@Periode", periode),
                                                        New SqlClient.SqlParameter("@Critere", critere))
        ' Same rule as the herd load: a Nothing table gives a Nothing result, not an empty
        ' collection.
        If (queryResult Is Nothing) Then
            aCol = Nothing
        Else
            aCol.Fill(True, queryResult)
        End If
        DisconnectDataProcessingEvents(aCol, wrk, handler)
        Return aCol
    End Function
#End Region

End Class
End Namespace
