' Builds the full list of an animal's lactations from a single stored-procedure call keyed by
' country code and national number. Each public Load overload checks its argument and passes an
' identifier and an optional progress handler to InternalLoad. InternalLoad creates an empty
' collection, attaches the handler to the data worker, fetches the table, fills the collection and
' detaches again. When the worker returns no table the result is Nothing, so callers must tell
' that apart from an empty list.
Imports GallaTor
Imports GallaTor.Data
Imports Lordaren.Data
Imports Lordaren.Core.Data
Imports System.Runtime.Serialization
Imports System.Security
Imports Microsoft.Data.SqlClient
Imports GallaTor.Objets.Core

Namespace Belterex

    ''' <summary>
    ''' All lactations of one animal, filled from belterex.sp_getcol_CL_LACT.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class LactationCollection
        Inherits BaseDataEntityCollection(Of Lactation)

        ''' <summary>
        ''' Private, so instances are created through NewInstance or Load.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#Region "Methodes Fabriques"
        ''' <summary>
        ''' Shadows the base factory so callers get this concrete collection type.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As LactationCollection
            Return New LactationCollection
        End Function

        ''' <summary>
        ''' Wraps an existing sequence, such as a LINQ filter over another lactation list, without
        ''' touching the database.
        ''' </summary>
        Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of Lactation)) As LactationCollection
            Dim col As LactationCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function
#End Region

#Region "Methodes de retour"

        Public Shared Function Load(bov As BaseBovin) As LactationCollection
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))
            Return InternalLoad(bov.Numero, Nothing)
        End Function

        ''' <summary>
        ''' handler receives the data worker's processing events during the query; the overloads
        ''' without it pass Nothing.
        ''' </summary>
        Public Shared Function Load(bov As BaseBovin, handler As EventHandler(Of DataProcessingEventArgs)) As LactationCollection
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))
            Return InternalLoad(bov.Numero, handler)
        End Function

        Public Shared Function Load(bovin As IdentifiantBovin) As LactationCollection
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))
            Return InternalLoad(bovin, Nothing)
        End Function

        Public Shared Function Load(bovin As IdentifiantBovin, _
                                   handler As EventHandler(Of DataProcessingEventArgs)) As LactationCollection
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))
            Return InternalLoad(bovin, handler)
        End Function

        Private Shared Function InternalLoad(bovin As IdentifiantBovin, _
                            handler As EventHandler(Of DataProcessingEventArgs)) As LactationCollection

            Dim DbMgr As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim DataTable As DataTable
            Dim myCollection As LactationCollection

            myCollection = NewInstance()
            ' Hooked up before GetDataTable so the handler sees events raised while the query
            ' runs.
            ConnectDataProcessingEvents(myCollection, DbMgr, handler)

            DataTable = DbMgr.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_LACT", _
                                          New SqlParameter("@Pays", bovin.CodePays), _
                                          New SqlParameter("@Bovin", bovin.NumeroNational))
            ' A missing table yields Nothing rather than an empty collection.
            If DataTable Is Nothing Then
                myCollection = Nothing
            Else
                myCollection.Fill(True, DataTable)
            End If

            ' Runs after both branches so the handler does not stay attached to the worker.
            DisconnectDataProcessingEvents(myCollection, DbMgr, handler)
            Return myCollection
        End Function

#End Region

    End Class

End Namespace
