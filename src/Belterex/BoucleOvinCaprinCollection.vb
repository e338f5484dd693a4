' Loads collections of ovine/caprine loops for a herd and counts one subset of them on the server.
' The Load overloads filter by order type and subtype through LoadStock. The LoadUniquementI1
' overloads filter by a search date range through LoadStockI1, and GetCountUniquementI1 sends the
' same four parameters to a counting procedure and gets back one value instead of rows. Every
' overload that takes a Cheptel reduces it to its NumeroCheptel. Unlike the birth-loop collection,
' both parts of the herd key, country code and number, are sent. Both loaders follow the same
' sequence: new worker, wire the handler, run the procedure, fill or return Nothing, unwire.
Imports GallaTor.Legacy.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports GallaTor.Exceptions
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Extensions
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>
    ''' Collection des boucles ovines/caprines.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class BoucleOvinCaprinCollection
        Inherits BaseDataEntityCollection(Of BoucleOvinCaprin)

        ''' <summary>
        ''' The constructor is private, so the NewInstance factories are the only way to create a
        ''' collection.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#Region " Dé/Sérialisation "
        ''' <summary>
        ''' Constructeur de sérialisation. Ce constructeur est appelé pendant la désérialisation, reconstitue l'objet à partir des données du stream.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation.</param>
        ''' <remarks>Méthode implémentée dans la classe Class amenée à être dé/sérialisée</remarks>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Méthode utilisée pendant la sérialisation (de binary ou Soap) pour itérer la sérialisation.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation</param>
        ''' <remarks>Méthode implémentée dans la classe de base afin de permettre une surcharge lors de l'héritage.</remarks>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' Propagation à la classe de base
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

        ''' <summary>
        ''' Shadows the base factory so callers receive the concrete collection type.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As BoucleOvinCaprinCollection
            Return New BoucleOvinCaprinCollection()
        End Function

        ''' <summary>
        ''' Builds a collection from an existing sequence, such as a query over another collection,
        ''' with no database access.
        ''' </summary>
        Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of BoucleOvinCaprin)) As BoucleOvinCaprinCollection
            Dim col As BoucleOvinCaprinCollection = BoucleOvinCaprinCollection.NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

        ''' <summary>
        ''' The type and subtype strings are passed to the procedure unchanged. Unlike the
        ''' four-argument BoucleOvinCaprin.Load, which accepts only "I" or "R", this path applies no
        ''' check of its own.
        ''' </summary>
        Public Shared Function Load(chept As Cheptel, typeCommande As String, sousTypeCommande As String) As BoucleOvinCaprinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadStock(chept.NumeroCheptel, typeCommande, sousTypeCommande, Nothing)
        End Function

        ''' <summary>
        ''' The handler is forwarded both to the event wiring and to GetDataTable so the caller can
        ''' follow the load.
        ''' </summary>
        Public Shared Function Load(chept As Cheptel, typeCommande As String, sousTypeCommande As String, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleOvinCaprinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadStock(chept.NumeroCheptel, typeCommande, sousTypeCommande, handler)
        End Function

        ''' <summary>
        ''' These identifier overloads skip the Cheptel step; a null identifier throws before any
        ''' worker is created.
        ''' </summary>
        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, typeCommande As String, sousTypeCommande As String) As BoucleOvinCaprinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadStock(numeroCheptel, typeCommande, sousTypeCommande, Nothing)
        End Function

        Public Shared Function Load(numeroCheptel As IdentifiantCheptel, typeCommande As String, sousTypeCommande As String, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleOvinCaprinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadStock(numeroCheptel, typeCommande, sousTypeCommande, handler)
        End Function

        ''' <summary>
        ''' The I1 loaders take non-nullable DateOnly bounds, so no default to today is applied as
        ''' it is for the birth-loop dates; both bounds go to the procedure exactly as given. No
        ''' type or subtype is sent, so the I1 selection is made by the stored procedure itself.
        ''' </summary>
        Public Shared Function LoadUniquementI1(chept As Cheptel, dtDebutRech As DateOnly, dtFinRech As DateOnly) As BoucleOvinCaprinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadStockI1(chept.NumeroCheptel, dtDebutRech, dtFinRech, Nothing)
        End Function

        Public Shared Function LoadUniquementI1(chept As Cheptel, dtDebutRech As DateOnly, dtFinRech As DateOnly, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleOvinCaprinCollection
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return LoadStockI1(chept.NumeroCheptel, dtDebutRech, dtFinRech, handler)
        End Function

        Public Shared Function LoadUniquementI1(numeroCheptel As IdentifiantCheptel, dtDebutRech As DateOnly, dtFinRech As DateOnly) As BoucleOvinCaprinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadStockI1(numeroCheptel, dtDebutRech, dtFinRech, Nothing)
        End Function

        Public Shared Function LoadUniquementI1(numeroCheptel As IdentifiantCheptel, dtDebutRech As DateOnly, dtFinRech As DateOnly, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleOvinCaprinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
            Return LoadStockI1(numeroCheptel, dtDebutRech, dtFinRech, handler)
        End Function

        ''' <summary>
        ''' Reduces the herd to its NumeroCheptel and delegates to the identifier overload, which
        ''' performs the null check again.
        ''' </summary>
        Public Shared Function GetCountUniquementI1(chept As Cheptel, dtDebutRech As DateOnly, dtFinRech As DateOnly) As Integer
            If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
            Return GetCountUniquementI1(chept.NumeroCheptel, dtDebutRech, dtFinRech)
        End Function

        Public Shared Function GetCountUniquementI1(numeroCheptel As IdentifiantCheptel, dtDebutRech As DateOnly, dtFinRech As DateOnly) As Integer
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))

            ' Uses the same four parameters as LoadStockI1 but asks for a single scalar value, so
            ' no entities are built.
            Dim res As Object = CType(NewEdeDataWorker.NewInstance(), SqlServerWorker).ExecuteScalar(CommandType.StoredProcedure, "belterex.sp_getcount_V_REPOC_I1_SEUL",
                                                                           New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                                           New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                                           New SqlParameter("@DtDeb", dtDebutRech),
                                                                           New SqlParameter("@DtFin", dtFinRech))
            ' Only a Nothing result maps to 0; any other value is converted to Integer with CType.
            If res IsNot Nothing Then
                Return CType(res, Integer)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' The private loader repeats the null check so that the rule holds even if a future caller
        ''' bypasses the public overloads.
        ''' </summary>
        Private Shared Function LoadStock(numeroCheptel As IdentifiantCheptel, typeCommande As String, sousTypeCommande As String, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleOvinCaprinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))

            Dim dWork As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim col As BoucleOvinCaprinCollection = BoucleOvinCaprinCollection.NewInstance()
            ' The wiring is done before the query so that events raised during GetDataTable can
            ' reach the handler.
            BaseDataEntityCollection(Of BoucleOvinCaprin).ConnectDataProcessingEvents(col, dWork, handler)
            ' The cast to SqlServerWorker exposes the GetDataTable overload that takes the
            ' handler; CType throws InvalidCastException if the worker is of another kind.
            Dim dTable As DataTable = CType(dWork, GallaTor.Data.SqlServer.SqlServerWorker).GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_REPOC",
                                                                                                           New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                                                                           New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                                                                           New SqlParameter("@TyComm", typeCommande),
                                                                                                           New SqlParameter("@SsTyCo", sousTypeCommande))
            ' A missing table makes the method return Nothing rather than an empty collection, so
            ' callers must test for Nothing.
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If
            ' Undoes the wiring with the same worker and handler that were used before the query.
            BaseDataEntityCollection(Of BoucleOvinCaprin).DisconnectDataProcessingEvents(col, dWork, handler)
            Return col
        End Function

        ''' <summary>
        ''' This is the date-range loader; apart from the herd key, it sends only the two search
        ''' bounds.
        ''' </summary>
        Private Shared Function LoadStockI1(numeroCheptel As IdentifiantCheptel, dtDebutRech As DateOnly, dtFinRech As DateOnly, handler As EventHandler(Of DataProcessingEventArgs)) As BoucleOvinCaprinCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))

            Dim dWork As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim col As BoucleOvinCaprinCollection = BoucleOvinCaprinCollection.NewInstance()
            BaseDataEntityCollection(Of BoucleOvinCaprin).ConnectDataProcessingEvents(col, dWork, handler)
            ' The same four parameters as GetCountUniquementI1 go to the row-returning procedure.
            Dim dTable As DataTable = CType(dWork, GallaTor.Data.SqlServer.SqlServerWorker).GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_V_REPOC_I1_SEUL",
                                                                                                           New SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                                                                           New SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                                                                           New SqlParameter("@DtDeb", dtDebutRech),
                                                                                                           New SqlParameter("@DtFin", dtFinRech))
            ' A missing table is handled the same way as in LoadStock: the method returns Nothing
            ' instead of an empty collection.
            If dTable Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTable)
            End If
            ' Undoes the wiring with the same worker and handler that were used before the query.
            BaseDataEntityCollection(Of BoucleOvinCaprin).DisconnectDataProcessingEvents(col, dWork, handler)
            Return col
        End Function

    End Class
End Namespace
