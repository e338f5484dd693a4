' Typed collection of Table entities with shared loaders: all tables through
' progs.sp_getcol_MAJIC_TABLES, or the tables of one Element through
' progs.sp_getcol_MAJIC_TABLES_Element, keyed by its IdElement. Each public Load overload forwards
' to one of two InternalLoad functions. Those create an empty collection, connect the optional
' progress handler, fetch a DataTable, fill the collection from it and then disconnect the
' handler. Saving uses the data worker fixed by the base collection class.
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.Core.SqlServer
Imports GallaTor.Data
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient

Namespace MajIC
    <Serializable()>
    Public NotInheritable Class TableCollection
        Inherits NewBaseBelterexUpdatableDataEntityCollection(Of Table)

#Region "Initialisation"
        Private Sub New()
            MyBase.New()
        End Sub

        Public Shared Shadows Function NewInstance() As TableCollection
            Return New TableCollection
        End Function

        Public Shared Shadows Function NewInstance(ByVal queryResult As IEnumerable(Of Table)) As TableCollection
            Dim oNewInstance As TableCollection = NewInstance()
            oNewInstance.InitializeCollection(queryResult)
            Return oNewInstance
        End Function
#End Region

#Region "Persistable"
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            'rien , la m�thode de s�rialisation des contr�les et des manager est g�n�rique
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

#Region "Shared loaders"
        Public Overloads Shared Function Load() As TableCollection
            Return InternalLoad(Nothing)
        End Function

        Public Overloads Shared Function Load(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TableCollection
            Return InternalLoad(handler)
        End Function


        Public Overloads Shared Function Load(ByVal elem As Element) As TableCollection
            Return Load(elem, Nothing)
        End Function

        Public Overloads Shared Function Load(ByVal elem As Element, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TableCollection
            Return InternalLoad(elem, handler)
        End Function

        Private Overloads Shared Function InternalLoad(ByVal elem As Element, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TableCollection
            ' Unlike the parameterless loader, a missing element is rejected before any database
            ' work.
            If elem Is Nothing Then Throw New ArgumentNullException("elem")

            Dim dbWorker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim oCol As TableCollection = NewInstance()

            ' The handler stays connected only while the DataTable is fetched and the collection
            ' filled.
            ConnectDataProcessingEvents(oCol, dbWorker, handler)
            Dim dt As DataTable = dbWorker.GetDataTable(handler, CommandType.StoredProcedure, "progs.sp_getcol_MAJIC_TABLES_Element", New SqlParameter("@CdElement", elem.IdElement))
            ' A Nothing DataTable makes the loader return Nothing rather than an empty collection;
            ' the disconnect call then receives Nothing as the collection.
            If (dt Is Nothing) Then
                oCol = Nothing
            Else
                oCol.Fill(True, dt)
            End If
            DisconnectDataProcessingEvents(oCol, dbWorker, handler)

            Return oCol
        End Function

        Private Overloads Shared Function InternalLoad(ByVal handler As EventHandler(Of DataProcessingEventArgs)) As TableCollection

            Dim dbWorker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
            Dim oCol As TableCollection = NewInstance()

            ConnectDataProcessingEvents(oCol, dbWorker, handler)
            Dim dt As DataTable = dbWorker.GetDataTable(handler, CommandType.StoredProcedure, "progs.sp_getcol_MAJIC_TABLES")
            If (dt Is Nothing) Then
                oCol = Nothing
            Else
                oCol.Fill(True, dt)
            End If
            DisconnectDataProcessingEvents(oCol, dbWorker, handler)

            Return oCol
        End Function
#End Region


    End Class
End Namespace
