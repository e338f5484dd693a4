Imports GallaTor
Imports GallaTor.Extensions
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports Lordaren.Datatables
Imports Lordaren.Belterex.Objets.Core
Imports Lordaren.Elevage.Objets.MajIC

Namespace MajIC
''' <summary>
''' Collection des programmes MAJIC de référence.
''' Ces données sont globales pour tous les élevages.
''' </summary>
<System.Serializable()> _
Public NotInheritable Class RefProgrammeCollection
    Inherits NewBaseBelterexUpdatableDataEntityCollection(Of RefProgramme)

    Private Sub New()
        MyBase.New()
    End Sub 'New
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub 'New

#Region "Methods"

    ''' <summary>
    ''' Spécifie les données de sérialisation de l'objet
    ''' </summary>
    ''' <param name="info">Sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    <System.Security.SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

    Public Shared Function NewInstance() As RefProgrammeCollection
        Return New RefProgrammeCollection()
    End Function 'NewInstance

    ''' <summary>
    ''' Wraps the result of a query over RefProgramme objects in a new collection.
    ''' </summary>
    Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of RefProgramme)) As RefProgrammeCollection
        Dim collection As RefProgrammeCollection = RefProgrammeCollection.NewInstance()
        collection.InitializeCollection(queryResult)

        Return collection
    End Function 'NewInstance

#Region "IDataEntityLoad"

    ''' <summary>
    ''' Charger la collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Shared Function Load() As RefProgrammeCollection
        Return InternalLoad(Nothing)
    End Function 'Load

    ''' <summary>
    ''' Charger la collection.
    ''' </summary>
    ''' <param name="handler">Gestionnaire d'événement DataProcessing</param>
    ''' <remarks></remarks>
    Public Overloads Shared Function Load(ByVal handler As System.EventHandler(Of DataProcessingEventArgs)) As RefProgrammeCollection
        Return InternalLoad(handler)
    End Function 'Load

    ''' <summary>
    ''' Charger la collection.
    ''' </summary>
    ''' <param name="handler">Gestionnaire d'événement DataProcessing</param>
    ''' <remarks></remarks>
    Private Shared Function InternalLoad(ByVal handler As System.EventHandler(Of DataProcessingEventArgs)) As RefProgrammeCollection
        Dim cWorker As Lordaren.Core.Data.NewLordarenDataWorker = NewEdeDataWorker.NewInstance
        Dim myCollection As RefProgrammeCollection = RefProgrammeCollection.NewInstance

        ' Events are connected before the query so the handler receives the DataProcessing events
        ' raised while the table is read, and they are disconnected afterwards.
        RefProgrammeCollection.ConnectDataProcessingEvents(myCollection, cWorker, handler)

        Dim dt As DataTable = cWorker.GetDataTable(handler, CommandType.StoredProcedure, "progs.sp_getcol_MAJIC_PROG_REF")

        ' A Nothing table gives a Nothing result rather than an empty collection. A table with no
        ' rows gives an empty collection.
        If dt Is Nothing Then
            myCollection = Nothing
        Else
            myCollection.Fill(True, dt)
        End If

        RefProgrammeCollection.DisconnectDataProcessingEvents(myCollection, cWorker, handler)

        Return myCollection
    End Function 'InternalLoad

#End Region 'IDataEntityLoad

#End Region 'Methods

End Class 'RefProgrammeCollection
End Namespace
