Imports Lordaren.Data
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Objets.Core

Namespace Belterex
''' <summary>
'''Collection de contrats de pes�e. Ex-'RV-Contrats'
''' </summary>
<Serializable()> _
Public NotInheritable Class ContratPeseeCLCollection
    Inherits BaseDataEntityCollection(Of ContratPeseeCL)

#Region "Ctor"

    ''' <summary>
    ''' Private, so collections are created only through NewInstance or the loaders.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Called by the .NET formatter when the collection is deserialized.
    ''' </summary>
    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region 'Ctor

#Region "S�rialisation"

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region 'S�rialisation

#Region "Cr�ations d'instances"

    ''' <summary>
    '''Cr�ation d'une nouvelle instance d'objet (�quivalent NEW).
    ''' </summary>
    Public Shared Function NewInstance() As ContratPeseeCLCollection
        Return New ContratPeseeCLCollection
    End Function

    ''' <summary>
    '''Cr�ation d'une nouvelle instance d'objet et initialisation avec des valeurs pass�es en param�tres.
    ''' </summary>
    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of ContratPeseeCL)) As ContratPeseeCLCollection
        ' Wraps an existing sequence, for example a Where over another collection, without any
        ' database access.
        Dim inst = NewInstance()
        inst.InitializeCollection(queryResult)
        Return inst
    End Function

#End Region 'Cr�ations d'instances

#Region "Shared"

    ''' <summary>
    '''Charge un ensemble contrats de pes�e
    ''' </summary>
    Public Shared Function Load(ByVal chept As Cheptel) As ContratPeseeCLCollection
        If (chept Is Nothing) Then Throw (New ArgumentNullException(NameOf(chept)))
        ' A Nothing handler means the load runs without progress events.
        Return InternalLoad(chept.NumeroCheptel, Nothing)
    End Function

    ''' <summary>
    '''Charge un ensemble contrats de pes�e
    ''' </summary>
    Public Shared Function Load(ByVal chept As Cheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ContratPeseeCLCollection
        If (chept Is Nothing) Then Throw (New ArgumentNullException(NameOf(chept)))
        Return InternalLoad(chept.NumeroCheptel, handler)
    End Function

    ''' <summary>
    '''Charge un ensemble contrats de pes�e
    ''' </summary>
    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As ContratPeseeCLCollection
        If (numeroCheptel Is Nothing) Then Throw (New ArgumentNullException(NameOf(numeroCheptel)))
        Return InternalLoad(numeroCheptel, Nothing)
    End Function

    ''' <summary>
    '''Charge un ensemble contrats de pes�e
    ''' </summary>
    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ContratPeseeCLCollection
        If (numeroCheptel Is Nothing) Then Throw (New ArgumentNullException(NameOf(numeroCheptel)))
        Return InternalLoad(numeroCheptel, handler)
    End Function

    ''' <summary>
    '''Charge un ensemble contrats de pes�e
    ''' </summary>
    Private Shared Function InternalLoad(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ContratPeseeCLCollection
        If (numeroCheptel Is Nothing) Then Throw (New ArgumentNullException(NameOf(numeroCheptel)))

        ' The handler is connected before the query and disconnected after the fill. Progress
        ' events reach it only during this load.
        Dim dw = NewEdeDataWorker.NewInstance
        Dim col = NewInstance()
        ConnectDataProcessingEvents(col, dw, handler)
        Dim dt = dw.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_CONTRAT_Cheptel",
                                 New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero))
        ' Nothing from GetDataTable makes the method return Nothing rather than a collection, so
        ' callers must test the result.
        If dt Is Nothing Then
            col = Nothing
        Else
            col.Fill(True, dt)
        End If
        DisconnectDataProcessingEvents(col, dw, handler)
        Return col
    End Function

#End Region 'Shared

End Class
End Namespace
