Namespace Belterex

''' -----------------------------------------------------------------------------
''' <summary>
''' TauxActiviteAgentCLCollection is a strongly-typed collection of <see cref="TauxActiviteAgentCL">TauxActiviteAgentCL</see> objects.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()>
Public NotInheritable Class TauxActiviteAgentCLCollection
Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of TauxActiviteAgentCL)

#Region "Constructors"

''' -----------------------------------------------------------------------------
''' <summary>
''' Private constructor for restricted instantation of this object.
''' </summary>
''' -----------------------------------------------------------------------------
Private Sub New()
     ' Kept private so instances come only from the NewInstance factories and the deserialization
     ' path, since the class is NotInheritable.
     MyBase.New()
End Sub

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' Private constructor for deserialization.
 ''' </summary>
 ''' <param name="info"></param>
 ''' <param name="context"></param>
 ''' -----------------------------------------------------------------------------
Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
     ' The serialization runtime calls this constructor when it rebuilds the collection, so its
     ' signature must stay exactly as it is, even though it is private.
     MyBase.New(info, context)
End Sub

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' Used during serialization to serialize the collection.
 ''' </summary>
 ''' <param name="info"></param>
 ''' <param name="context"></param>
 ''' -----------------------------------------------------------------------------
<Security.SecurityCritical()>
Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
     ' All state is written by the base class, so any field added here would be lost across
     ' serialization unless it is also written here and read back in the deserialization
     ' constructor.
     MyBase.GetObjectData(info, context)
End Sub

#End Region

#Region "Factories"

''' -----------------------------------------------------------------------------
''' <summary>
''' This Factory method creates a new instance of the TauxActiviteAgentCLCollection.
''' </summary>
''' <returns>A TauxActiviteAgentCLCollection</returns>
''' -----------------------------------------------------------------------------
Public Shared Function NewInstance() As TauxActiviteAgentCLCollection
     ' This is the only public way to get an empty instance, and every load path below starts from
     ' it.
     Return New TauxActiviteAgentCLCollection()
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' This Factory method creates a new instance of the 
 ''' TauxActiviteAgentCLCollection collection object initialized with the
 ''' results of a query.
 ''' </summary>
 ''' <param name="queryResult"></param>
 ''' <returns>The initialized TauxActiviteAgentCLCollection collection</returns>
 ''' <remarks>
 ''' When setting up this method to be used by Reflection Initialization, paramter name MUST be queryResult.
 ''' </remarks>
 ''' -----------------------------------------------------------------------------
Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of TauxActiviteAgentCL)) As TauxActiviteAgentCLCollection
     'create a new instance of the collection
     Dim oCol As TauxActiviteAgentCLCollection = NewInstance()
     'populate the default collection properties
     oCol.InitializeCollection(queryResult)
     ' The collection comes back already initialized from queryResult. Nothing here checks
     ' queryResult, so its handling is left to InitializeCollection.
     Return oCol
End Function

#End Region

#Region "Load"

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads the entire collection of TauxActiviteAgentCL objects.
 ''' </summary>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load() As TauxActiviteAgentCLCollection
     ' Passing Nothing means no handler is wired. A bare Nothing literal as the only argument fits
     ' the handler, String and Secteur overloads equally, so callers need a typed value to pick
     ' this one.
     Return InternalLoad(Nothing)
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads the entire collection of TauxActiviteAgentCL objects and wires the supplied DataProcessingEvent handler
 ''' </summary>
 ''' <param name="handler">
 ''' The DataProcessingEvent handler
 ''' </param>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load(ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
     ' Returns Nothing rather than an empty collection when the load fails, so callers must test
     ' for Nothing before using the result.
     Return InternalLoad(handler)
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads a TauxActiviteAgentCLCollection collection
 ''' </summary>
 ''' <param name="numOcl">
 ''' The requested NumOcl
 ''' </param>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load(ByVal numOcl As String) As TauxActiviteAgentCLCollection
     ' numOcl is not checked here, so a Nothing value reaches the @NUMOCL parameter unchanged.
     Return InternalLoad(numOcl, Nothing)
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads a TauxActiviteAgentCLCollection collection and wires the supplied DataProcessingEvent handler
 ''' </summary>
 ''' <param name="numOcl">
 ''' The requested NumOcl
 ''' </param>
 ''' <param name="handler">
 ''' The DataProcessingEvent handler.
 ''' </param>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load(ByVal numOcl As String, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
     ' Same query as the overload without a handler. The handler is only attached for the duration
     ' of this one load.
     Return InternalLoad(numOcl, handler)
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads a TauxActiviteAgentCLCollection collection
 ''' </summary>
 ''' <param name="numOcl">
 ''' The requested NumOcl
 ''' </param>
 ''' <param name="dtRech">
 ''' The date of search
 ''' </param>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load(ByVal numOcl As String, ByVal dtRech As DateOnly) As TauxActiviteAgentCLCollection
     ' The DateOnly argument is what separates this overload from Load(String) and selects the
     ' procedure that also filters on the search date.
     Return InternalLoad(numOcl, dtRech, Nothing)
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads a TauxActiviteAgentCLCollection collection and wires the supplied DataProcessingEvent handler
 ''' </summary>
 ''' <param name="numOcl">
 ''' The requested NumOcl
 ''' </param>
 ''' <param name="dtRech">
 ''' The date of search
 ''' </param>
 ''' <param name="handler">
 ''' The DataProcessingEvent handler.
 ''' </param>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load(ByVal numOcl As String, ByVal dtRech As DateOnly, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
     ' Same query as the overload without a handler. The handler is only attached while this call
     ' runs.
     Return InternalLoad(numOcl, dtRech, handler)
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads a TauxActiviteAgentCLCollection collection
 ''' </summary>
 ''' <param name="controleur">
 ''' The primary object containing pertinent metadata.
 ''' </param>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load(ByVal controleur As Secteur) As TauxActiviteAgentCLCollection
     'assert
     ArgumentNullException.ThrowIfNull(controleur, "controleur")
     ' Checked here because InternalLoad reads controleur.NumeroControleur only after the data
     ' worker is created and the events are connected. Without this check a null would fail part
     ' way through as a NullReferenceException instead of an ArgumentNullException naming the
     ' parameter.
     Return InternalLoad(controleur, Nothing)
End Function

 ''' -----------------------------------------------------------------------------
 ''' <summary>
 ''' loads a TauxActiviteAgentCLCollection collection
 ''' </summary>
 ''' <param name="controleur">
 ''' The primary object containing pertinent metadata.
 ''' </param>
 ''' <param name="handler">
 ''' The DataProcessingEvent handler.
 ''' </param>
 ''' <returns>
 ''' An initialized TauxActiviteAgentCLCollection or null
 ''' </returns>
 ''' -----------------------------------------------------------------------------
Public Shared Function Load(ByVal controleur As Secteur, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
     'assert
     ArgumentNullException.ThrowIfNull(controleur, "controleur")
     ' Same null check as the overload without a handler, for the same reason.
     Return InternalLoad(controleur, handler)
End Function

''' -----------------------------------------------------------------------------
''' <summary>
''' The method which loads and optionally wires the supplied DataProcessingEvents.
''' </summary>
''' <param name="handler">
''' The DataProcessingEvent handler.
''' </param>
''' <returns>A TauxActiviteAgentCLCollection or null</returns>
''' -----------------------------------------------------------------------------
Private Shared Function InternalLoad(ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
    'create the data worker
    Dim oData = Lordaren.Data.NewEdeDataWorker.NewInstance
    'create a new collection
    Dim oCol As TauxActiviteAgentCLCollection = NewInstance()
    'connect the data processing events
    ConnectDataProcessingEvents(oCol, oData, handler)
    'load the datatable from the database
    Dim dt = oData.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_RFTXACTI_All")
    ' Only a Nothing table makes the result Nothing. A table with no rows still goes through Fill.
    ' Events are connected before GetDataTable so the handler sees processing during the query.
    ' They are disconnected on both branches, so the handler stays attached only for this call.
    If dt Is Nothing Then 'load failed
        'return a null object
        oCol = Nothing
    Else
        'initialize the entity from the datatable
        oCol.Fill(True, dt)
    End If
    'disconnect the data processing events
    DisconnectDataProcessingEvents(oCol, oData, handler)
    'return the object to the caller
    Return oCol
End Function

''' -----------------------------------------------------------------------------
''' <summary>
''' The method which loads and optionally wires the supplied DataProcessingEvents.
''' </summary>
''' <param name="numOcl">
''' The requested NumOcl.
''' </param>
''' <param name="handler">
''' The DataProcessingEvent handler.
''' </param>
''' <returns>A TauxActiviteAgentCLCollection or null</returns>
''' -----------------------------------------------------------------------------
Private Shared Function InternalLoad(ByVal numOcl As String, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
    'create the data worker
    Dim oData = Lordaren.Data.NewEdeDataWorker.NewInstance
    'create a new collection
    Dim oCol As TauxActiviteAgentCLCollection = NewInstance()
    'connect the data processing events
    ConnectDataProcessingEvents(oCol, oData, handler)
    'load the datatable from the database
    Dim dt = oData.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_RFTXACTI_Ocl", New Microsoft.Data.SqlClient.SqlParameter("@NUMOCL", numOcl))
    ' This repeats the flow of the unfiltered overload; only the procedure name and its parameters
    ' differ. Any change to the connect, load, fill or disconnect order has to be made in all four
    ' InternalLoad overloads. The parameter name @NUMOCL must match the name declared by the
    ' stored procedure.
    If dt Is Nothing Then 'load failed
        'return a null object
        oCol = Nothing
    Else
        'initialize the entity from the datatable
        oCol.Fill(True, dt)
    End If
    'disconnect the data processing events
    DisconnectDataProcessingEvents(oCol, oData, handler)
    'return the object to the caller
    Return oCol
End Function

''' -----------------------------------------------------------------------------
''' <summary>
''' The method which loads and optionally wires the supplied DataProcessingEvents.
''' </summary>
''' <param name="numOcl">
''' The requested NumOcl.
''' </param>
''' <param name="dtRech">
''' The date of search
''' </param>
''' <param name="handler">
''' The DataProcessingEvent handler.
''' </param>
''' <returns>A TauxActiviteAgentCLCollection or null</returns>
''' -----------------------------------------------------------------------------
Private Shared Function InternalLoad(ByVal numOcl As String, ByVal dtRech As DateOnly, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
    'create the data worker
    Dim oData = Lordaren.Data.NewEdeDataWorker.NewInstance
    'create a new collection
    Dim oCol As TauxActiviteAgentCLCollection = NewInstance()
    'connect the data processing events
    ConnectDataProcessingEvents(oCol, oData, handler)
    'load the datatable from the database
    Dim dt = oData.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_RFTXACTI_OclDtRech", New Microsoft.Data.SqlClient.SqlParameter("@NUMOCL", numOcl), New Microsoft.Data.SqlClient.SqlParameter("@DtRech", dtRech))
    ' Both @NUMOCL and @DtRech must match the stored procedure's parameter names. The date is
    ' passed as a DateOnly value, with no time part.
    If dt Is Nothing Then 'load failed
        'return a null object
        oCol = Nothing
    Else
        'initialize the entity from the datatable
        oCol.Fill(True, dt)
    End If
    'disconnect the data processing events
    DisconnectDataProcessingEvents(oCol, oData, handler)
    'return the object to the caller
    Return oCol
End Function

''' -----------------------------------------------------------------------------
''' <summary>
''' The method which loads and optionally wires the supplied DataProcessingEvents.
''' </summary>
''' <param name="controleur">
''' The primary object which contains foreign keys and other metadata.
''' </param>
''' <param name="handler">
''' The DataProcessingEvent handler.
''' </param>
''' <returns>A TauxActiviteAgentCLCollection or null</returns>
''' -----------------------------------------------------------------------------
Private Shared Function InternalLoad(ByVal controleur As Secteur, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As TauxActiviteAgentCLCollection
    'create the data worker
    Dim oData = Lordaren.Data.NewEdeDataWorker.NewInstance
    'create a new collection
    Dim oCol As TauxActiviteAgentCLCollection = NewInstance()
    'connect the data processing events
    ConnectDataProcessingEvents(oCol, oData, handler)
    'load the datatable from the database
    Dim dt = oData.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_RFTXACTI_Agent", New Microsoft.Data.SqlClient.SqlParameter("@NAGENT", controleur.NumeroControleur))
    ' The agent filter sent as @NAGENT is read from controleur.NumeroControleur, so the Secteur
    ' passed in decides which agent's rates are returned.
    If dt Is Nothing Then 'load failed
        'return a null object
        oCol = Nothing
    Else
        'initialize the entity from the datatable
        oCol.Fill(True, dt)
    End If
    'disconnect the data processing events
    DisconnectDataProcessingEvents(oCol, oData, handler)
    'return the object to the caller
    Return oCol
End Function
#End Region

End Class

End Namespace
