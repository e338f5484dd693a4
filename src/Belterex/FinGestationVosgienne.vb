' Mirrors FinGestation and FinGestationCollection for records read through the belterex V_RVG
' procedures. It uses sp_get_V_RVG_FG for one mother and end date, sp_get_V_RVG_FG_DerniereFg with
' a limit date, and sp_getcol_V_RVG_FG for all records of a mother. Data fields, row mapping and
' serialization stay in BaseFinGestation; this file only chooses procedures and wraps rows or
' tables. Single loaders return Nothing when no row comes back, and the collection loader returns
' Nothing when no table does.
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

#Region " FinGestationVosgienne "

    ''' <summary>
    ''' Créé le 16/05/2011.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class FinGestationVosgienne
        Inherits BaseFinGestation
        Implements ICopyable(Of FinGestationVosgienne)

#Region " Constructeur "

        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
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

        ''' <summary>
        ''' Writes only the base data, since the class declares no fields.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer)

            MyBase.InternalSerializeOwnedData(writer, context)
        End Sub

#End Region

#Region " Fonctions génériques "

        ''' <summary>
        ''' Typed wrapper over CopyCore.
        ''' </summary>
        Public Shadows Function Copy() As FinGestationVosgienne Implements ICopyable(Of FinGestationVosgienne).Copy
            Return CType(MyBase.CopyCore(), FinGestationVosgienne)
        End Function

#End Region

#Region " Identifiant "

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Fin de gestation d'un bovin (Race vosgienne)"
            End Get
        End Property

#End Region

#Region " Fonctions Privées "

        ''' <summary>
        ''' Delegates to the base mapping unchanged.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Reload goes through sp_get_V_RVG_FG with NumeroMere and DateFinGestation, even
                ' for an instance obtained from LoadDerniere.
                Return FinGestationVosgienne.ReadData(Me.NumeroMere, Me.DateFinGestation)
            End Get
        End Property

        ''' <summary>
        ''' Shared by Load and ReloadDataRow; passes the mother's country code, national number and
        ''' the end date.
        ''' </summary>
        Private Overloads Shared Function ReadData(mere As IdentifiantBovin, dtFinGestation As DateOnly) As DataRow
            ArgumentNullException.ThrowIfNull(mere)

            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Return worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_V_RVG_FG",
                                     New SqlParameter("@CpMere", mere.CodePays),
                                     New SqlParameter("@NumMere", mere.NumeroNational),
                                     New SqlParameter("@DtFinGestation", dtFinGestation))
        End Function

#End Region

#Region " Load "

        ''' <summary>
        ''' Null-checks the bovine and forwards its Numero to the IdentifiantBovin overload.
        ''' </summary>
        Public Overloads Shared Function Load(mere As BaseBovin, dtFinGestation As DateOnly) As FinGestationVosgienne

            ArgumentNullException.ThrowIfNull(mere)

            Return FinGestationVosgienne.Load(mere.Numero, dtFinGestation)
        End Function

        ''' <summary>
        ''' Reads only the regional procedure; belterex.sp_get_FG is never consulted here. Returns
        ''' Nothing when no row matches.
        ''' </summary>
        Public Overloads Shared Function Load(mere As IdentifiantBovin, dtFinGestation As DateOnly) As FinGestationVosgienne
            ArgumentNullException.ThrowIfNull(mere)

            Dim dRow As DataRow = FinGestationVosgienne.ReadData(mere, dtFinGestation)
            If dRow IsNot Nothing Then
                Return New FinGestationVosgienne(dRow, 1)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The BaseBovin overloads forward Numero. Without a date, the call reaches the
        ''' IdentifiantBovin overload that fills in the limit.
        ''' </summary>
        Public Overloads Shared Function LoadDerniere(mere As BaseBovin) As FinGestationVosgienne
            ArgumentNullException.ThrowIfNull(mere)

            Return LoadDerniere(mere.Numero)
        End Function

        Public Overloads Shared Function LoadDerniere(mere As BaseBovin, dtLimite As DateOnly) As FinGestationVosgienne
            ArgumentNullException.ThrowIfNull(mere)

            Return LoadDerniere(mere.Numero, dtLimite)

        End Function

        Public Overloads Shared Function LoadDerniere(mere As IdentifiantBovin) As FinGestationVosgienne
            ArgumentNullException.ThrowIfNull(mere)

            ' DateOnlyHelper.Now becomes the limit when none is given.
            Return LoadDerniere(mere, DateOnlyHelper.Now)
        End Function

        ''' <summary>
        ''' Asks sp_get_V_RVG_FG_DerniereFg for the row matching the mother and limit; the procedure
        ''' decides which record is the last one.
        ''' </summary>
        Public Overloads Shared Function LoadDerniere(mere As IdentifiantBovin, dtLimite As DateOnly) As FinGestationVosgienne
            ArgumentNullException.ThrowIfNull(mere)

            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()

            '
            Dim dRow As DataRow = worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_V_RVG_FG_DerniereFg",
                                                    New SqlParameter("@CpMere", mere.CodePays),
                                                    New SqlParameter("@NumMere", mere.NumeroNational),
                                                    New SqlParameter("@DtLimite", dtLimite))
            '
            If dRow IsNot Nothing Then
                ' A row becomes a new instance at position 1; no row gives Nothing.
                Return New FinGestationVosgienne(dRow, 1)
            Else
                Return Nothing
            End If

        End Function


#End Region

    End Class

#End Region

#Region " FinGestationVosgienneCollection "

    ''' <summary>
    ''' Créé le 16/05/2011.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class FinGestationVosgienneCollection
        Inherits BaseDataEntityCollection(Of FinGestationVosgienne)

#Region " Constructeur "

        ''' <summary>
        ''' Private; creation goes through NewInstance or Load.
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

        Public Overloads Shared Function NewInstance() As FinGestationVosgienneCollection
            Return New FinGestationVosgienneCollection()
        End Function

        ''' <summary>
        ''' Wraps an existing sequence through InitializeCollection, for the results of an in-memory
        ''' query.
        ''' </summary>
        Public Overloads Shared Function NewInstance(queryResult As IEnumerable(Of FinGestationVosgienne)) As FinGestationVosgienneCollection
            Dim c As FinGestationVosgienneCollection = NewInstance()
            c.InitializeCollection(queryResult)
            Return c
        End Function

#End Region

#Region " Load "

        ''' <summary>
        ''' All four Load overloads null-check their argument, reduce a BaseBovin to its Numero, and
        ''' pass the handler or Nothing to InternalLoad.
        ''' </summary>
        Public Overloads Shared Function Load(bov As BaseBovin) As FinGestationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bov)

            Return InternalLoad(bov.Numero, Nothing)
        End Function

        Public Overloads Shared Function Load(bov As BaseBovin, handler As EventHandler(Of DataProcessingEventArgs)) As FinGestationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bov)

            Return InternalLoad(bov.Numero, handler)
        End Function

        Public Overloads Shared Function Load(bovin As IdentifiantBovin) As FinGestationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bovin)

            Return InternalLoad(bovin, Nothing)
        End Function

        Public Overloads Shared Function Load(bovin As IdentifiantBovin, handler As EventHandler(Of DataProcessingEventArgs)) As FinGestationVosgienneCollection
            ArgumentNullException.ThrowIfNull(bovin)

            Return InternalLoad(bovin, handler)
        End Function

        ''' <summary>
        ''' Has no null check itself and relies on the public overloads.
        ''' </summary>
        Private Overloads Shared Function InternalLoad(bovin As IdentifiantBovin, handler As EventHandler(Of DataProcessingEventArgs)) As FinGestationVosgienneCollection

            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim col As FinGestationVosgienneCollection = FinGestationVosgienneCollection.NewInstance()
            ' The handler is attached to the collection and the worker before the query runs, and
            ' is also passed to GetDataTable.
            ConnectDataProcessingEvents(col, worker, handler)
            Dim dt As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_V_RVG_FG",
                                                      New SqlParameter("@CpMere", bovin.CodePays),
                                                      New SqlParameter("@NumMere", bovin.NumeroNational))

            ' A Nothing table makes the result Nothing instead of an empty collection.
            If dt Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dt)
            End If

            ' Handler detachment runs on both branches before returning.
            DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function
#End Region

    End Class

#End Region

End Namespace
