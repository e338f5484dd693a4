' Builds the list of a Vosges-breed animal's lactations from one stored-procedure call keyed by
' country code and national number. All Load overloads check their argument and funnel into
' InternalLoad. InternalLoad connects the optional progress handler to a fresh data worker,
' fetches the table, fills a new collection and disconnects the handler. A missing table makes the
' result Nothing instead of an empty collection.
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
    ''' All lactations of one Vosges-breed animal, filled from belterex.sp_getcol_RVG_LACT.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class LactationVosgienneCollection
        Inherits BaseDataEntityCollection(Of LactationVosgienne)

        ''' <summary>
        ''' Private, so creation goes through NewInstance or Load.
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
        ''' Shadows the base factory so it returns this concrete type.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As LactationVosgienneCollection
            Return New LactationVosgienneCollection
        End Function

        ''' <summary>
        ''' Builds a collection from an existing sequence without a database call.
        ''' </summary>
        Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of LactationVosgienne)) As LactationVosgienneCollection
            Dim col As LactationVosgienneCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

#Region "Methodes de retour"

        ''' <summary>
        ''' The object overloads take a BovinVosgienne; any animal identifier can still be passed
        ''' through the IdentifiantBovin overloads.
        ''' </summary>
        Public Shared Function Load(bov As BovinVosgienne) As LactationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))
            Return InternalLoad(bov.Numero, Nothing)
        End Function

        Public Shared Function Load(bov As BovinVosgienne, handler As EventHandler(Of DataProcessingEventArgs)) As LactationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))
            Return InternalLoad(bov.Numero, handler)
        End Function

        Public Shared Function Load(bovin As IdentifiantBovin) As LactationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))
            Return InternalLoad(bovin, Nothing)
        End Function

        Public Shared Function Load(bovin As IdentifiantBovin, _
                                   handler As EventHandler(Of DataProcessingEventArgs)) As LactationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))
            Return InternalLoad(bovin, handler)
        End Function

        Private Shared Function InternalLoad(bovin As IdentifiantBovin, _
                            handler As EventHandler(Of DataProcessingEventArgs)) As LactationVosgienneCollection

            Dim DbMgr As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim DataTable As DataTable
            Dim myCollection As LactationVosgienneCollection

            myCollection = NewInstance()
            ' Attached before the query so the handler receives events raised during GetDataTable;
            ' handler may be Nothing.
            ConnectDataProcessingEvents(myCollection, DbMgr, handler)

            DataTable = DbMgr.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_RVG_LACT", _
                                          New SqlParameter("@Pays", bovin.CodePays), _
                                          New SqlParameter("@Bovin", bovin.NumeroNational))
            ' Nothing from the worker propagates to the caller as a Nothing collection.
            If DataTable Is Nothing Then
                myCollection = Nothing
            Else
                myCollection.Fill(True, DataTable)
            End If

            ' Detaches the handler on both branches once the query has finished.
            DisconnectDataProcessingEvents(myCollection, DbMgr, handler)
            Return myCollection
        End Function

#End Region

    End Class
End Namespace
