' Loads the subscription options of one cheptel from SQL Server stored procedures and holds them
' as OptionAboCL entries. Every public Load overload checks its arguments, takes the NumeroCheptel
' of a Cheptel when it is given one, and hands off to one of three InternalLoad variants: all
' options of the cheptel, options at one date, or options over a period. Each InternalLoad creates
' a data worker and an empty collection, wires the optional handler, runs its procedure with the
' country code and number of the cheptel, fills the collection from the returned table and then
' unwires the handler. A collection can also be built from objects already in memory, with no
' database access.
Imports System.Runtime.Serialization
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Data.Belterex
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Data.SqlServer
Imports Microsoft.Data.SqlClient
Imports GallaTor

Namespace Belterex
    ''' <summary>
    ''' Collection d'options d'abonnement de la CL
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class OptionAboCLCollection
        Inherits BaseDataEntityCollection(Of OptionAboCL)

#Region "Constructeurs"

        ''' <summary>
        ''' Private, so instances come only from NewInstance, the Load methods and the
        ''' deserialization constructor.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructeur utilisé par la dé-sérialisation
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            ' This class declares no fields of its own, so everything it holds is restored by the
            ' base collection.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Adds nothing to what the base writes, since the class has no fields of its own.
        ''' </summary>
        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Returns an empty collection; every InternalLoad starts from one of these before filling
        ''' it.
        ''' </summary>
        Public Shared Function NewInstance() As OptionAboCLCollection
            Return New OptionAboCLCollection
        End Function

        ''' <summary>
        ''' Builds a collection from entities that are already loaded, with no database call; the
        ''' items go through the base's InitializeCollection.
        ''' </summary>
        Public Shared Function NewInstance(queryResult As IEnumerable(Of OptionAboCL)) As OptionAboCLCollection
            Dim col As OptionAboCLCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement de la CL d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel) As OptionAboCLCollection
            ' Only the NumeroCheptel of the cheptel is used; the Cheptel object itself is not
            ' kept.
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoad(chept.NumeroCheptel, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement de la CL d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            ' The handler is passed on unchanged, and Nothing is accepted, because the overloads
            ' without a handler pass Nothing themselves.
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoad(chept.NumeroCheptel, handler)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement la CL d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel) As OptionAboCLCollection
            ' The identifier itself is checked, but its CodePays and Numero are not checked before
            ' they become the @COPACH and @NUCHEP parameters.
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement la CL d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, handler)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement de la CL d'un cheptel à une date donnée
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel, dtRech As DateOnly) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' DateOnly is a value type, so comparing it with Nothing tests for its default value,
            ' 0001-01-01. An unset date such as New DateOnly() is therefore rejected with
            ' ArgumentNullException, even though it can never be null.
            If dtRech = Nothing Then Throw New ArgumentNullException(NameOf(dtRech))
            ' Goes to the variant that calls sp_getcol_CL_OPTABO_CheptelDtRech with the date as
            ' @DtRech.
            Return InternalLoad(chept.NumeroCheptel, dtRech, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement de la CL d'un cheptel à une date donnée
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel,
                                              dtRech As DateOnly,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' This is the same default-date rule as in the overload without a handler.
            If dtRech = Nothing Then Throw New ArgumentNullException(NameOf(dtRech))
            Return InternalLoad(chept.NumeroCheptel, dtRech, handler)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement la CL d'un cheptel à une date donnée
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel, dtRech As DateOnly) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            If dtRech = Nothing Then Throw New ArgumentNullException(NameOf(dtRech))
            Return InternalLoad(numeroCheptel, dtRech, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement la CL d'un cheptel à une date donnée
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                              dtRech As DateOnly,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            If dtRech = Nothing Then Throw New ArgumentNullException(NameOf(dtRech))
            Return InternalLoad(numeroCheptel, dtRech, handler)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement de la CL d'un cheptel sur une période donnée
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel,
                                              dtDebut As DateOnly,
                                              dtFin As DateOnly) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' Each bound is compared with the default DateOnly on its own. Their order is not
            ' checked here, so both dates reach the procedure exactly as given.
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            ' Goes to the period variant, which calls sp_getcol_CL_OPTABO_CheptelPeriode with
            ' @DtDebut and @DtFin.
            Return InternalLoad(chept.NumeroCheptel, dtDebut, dtFin, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement de la CL d'un cheptel sur une période donnée
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel, dtDebut As DateOnly, dtFin As DateOnly,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoad(chept.NumeroCheptel, dtDebut, dtFin, handler)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement la CL d'un cheptel sur une période donnée
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                              dtDebut As DateOnly,
                                              dtFin As DateOnly) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            ' These are the same two default-date checks as in the Cheptel overloads of the period
            ' search.
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoad(numeroCheptel, dtDebut, dtFin, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie les options d'abonnement la CL d'un cheptel sur une période donnée
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                              dtDebut As DateOnly,
                                              dtFin As DateOnly,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            If dtDebut = Nothing Then Throw New ArgumentNullException(NameOf(dtDebut))
            If dtFin = Nothing Then Throw New ArgumentNullException(NameOf(dtFin))
            Return InternalLoad(numeroCheptel, dtDebut, dtFin, handler)
        End Function

        ''' <summary>
        ''' Returns all options of the cheptel through belterex.sp_getcol_CL_OPTABO_Cheptel. The
        ''' three InternalLoad variants follow the same steps and differ only in the procedure name
        ''' and the date parameters they add.
        ''' </summary>
        Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel,
                                             handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            ' A new worker is created for each call. It is cast to SqlServerWorker below, and
            ' DirectCast throws InvalidCastException if NewInstance returns a worker of another
            ' type.
            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim mColl As OptionAboCLCollection = OptionAboCLCollection.NewInstance()
            ' Wiring happens before the query and unwiring after the fill, so the handler is
            ' attached during both the fetch and Fill.
            ConnectDataProcessingEvents(mColl, dw, handler)

            ' The cheptel identifier is split into its country code and number. This is the same
            ' pair that OptionAboCL reads back from the COPACH and NUCHEP columns to rebuild
            ' NumeroCheptel.
            Dim dTable As DataTable = DirectCast(dw, SqlServerWorker) _
                                              .GetDataTable(handler,
                                                            CommandType.StoredProcedure,
                                                            "belterex.sp_getcol_CL_OPTABO_Cheptel",
                                                            New SqlParameter("@COPACH", numeroCheptel.CodePays),
                                                            New SqlParameter("@NUCHEP", numeroCheptel.Numero))

            ' When no table comes back, the method returns Nothing instead of a collection, so
            ' callers of every Load overload must test for Nothing.
            If dTable Is Nothing Then
                mColl = Nothing
            Else
                ' Each row must carry the columns that OptionAboCL reads: COPACH, NUCHEP, OPTSER,
                ' DADEAD, DAFIAD, FERPIL and SECHCL.
                mColl.Fill(True, dTable)
            End If

            ' This runs on both branches, so it also runs when mColl has just been set to Nothing.
            DisconnectDataProcessingEvents(mColl, dw, handler)
            Return mColl
        End Function

        ''' <summary>
        ''' Returns the options in force at one date through sp_getcol_CL_OPTABO_CheptelDtRech. The
        ''' public overloads have already rejected the default date.
        ''' </summary>
        Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel, dtRech As DateOnly,
                                             handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim mColl As OptionAboCLCollection = OptionAboCLCollection.NewInstance()
            ConnectDataProcessingEvents(mColl, dw, handler)

            ' Uses the same two cheptel parameters as the other variants, plus @DtRech.
            Dim dTable As DataTable = DirectCast(dw, SqlServerWorker) _
                                              .GetDataTable(handler,
                                                            CommandType.StoredProcedure,
                                                            "belterex.sp_getcol_CL_OPTABO_CheptelDtRech",
                                                            New SqlParameter("@COPACH", numeroCheptel.CodePays),
                                                            New SqlParameter("@NUCHEP", numeroCheptel.Numero),
                                                            New SqlParameter("@DtRech", dtRech))

            ' Follows the same rule as the other variants: no table means the method returns
            ' Nothing.
            If dTable Is Nothing Then
                mColl = Nothing
            Else
                mColl.Fill(True, dTable)
            End If

            DisconnectDataProcessingEvents(mColl, dw, handler)
            Return mColl
        End Function

        ''' <summary>
        ''' Returns the options over a period through sp_getcol_CL_OPTABO_CheptelPeriode, with both
        ''' bounds passed unchanged.
        ''' </summary>
        Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel, dtDebut As DateOnly, dtFin As DateOnly,
                                             handler As EventHandler(Of DataProcessingEventArgs)) As OptionAboCLCollection
            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim mColl As OptionAboCLCollection = OptionAboCLCollection.NewInstance()
            ConnectDataProcessingEvents(mColl, dw, handler)

            ' Uses the same cheptel parameters as the other variants, plus @DtDebut and @DtFin.
            Dim dTable As DataTable = DirectCast(dw, SqlServerWorker) _
                                              .GetDataTable(handler,
                                                            CommandType.StoredProcedure,
                                                            "belterex.sp_getcol_CL_OPTABO_CheptelPeriode",
                                                            New SqlParameter("@COPACH", numeroCheptel.CodePays),
                                                            New SqlParameter("@NUCHEP", numeroCheptel.Numero),
                                                            New SqlParameter("@DtDebut", dtDebut),
                                                            New SqlParameter("@DtFin", dtFin))

            ' Follows the same rule as the other variants: no table means the method returns
            ' Nothing.
            If dTable Is Nothing Then
                mColl = Nothing
            Else
                mColl.Fill(True, dTable)
            End If

            DisconnectDataProcessingEvents(mColl, dw, handler)
            Return mColl
        End Function

#End Region

    End Class

End Namespace
