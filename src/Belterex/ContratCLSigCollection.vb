' Builds collections of CL contracts for a cheptel. Each Load overload checks its argument and
' routes to InternalLoad, passing Nothing as the handler when none is given. InternalLoad runs one
' stored procedure and fills the collection from the resulting table, and the optional handler is
' connected to the data worker for the length of the query.
Namespace Belterex

<Serializable()>
Public NotInheritable Class ContratCLSigCollection
    Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of ContratCLSig)

    ''' <summary>
    ''' With private constructors, NewInstance and InternalLoad are the only ways to create a
    ''' collection in code.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Private Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        ' Do not place any code here if you may have derived classes. Instead, make a new virtual method
        ' InternalGetObjectData and implement it in your derived classes. Define the GetObjectData in the derived classes
        ' to call this method, which in turn can call its base class InternalGetObjectData.
        MyBase.GetObjectData(info, context)
    End Sub

    Public Shared Shadows Function NewInstance() As ContratCLSigCollection
        Return New ContratCLSigCollection
    End Function

    ''' <summary>
    ''' An empty collection is created first and then filled from the query result through
    ''' InitializeCollection.
    ''' </summary>
    Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of ContratCLSig)) As ContratCLSigCollection
        Dim nouvelleCol = NewInstance()
        nouvelleCol.InitializeCollection(queryResult)
        Return nouvelleCol
    End Function

    Public Shared Shadows Function Load(chept As Cheptel) As ContratCLSigCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function

    Public Shared Shadows Function Load(chept As Cheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ContratCLSigCollection
        ArgumentNullException.ThrowIfNull(chept, NameOf(chept))

        Return InternalLoad(chept.NumeroCheptel, handler)
    End Function

    Public Shared Shadows Function Load(numeroCheptel As IdentifiantCheptel) As ContratCLSigCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, Nothing)
    End Function

    Public Shared Shadows Function Load(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ContratCLSigCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Return InternalLoad(numeroCheptel, handler)
    End Function

    Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ContratCLSigCollection
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        ' Each call uses a new worker. Its data-processing events are wired to the collection and
        ' handler before the query and unwired after it.
        Dim dWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
        Dim col As New ContratCLSigCollection

        ' Mise en place de la gestion des erreurs du DataReader
        ConnectDataProcessingEvents(col, dWorker, handler)

        ' The handler is also passed to GetDataTable. Only the Numero part of the identifier goes
        ' into @Cheptel.
        Dim dTable As DataTable = dWorker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ULTYCO", New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero))

        ' A Nothing table makes the method return Nothing, not an empty collection. Any returned
        ' table, even an empty one, goes to Fill(True, ...).
        If dTable IsNot Nothing Then
            col.Fill(True, dTable)
        Else
            col = Nothing
        End If

        ' Disconnect runs in both branches. When no table came back, col is already Nothing at
        ' this point.
        DisconnectDataProcessingEvents(col, dWorker, handler)

        Return col
    End Function

End Class
End Namespace
