Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Collection de classes permettant de manipuler l'historique des éditions BELTEREX
    ''' </summary>
    ''' <remarks>Classe non modifiable</remarks>
    <Serializable()> _
    Public NotInheritable Class HistoBelterexEditCollection

        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of HistoBelterexEdit)

#Region " Constructeurs-Destructeur "

        ''' <summary>
        ''' Constructeur standard, utilisé classiquement
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub 'New

        ''' <summary>
        ''' Constructeur privé pour la désérialisation
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, _
                            ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation - Dé-sérialisation "

        ''' <summary>
        ''' Sérialise l'objet
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                                           ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub 'GetObjectData

#End Region

#Region " Requêtes statiques "

        ''' <summary>
        ''' Récupère l'édition la plus récente concernant le livre bovin pour une période donnée
        ''' </summary>
        ''' <param name="annee">Annee Lordaren : donnant les bornes de la période dont on cherche l'édition</param>
        ''' <param name="onlyEditMasse">Boolean : indique si l'on recherche le dernier lot joué soit en Edition en Masse (True) soit en édition unitaire (False)</param>
        ''' <returns>L'objet métier</returns>
        ''' <exception cref="System.ArgumentNullException">Le paramètre annee est nul</exception>
        Public Function GetLastEditionLivreBovin(ByVal annee As GallaTor.Objets.References.Annee, _
                                                 ByVal onlyEditMasse As Boolean) As HistoBelterexEdit
            ' Searches only the editions already held in Items; no database call is made.
            Dim dtDebutPeriode, dtFinPeriode As DateOnly
            Dim searchedEd As HistoBelterexEdit

            If annee Is Nothing Then Throw New ArgumentNullException("annee")

            'Récupération des bornes de la période dont on cherche l'édition
            dtDebutPeriode = DateOnly.FromDateTime(annee.PremierJour)
            ' FromDateTime drops the time part, so the match is on calendar dates. Both bounds
            ' must equal the edition's bounds exactly, and an edition whose period only overlaps
            ' the year is not found.
            dtFinPeriode = DateOnly.FromDateTime(annee.DernierJour)

            ' True accepts type "B" only; False accepts "B" or "O". In both cases the latest
            ' DateHeureEdition wins, and Nothing is returned when no edition matches. Equal
            ' timestamps keep collection order, because LINQ ordering is stable.
            If onlyEditMasse = True Then

                'Filtre sur le type de document et sur la période
                searchedEd = (From ed In Items
                              Where ed.TypeDocument = "B" And _
                                    ed.DateDebutPeriode = dtDebutPeriode And _
                                    ed.DateFinPeriode = dtFinPeriode
                              Select ed
                              Order By ed.DateHeureEdition Descending).FirstOrDefault

            Else

                'Filtre sur le type de document et sur la période
                searchedEd = (From ed In Items
                              Where (ed.TypeDocument = "B" Or ed.TypeDocument = "O") And _
                                    ed.DateDebutPeriode = dtDebutPeriode And _
                                    ed.DateFinPeriode = dtFinPeriode
                              Select ed
                              Order By ed.DateHeureEdition Descending).FirstOrDefault

            End If

            'Retourne l'objet en sortie
            Return searchedEd
        End Function 'GetLastEditionLivreBovin

#End Region

#Region " Méthodes de fabrique "

        ''' <summary>
        ''' Crée une nouvelle instance de la collection
        ''' </summary>
        Public Shared Function NewInstance() As HistoBelterexEditCollection
            Return New HistoBelterexEditCollection
        End Function 'NewInstance

        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of HistoBelterexEdit)) As HistoBelterexEditCollection
            Dim col As HistoBelterexEditCollection

            col = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function 'NewInstance

        ''' <summary>
        ''' All four Load overloads check their argument and share InternalLoad; the ones without a
        ''' handler pass Nothing.
        ''' </summary>
        Public Shared Shadows Function Load(chept As Cheptel) As HistoBelterexEditCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")

            Return InternalLoad(chept.NumeroCheptel, Nothing)
        End Function

        Public Shared Shadows Function Load(chept As Cheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As HistoBelterexEditCollection
            If chept Is Nothing Then Throw New ArgumentNullException("chept")

            Return InternalLoad(chept.NumeroCheptel, handler)
        End Function

        Public Shared Shadows Function Load(numeroCheptel As IdentifiantCheptel) As HistoBelterexEditCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            Return InternalLoad(numeroCheptel, Nothing)
        End Function

        Public Shared Shadows Function Load(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As HistoBelterexEditCollection
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            Return InternalLoad(numeroCheptel, handler)
        End Function

        Private Shared Function InternalLoad(numeroCheptel As IdentifiantCheptel, handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As HistoBelterexEditCollection
            Dim dw As Lordaren.Core.Data.NewLordarenDataWorker = Data.NewEdeDataWorker.NewInstance
            Dim col As HistoBelterexEditCollection
            Dim readDT As DataTable

            col = NewInstance()
            ' Events are connected before the read so the handler sees its processing, and
            ' disconnected after it.
            ConnectDataProcessingEvents(col, dw, handler)

            readDT = dw.GetDataTable(handler, _
                                     CommandType.StoredProcedure, _
                                     "belterex.sp_getcol_EDI", _
                                     New SqlParameter("@Cheptel", numeroCheptel.Numero))
            ' A null table makes this method return Nothing rather than an empty collection, so
            ' callers must test for it.
            If readDT Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, readDT)
            End If

            DisconnectDataProcessingEvents(col, dw, handler)
            Return col
        End Function

#End Region

    End Class

End Namespace
