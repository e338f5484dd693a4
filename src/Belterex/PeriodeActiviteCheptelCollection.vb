' Loads every activity period of one cheptel through the belterex.sp_get_CHEPAC stored procedure
' and holds the results as PeriodeActiviteCheptel entries. The four Load overloads accept either a
' Cheptel or its IdentifiantCheptel, with or without an event handler; each checks its argument
' and then calls InternalLoad. InternalLoad wires the handler, runs the procedure with the country
' code and number, fills the collection from the returned table and unwires the handler.
' NewInstance can also wrap entities already in memory without any query.
Imports System.Runtime.Serialization
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Data.Belterex
Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports Microsoft.Data.SqlClient
Imports GallaTor.Data.SqlServer

Namespace Belterex
    ''' <summary>
    ''' Collection de période d'activité
    ''' </summary>
    <Serializable>
    Public NotInheritable Class PeriodeActiviteCheptelCollection
        Inherits BaseDataEntityCollection(Of PeriodeActiviteCheptel)

#Region "Constructors"

        ''' <summary>
        ''' Constructeur privé
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructeur utilisé par la dé-sérialisation
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Renvoie une instance de cette classe
        ''' </summary>
        Public Shared Function NewInstance() As PeriodeActiviteCheptelCollection
            Return New PeriodeActiviteCheptelCollection
        End Function

        ''' <summary>
        ''' Renvoie un collection avec le résultat d'une requete 
        ''' </summary>
        Public Shared Function NewInstance(queryResult As IEnumerable(Of PeriodeActiviteCheptel)) As PeriodeActiviteCheptelCollection
            ' Wraps entities that are already loaded without touching the database; the items go
            ' through the base's InitializeCollection.
            Dim col As PeriodeActiviteCheptelCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

        ''' <summary>
        ''' Renvoie toutes les périodes d'activité d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel) As PeriodeActiviteCheptelCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            ' Only the NumeroCheptel is taken from the cheptel, and Nothing is passed as the
            ' handler, just as the handler overload would pass a Nothing argument.
            Return InternalLoad(chept.NumeroCheptel, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie toutes les périodes d'activité d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(chept As Cheptel,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeActiviteCheptelCollection
            ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
            Return InternalLoad(chept.NumeroCheptel, handler)
        End Function

        ''' <summary>
        ''' Renvoie toutes les périodes d'activité d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel) As PeriodeActiviteCheptelCollection
            ' The identifier is checked, but its CodePays and Numero are passed to the procedure
            ' unchecked.
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, Nothing)
        End Function

        ''' <summary>
        ''' Renvoie toutes les périodes d'activité d'un cheptel
        ''' </summary>
        Public Overloads Shared Function Load(numeroCheptel As IdentifiantCheptel,
                                              handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeActiviteCheptelCollection
            ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))
            Return InternalLoad(numeroCheptel, handler)
        End Function

        Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel,
                                             handler As EventHandler(Of DataProcessingEventArgs)) As PeriodeActiviteCheptelCollection
            ' A new worker is created for each call. DirectCast below throws InvalidCastException
            ' if the worker is not a SqlServerWorker.
            Dim dw As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim mColl As PeriodeActiviteCheptelCollection = PeriodeActiviteCheptelCollection.NewInstance
            ' Wiring happens before the query and unwiring after the fill, so the handler is
            ' attached during both the fetch and Fill.
            ConnectDataProcessingEvents(mColl, dw, handler)

            ' The two parameters are the parts of the identifier that PeriodeActiviteCheptel reads
            ' back from the COPACH and NUCHEP columns.
            Dim dTable As DataTable = DirectCast(dw, SqlServerWorker) _
                                              .GetDataTable(handler,
                                                            CommandType.StoredProcedure,
                                                            "belterex.sp_get_CHEPAC",
                                                            New SqlParameter("@COPACH", numeroCheptel.CodePays),
                                                            New SqlParameter("@NUCHEP", numeroCheptel.Numero))

            ' When no table comes back, the method returns Nothing instead of a collection, so
            ' callers of every Load overload must check for Nothing.
            If dTable Is Nothing Then
                mColl = Nothing
            Else
                ' Each row must carry COPACH, NUCHEP, DACRCH and DACECH, the columns that
                ' PeriodeActiviteCheptel reads.
                mColl.Fill(True, dTable)
            End If

            ' This runs on both branches, so unwiring also happens when mColl is Nothing.
            DisconnectDataProcessingEvents(mColl, dw, handler)
            Return mColl
        End Function

#End Region

    End Class

End Namespace
