' Loads the OC circulation documents of one herd into a typed collection, using one of two stored
' procedures. Each public Load overload checks its herd argument and then hands off to one of two
' private InternalLoad methods. One InternalLoad queries by herd alone; the other adds a
' notification period and an entry mode. Both create a fresh data worker and an empty collection,
' connect the progress handler, run the procedure, fill the collection from the returned table,
' then disconnect the handler. The class is sealed and its constructors are private, so outside
' code gets instances only through NewInstance or Load.
Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports Lordaren.Core.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>
    ''' Collection des circulations d'OCs identifiées ou identifiables pour un cheptel
    ''' </summary>
    <Serializable()> Public NotInheritable Class DocumentCircOCCollection
        Inherits BaseDataEntityCollection(Of DocumentCircOC)

        ''' <summary>
        ''' Private so that outside code must go through NewInstance or Load; the shared factories
        ''' below are its only callers.
        ''' </summary>
        Private Sub New()
            ' pas d'instanciation directe
        End Sub

#Region " Method  de sérialisation binaire "
        ''' <summary>
        ''' Deserialization constructor needed by the Serializable attribute; the class declares no
        ''' fields of its own, so the base constructor restores the whole state.
        ''' </summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Only forwards to the base, since there is no field here to add to the serialization
        ''' info.
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

        ''' <summary>
        ''' Méthode de création d'une collection vierge
        ''' </summary>
        Public Shared Function NewInstance() As DocumentCircOCCollection
            Return New DocumentCircOCCollection
        End Function

        ''' <summary>
        ''' Méthode de création d'une collection alimentée
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of DocumentCircOC)) As DocumentCircOCCollection
            ' The empty instance comes from the parameterless factory, so both factories build
            ' collections the same way before InitializeCollection copies the results in.
            Dim col As DocumentCircOCCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

        ''' <summary>
        ''' Loads without a period or mode call belterex.sp_getcol_CIRC_Cheptel. A Nothing herd or
        ''' herd number raises ArgumentNullException before any data worker is created.
        ''' </summary>
        Public Shared Function Load(ByVal chept As Cheptel) As DocumentCircOCCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            ' Only NumeroCheptel of the herd goes further; InternalLoad reads its CodePays and
            ' Numero to build @CpCheptelNot and @CheptelNot.
            Return DocumentCircOCCollection.InternalLoad(chept.NumeroCheptel, Nothing)
        End Function
        ''' <summary>
        ''' The handler overloads forward the caller's handler so the worker's processing events can
        ''' reach it; the overloads without a handler pass Nothing.
        ''' </summary>
        Public Shared Function Load(ByVal chept As Cheptel, _
          ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            Return DocumentCircOCCollection.InternalLoad(chept.NumeroCheptel, handler)
        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As DocumentCircOCCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Return DocumentCircOCCollection.InternalLoad(numeroCheptel, Nothing)
        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, _
          ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Return DocumentCircOCCollection.InternalLoad(numeroCheptel, handler)
        End Function

        Public Shared Function Load(ByVal chept As Cheptel, _
         ByVal dtDeb As DateOnly, _
         ByVal dtFin As DateOnly) As DocumentCircOCCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            Return DocumentCircOCCollection.InternalLoad(chept.NumeroCheptel, dtDeb, dtFin, "%", Nothing)
        End Function
        Public Shared Function Load(ByVal chept As Cheptel, _
           ByVal dtDeb As DateOnly, _
           ByVal dtFin As DateOnly, _
           ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            Return DocumentCircOCCollection.InternalLoad(chept.NumeroCheptel, dtDeb, dtFin, "%", handler)
        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, _
           ByVal dtDeb As DateOnly, _
           ByVal dtFin As DateOnly) As DocumentCircOCCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Return DocumentCircOCCollection.InternalLoad(numeroCheptel, dtDeb, dtFin, "%", Nothing)
        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, _
           ByVal dtDeb As DateOnly, _
           ByVal dtFin As DateOnly, _
           ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Return DocumentCircOCCollection.InternalLoad(numeroCheptel, dtDeb, dtFin, "%", handler)
        End Function

        ''' <summary>
        ''' The mode string goes to the procedure unchanged; nothing here checks it, and dtDeb is
        ''' never compared with dtFin.
        ''' </summary>
        Public Shared Function Load(ByVal chept As Cheptel, _
           ByVal dtDeb As DateOnly, _
           ByVal dtFin As DateOnly, _
           ByVal modeSaisie As String) As DocumentCircOCCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            Return DocumentCircOCCollection.InternalLoad(chept.NumeroCheptel, dtDeb, dtFin, modeSaisie, Nothing)
        End Function
        Public Shared Function Load(ByVal chept As Cheptel, _
           ByVal dtDeb As DateOnly, _
           ByVal dtFin As DateOnly, _
           ByVal modeSaisie As String, _
           ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            Return DocumentCircOCCollection.InternalLoad(chept.NumeroCheptel, dtDeb, dtFin, modeSaisie, handler)
        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, _
           ByVal dtDeb As DateOnly, _
           ByVal dtFin As DateOnly, _
           ByVal modeSaisie As String) As DocumentCircOCCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Return DocumentCircOCCollection.InternalLoad(numeroCheptel, dtDeb, dtFin, modeSaisie, Nothing)
        End Function
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, _
           ByVal dtDeb As DateOnly, _
           ByVal dtFin As DateOnly, _
           ByVal modeSaisie As String, _
           ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Return DocumentCircOCCollection.InternalLoad(numeroCheptel, dtDeb, dtFin, modeSaisie, handler)
        End Function

        ''' <summary>
        ''' Méthode permettant de charger l'ensemble des circulations d'OCs d'un cheptel
        ''' </summary>
        Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel, _
            ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            ' connexion à la source de données
            Dim myDataWorker As NewLordarenDataWorker = Data.NewEdeDataWorker.NewInstance
            ' The collection is created before the query so that the handler can be connected to
            ' it and to the worker before GetDataTable raises any event.
            Dim result As DocumentCircOCCollection = DocumentCircOCCollection.NewInstance
            BaseDataEntityCollection(Of DocumentCircOC).ConnectDataProcessingEvents(result, myDataWorker, handler)

            ' requete de chargement des données
            Dim dt As DataTable = myDataWorker.GetDataTable(handler, CommandType.StoredProcedure, _
             "belterex.sp_getcol_CIRC_Cheptel", _
                    New SqlParameter("@CpCheptelNot", numeroCheptel.CodePays), _
                    New SqlParameter("@CheptelNot", numeroCheptel.Numero))

            ' A Nothing table makes Load return Nothing instead of a collection, so callers have
            ' to test the result for Nothing.
            If dt Is Nothing Then
                result = Nothing
            Else
                ' alimentation de la collection par la table
                result.Fill(True, dt)
            End If

            ' Placed after Fill, so events raised while the collection is being filled can still
            ' be forwarded to the handler.
            BaseDataEntityCollection(Of DocumentCircOC).DisconnectDataProcessingEvents(result, myDataWorker, handler)
            Return result
        End Function

        ''' <summary>
        ''' Same flow as the overload above, with the period bounds and the mode added as parameters
        ''' of belterex.sp_getcol_CIRC_CheptelPeriodeMode.
        ''' </summary>
        Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel, _
            ByVal dtDeb As DateOnly, _
            ByVal dtFin As DateOnly, _
            ByVal modeSaisie As String, _
            ByVal handler As EventHandler(Of DataProcessingEventArgs)) As DocumentCircOCCollection
            ' connexion à la source de données
            Dim myDataWorker As NewLordarenDataWorker = Data.NewEdeDataWorker.NewInstance
            ' Repeats the connect, query, fill, disconnect sequence of the herd-only overload; a
            ' change to that sequence usually belongs in both InternalLoad methods.
            Dim result As DocumentCircOCCollection = DocumentCircOCCollection.NewInstance
            BaseDataEntityCollection(Of DocumentCircOC).ConnectDataProcessingEvents(result, myDataWorker, handler)

            ' requete de chargement des données
            Dim dt As DataTable = myDataWorker.GetDataTable(handler, CommandType.StoredProcedure, _
             "belterex.sp_getcol_CIRC_CheptelPeriodeMode", _
                    New SqlParameter("@CpCheptelNot", numeroCheptel.CodePays), _
                    New SqlParameter("@CheptelNot", numeroCheptel.Numero), _
                    New SqlParameter("@DtDebutNotif", dtDeb), _
                    New SqlParameter("@DtFinNotif", dtFin), _
                    New SqlParameter("@ModeNotif", modeSaisie))

            ' Same rule as above: a Nothing table gives a Nothing result rather than a collection.
            If dt Is Nothing Then
                result = Nothing
            Else
                ' alimentation de la collection par la table
                result.Fill(True, dt)
            End If

            BaseDataEntityCollection(Of DocumentCircOC).DisconnectDataProcessingEvents(result, myDataWorker, handler)
            Return result
        End Function
    End Class
End Namespace
