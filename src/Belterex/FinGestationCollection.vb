' Builds the list of FinGestation records of one mother bovine from belterex.sp_getcol_FG. Every
' Load overload null-checks its argument, reduces a BaseBovin to its Numero, and funnels into
' InternalLoad. InternalLoad attaches an optional progress handler, fills the collection from the
' returned table and detaches the handler. A Nothing table yields Nothing rather than an empty
' collection.
Imports GallaTor.Data
Imports GallaTor.Objets.Core.Exceptions
Imports GallaTor.FastSerializer
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Objets.Core

Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports GallaTor.TimeDateHelpers

Namespace Belterex

#Region " FinGestationCollection "

    ''' <summary>
    ''' Créé le 16/05/2011.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class FinGestationCollection
        Inherits BaseDataEntityCollection(Of FinGestation)

#Region " Constructeur "

        ''' <summary>
        ''' Private; instances come from NewInstance or Load.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Serialisation "

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " NewInstance "

        Public Overloads Shared Function NewInstance() As FinGestationCollection
            Return New FinGestationCollection()
        End Function

        ''' <summary>
        ''' Wraps an existing sequence, for instance an in-memory query over another collection,
        ''' through InitializeCollection.
        ''' </summary>
        Public Overloads Shared Function NewInstance(queryResult As IEnumerable(Of FinGestation)) As FinGestationCollection
            Dim c As FinGestationCollection = NewInstance()
            c.InitializeCollection(queryResult)
            Return c
        End Function

#End Region

#Region " Load "

        ''' <summary>
        ''' Overloads taking BaseBovin pass its Numero; those without a handler pass Nothing to
        ''' InternalLoad.
        ''' </summary>
        Public Overloads Shared Function Load(bov As BaseBovin) As FinGestationCollection
            ArgumentNullException.ThrowIfNull(bov)

            Return InternalLoad(bov.Numero, Nothing)
        End Function

        Public Overloads Shared Function Load(bov As BaseBovin, handler As EventHandler(Of DataProcessingEventArgs)) As FinGestationCollection
            ArgumentNullException.ThrowIfNull(bov)

            Return InternalLoad(bov.Numero, handler)
        End Function

        Public Overloads Shared Function Load(bovin As IdentifiantBovin) As FinGestationCollection
            ArgumentNullException.ThrowIfNull(bovin)

            Return InternalLoad(bovin, Nothing)
        End Function

        Public Overloads Shared Function Load(bovin As IdentifiantBovin, handler As EventHandler(Of DataProcessingEventArgs)) As FinGestationCollection
            ArgumentNullException.ThrowIfNull(bovin)

            Return InternalLoad(bovin, handler)
        End Function

        ''' <summary>
        ''' Performs no null check of its own and relies on the public overloads having checked
        ''' bovin.
        ''' </summary>
        Private Overloads Shared Function InternalLoad(bovin As IdentifiantBovin, handler As EventHandler(Of DataProcessingEventArgs)) As FinGestationCollection

            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim col As FinGestationCollection = FinGestationCollection.NewInstance()
            ' The handler is wired to both the collection and the worker before the query runs,
            ' and is also passed to GetDataTable.
            ConnectDataProcessingEvents(col, worker, handler)
            ' Queried with the mother's country code and national number only, so every record the
            ' procedure returns for that mother lands in the collection.
            Dim dt As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_FG",
                                                      New SqlParameter("@CpMere", bovin.CodePays),
                                                      New SqlParameter("@NumMere", bovin.NumeroNational))

            If dt Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dt)
            End If

            ' Detaching runs on both branches before returning.
            DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function

#End Region

    End Class

#End Region

End Namespace
