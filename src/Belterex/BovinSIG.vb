' Represents one animal read from the belterex stored procedures, together with a collection that
' loads many animals through a multi-criteria search. A single record comes from ReadData, which
' runs sp_get_BOVIDE with the animal's country code and national number. FillEntityFromDataRow
' then maps that row's columns onto the base setters and onto the genetic reference fields owned
' here. Movements, lactations and milk observations are fetched on first access and kept in
' fields, while the last insemination and last calving dates are queried again on every read.
' Serialization writes and reads the owned fields in one fixed order.
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>
    ''' Obsolete record of one animal, read from the belterex stored procedures. On top of BaseBovin
    ''' it adds the last genetic reference, movements, lactations and milk observations. The last
    ''' three are loaded lazily.
    ''' </summary>
    <Serializable()>
    <System.Obsolete("Utiliser la classe <Bovin> plut�t que <BovinSIG>")>
    Public NotInheritable Class BovinSIG
        Inherits BaseBovin
        Implements GallaTor.Objets.Core.ICopyable(Of BovinSIG)

#Region " Constructeurs "

        Private Sub New(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " S�rialisation "

        ''' <summary>
        ''' Writes the fields this class adds after the base data. InternalDeserializeOwnedData must
        ''' read them back in exactly this order and with matching types, or every later field is
        ''' misread.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer, "writer")

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_DerniereRefGen)
            writer.WriteOptimized(_DerniereDateRefGen)

            ' _Mouvements has no loaded flag: Nothing in this field means not yet fetched, and the
            ' Mouvements property fetches it on first access.
            writer.WriteObject(_Mouvements)

            ' Each lazy collection is preceded by its loaded flag so a copy keeps the same state:
            ' a True flag with an empty collection is not queried again.
            writer.Write(_Loaded_Lactations)
            writer.WriteObject(_Lactations)

            writer.Write(_Loaded_ObservationsLaitieres)
            writer.WriteObject(_ObservationsLaitieres)
        End Sub

        ''' <summary>
        ''' Mirrors InternalSerializeOwnedData field for field. Reordering one side without the
        ''' other shifts every following read.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader, "reader")

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _DerniereRefGen = .ReadOptimizedString()
                _DerniereDateRefGen = .ReadOptimizedDateOnly()

                _Mouvements = CType(.ReadObject(), MvtCollection)

                _Loaded_Lactations = .ReadBoolean()
                _Lactations = CType(.ReadObject(), LactationCollection)

                _Loaded_ObservationsLaitieres = .ReadBoolean()
                _ObservationsLaitieres = CType(.ReadObject(), ObservationLaitiereCollection)
            End With
        End Sub

#End Region

#Region " ICopyable "

        Public Shadows Function Copy() As BovinSIG Implements GallaTor.Objets.Core.ICopyable(Of BovinSIG).Copy
            Return CType(CopyCore(), BovinSIG)
        End Function

#End Region

#Region " Impl�mentation de <DataEntity> "

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Bovin"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, "dRow")

            ' COPAIP, NUNATI and SEXBOV are read without null checks, so the row must carry them.
            ' The optional columns below fall back to empty strings or Nothing when they are
            ' DBNull.
            SetNumAnimal(dRow("COPAIP").ToString, dRow("NUNATI").ToString)
            SetSexe(dRow("SEXBOV").ToString)

            If Not dRow.IsNull("NOBOVI") Then
                SetNom(dRow("NOBOVI").ToString)
            Else
                SetNom(String.Empty)
            End If

            SetDateNaissance(DateOnlyHelper.FromDB(dRow, "DANAIS"))

            ' The country code and the number must both be present. If either one is DBNull, the
            ' whole pair is set empty; for example, COPCNA filled and NUCHNA null gives two empty
            ' strings. The mother and father pairs below follow the same rule.
            If (Not dRow.IsNull("COPCNA")) And (Not dRow.IsNull("NUCHNA")) Then
                SetChepNaiss(dRow("COPCNA").ToString, dRow("NUCHNA").ToString)
            Else
                SetChepNaiss(String.Empty, String.Empty)
            End If

            If Not dRow.IsNull("NUTRAV") Then
                SetNumTravail(dRow("NUTRAV").ToString)
            Else
                SetNumTravail(String.Empty)
            End If

            If Not dRow.IsNull("TYRASU") Then
                SetTypeRacialSujet(dRow("TYRASU").ToString)
            Else
                SetTypeRacialSujet(String.Empty)
            End If

            If (Not dRow.IsNull("COPAMI")) And (Not dRow.IsNull("NUMEIP")) Then
                SetNumMere(dRow("COPAMI").ToString, dRow("NUMEIP").ToString)
            Else
                SetNumMere(String.Empty, String.Empty)
            End If

            If Not dRow.IsNull("TYRAME") Then
                SetTypeRacialMere(dRow("TYRAME").ToString)
            Else
                SetTypeRacialMere(String.Empty)
            End If

            If (Not dRow.IsNull("COPAPI")) And (Not dRow.IsNull("NUPEIP")) Then
                SetNumPere(dRow("COPAPI").ToString, dRow("NUPEIP").ToString)
            Else
                SetNumPere(String.Empty, String.Empty)
            End If

            If Not dRow.IsNull("TYRAPE") Then
                SetTypeRacialPere(dRow("TYRAPE").ToString)
            Else
                SetTypeRacialPere(String.Empty)
            End If

            If Not dRow.IsNull("DatePremVelage") Then
                SetDatePremierVelage(DateOnlyHelper.FromDB(dRow, "DatePremVelage"))
            Else
                ' In Visual Basic, Nothing for a DateOnly is its default value, so an absent first
                ' calving yields DateOnly's default rather than a null.
                SetDatePremierVelage(Nothing)
            End If

            ' The genetic reference fields belong to this class rather than to the base, which is
            ' why they are also serialized here.
            _DerniereRefGen = If(dRow.IsNull("DernRefGen"), String.Empty, dRow("DernRefGen").ToString)
            _DerniereDateRefGen = DateOnlyHelper.FromDB(dRow, "DernDateRefGen")

            ' Clearing both flags on every fill means lactations and milk observations are queried
            ' again on their next access.
            _Loaded_Lactations = False

            _Loaded_ObservationsLaitieres = False
        End Sub

        ''' <summary>
        ''' Rereads the animal by its Numero through the same stored procedure that Load uses.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
            Get
                Return ReadData(Me.Numero)
            End Get
        End Property

        ''' <summary>
        ''' The bov argument is not used. The genealogy is always loaded for this animal's own
        ''' Numero.
        ''' </summary>
        Protected Overrides Function LoadGenealogie(bov As IdentifiantBovin) As BaseGenealogie
            Return Lordaren.Elevage.Objets.Belterex.Genealogie.Load(Me.Numero)
        End Function

#End Region

#Region " IBovin "

        Private _DerniereRefGen As String

        Public ReadOnly Property DerniereReferenceGenetique() As String
            Get
                Return _DerniereRefGen
            End Get
        End Property

        Private _DerniereDateRefGen As DateOnly

        Public ReadOnly Property DateDerniereReferenceGenetique() As DateOnly
            Get
                Return _DerniereDateRefGen
            End Get
        End Property

        ''' <summary>
        ''' Not cached: each read of this property runs a database query through GetDateDerniereIA.
        ''' </summary>
        Public Overrides ReadOnly Property DateDerniereIA() As DateOnly
            Get
                Return GetDateDerniereIA(Me.Numero)
            End Get
        End Property

        ''' <summary>
        ''' Not cached either: each read runs GetDateDernierVelage against the database.
        ''' </summary>
        Public Overrides ReadOnly Property DateDernierVelage() As DateOnly
            Get
                Return GetDateDernierVelage(Me.Numero)
            End Get
        End Property

#End Region

#Region " Mouvements "

        Private _Mouvements As MvtCollection

        Public ReadOnly Property Mouvements() As MvtCollection
            Get
                ' Nothing is the only marker of an unfetched value. If LoadFromBovin returns
                ' Nothing, the query runs again on the next access.
                If _Mouvements Is Nothing Then
                    _Mouvements = MvtCollection.LoadFromBovin(Me)
                End If
                Return _Mouvements
            End Get
        End Property

#End Region

#Region " G�n�alogie "

        Public Shadows ReadOnly Property Genealogie() As Genealogie
            Get
                ' The base value is narrowed to this namespace's Genealogie. LoadGenealogie in
                ' this class supplies it from the Belterex Genealogie.Load, which this cast relies
                ' on.
                Return CType(MyBase.Genealogie, Genealogie)
            End Get
        End Property

#End Region

#Region " Lactations "

        Private _Loaded_Lactations As Boolean

        Private _Lactations As LactationCollection

        Public ReadOnly Property Lactations() As LactationCollection
            Get
                ' A separate flag is needed because Load may return Nothing. That result is
                ' replaced by an empty collection, and the flag then prevents a second query.
                If Not _Loaded_Lactations Then
                    _Lactations = Belterex.LactationCollection.Load(Me)
                    If _Lactations Is Nothing Then _Lactations = Belterex.LactationCollection.NewInstance
                    _Loaded_Lactations = True
                End If
                Return _Lactations
            End Get
        End Property

#End Region

#Region " Observations laiti�res "

        Private _Loaded_ObservationsLaitieres As Boolean

        Private _ObservationsLaitieres As ObservationLaitiereCollection

        Public ReadOnly Property ObservationsLaitieres() As ObservationLaitiereCollection
            Get
                ' Same pattern as Lactations: at most one query per fill, with a Nothing result
                ' replaced by an empty collection.
                If Not _Loaded_ObservationsLaitieres Then
                    _ObservationsLaitieres = Belterex.ObservationLaitiereCollection.Load(Me)
                    If _ObservationsLaitieres Is Nothing Then _ObservationsLaitieres = Belterex.ObservationLaitiereCollection.NewInstance
                    _Loaded_ObservationsLaitieres = True
                End If
                Return _ObservationsLaitieres
            End Get
        End Property

#End Region

#Region " Mouvement courant "

        Public ReadOnly Property MouvementCourant() As Mvt
            Get
                If Me.Mouvements Is Nothing Then
                    Return Nothing
                End If
                ' Orders movements by DateEntree, newest first, and takes the first; of two
                ' movements, the one with the later entry date is returned. Ties keep their
                ' collection order because LINQ ordering is stable.
                Return (From m As Mvt In Me.Mouvements Order By m.DateEntree Descending)(0)
            End Get
        End Property

#End Region

#Region " DB : R�cup�ration des donn�es "

        ''' <summary>
        ''' Runs sp_get_BOVIDE for the animal's country code and national number and returns the
        ''' single row. Load treats a Nothing row as an unknown animal.
        ''' </summary>
        Private Shared Function ReadData(ByVal bovin As IdentifiantBovin) As System.Data.DataRow
            ArgumentNullException.ThrowIfNull(bovin, "bovin")

            With NewEdeDataWorker.NewInstance
                Dim args() As SqlParameter = New SqlParameter() {New SqlParameter("@COPAIP", bovin.CodePays), _
                                                                 New SqlParameter("@NUNATI", bovin.NumeroNational)}
                Return .GetDataRow(System.Data.CommandType.StoredProcedure, "belterex.sp_get_BOVIDE", args)
            End With
        End Function

        Public Shared Function Load(ByVal bovin As IdentifiantBovin) As BovinSIG
            ArgumentNullException.ThrowIfNull(bovin, "bovin")

            Dim dRow As System.Data.DataRow = ReadData(bovin)

            ' Returns Nothing rather than throwing when no row matches the identifier.
            If dRow IsNot Nothing Then Return New BovinSIG(dRow, 1)
            Return Nothing
        End Function

        Private Shared Function GetDateDerniereIA(ByVal bovin As IdentifiantBovin) As DateOnly
            ArgumentNullException.ThrowIfNull(bovin, "bovin")

            ' Takes the latest TDEven among this animal's reproduction events of type IA. MAX over
            ' no rows yields NULL, which arrives as DBNull.
            Dim res As Object = NewEdeDataWorker.NewInstance.ExecuteScalar(System.Data.CommandType.Text, "SELECT Max(TDEven) AS DtDerniereIA FROM belterex.EVTREPRO WHERE ((PaysBovin=@PaysBovin) AND (Bovin=@Bovin) AND (TypeEven='IA'));", _
                                                                           New SqlParameter("@PaysBovin", bovin.CodePays), _
                                                                           New SqlParameter("@Bovin", bovin.NumeroNational))

            ' Both Nothing and DBNull fall through to Nothing, which is DateOnly's default.
            ' Otherwise the time part of the value is dropped.
            If (res IsNot Nothing) AndAlso (res IsNot DBNull.Value) Then Return DateOnly.FromDateTime(CDate(res))

            Return Nothing
        End Function

        Private Shared Function GetDateDernierVelage(ByVal bovin As IdentifiantBovin) As DateOnly
            ArgumentNullException.ThrowIfNull(bovin, "bovin")

            ' The last calving is derived from the calves: it is the latest DtNaissance among
            ' animals whose COPAMI and NUMEIP equal this animal's identifier. A cow with two
            ' calves therefore gets the later birth date of the two.
            Dim res As Object = NewEdeDataWorker.NewInstance.ExecuteScalar(System.Data.CommandType.Text, "SELECT Max(DtNaissance) AS DtDernierVelage FROM belterex.BOVIDE WHERE ((COPAMI=@CpMere) AND (NUMEIP=@NumMere));", _
                                                                           New SqlParameter("@CpMere", bovin.CodePays), _
                                                                           New SqlParameter("@NumMere", bovin.NumeroNational))

            If (res IsNot Nothing) AndAlso (res IsNot DBNull.Value) Then Return DateOnly.FromDateTime(CDate(res))

            Return Nothing
        End Function

#End Region

    End Class

#Region " Collection "

    <Serializable()>
    <System.Obsolete("Utiliser la classe <BovinCollection> plutôt que <BovinSIGCollection>")>
    Public NotInheritable Class BovinSIGCollection
        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of BovinSIG)

#Region " Constructeurs "

        Private Sub New()
            MyBase.New()
        End Sub

        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Only way to create an empty collection, since the parameterless constructor is private.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As BovinSIGCollection
            Return New BovinSIGCollection
        End Function

        ''' <summary>
        ''' Builds an empty collection and fills it from an already computed query result through
        ''' InitializeCollection.
        ''' </summary>
        Public Shared Shadows Function NewInstance(ByVal queryResult As IEnumerable(Of BovinSIG)) As BovinSIGCollection
            Dim col As BovinSIGCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

#Region " DB : R�cup�ration des donn�es : Bovin "

        ''' <summary>
        ''' Overload without a progress handler; it passes Nothing as the handler to LoadBovin.
        ''' </summary>
        Public Shared Function Load(ByVal numCheptelPassage As String, ByVal dtInventaire As System.Nullable(Of DateOnly), ByVal ageMinMois As System.Nullable(Of Integer), ByVal sexe As Sexe, ByVal withRefGen As GallaTor.Objets.Core.TriState) As BovinSIGCollection
            Return LoadBovin(numCheptelPassage, dtInventaire, ageMinMois, sexe, withRefGen, Nothing)
        End Function

        Public Shared Function Load(ByVal numCheptelPassage As String, ByVal dtInventaire As System.Nullable(Of DateOnly), ByVal ageMinMois As System.Nullable(Of Integer), ByVal sexe As Sexe, ByVal withRefGen As GallaTor.Objets.Core.TriState, ByVal handler As System.EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As BovinSIGCollection
            Return LoadBovin(numCheptelPassage, dtInventaire, ageMinMois, sexe, withRefGen, handler)
        End Function

        ''' <summary>
        ''' Each filter travels to sp_getcol_BOVIDE_MulticritereEcb as a Test flag, which says
        ''' whether the caller set it, plus a value. Unset values are still sent with defaults, such
        ''' as 0 for the age or the default date.
        ''' </summary>
        Private Shared Function LoadBovin(ByVal numCheptelPassage As String, ByVal dtInventaire As System.Nullable(Of DateOnly), ByVal ageMinMois As System.Nullable(Of Integer), ByVal sexe As Sexe, ByVal withRefGen As GallaTor.Objets.Core.TriState, ByVal handler As System.EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As BovinSIGCollection
            Dim testCheptel As Boolean = Not String.IsNullOrEmpty(numCheptelPassage)
            Dim testDtRecherche As Boolean = dtInventaire.HasValue
            Dim testAgeMin As Boolean = ageMinMois.HasValue
            ' ageMinMois.Value is read when the parameters are built, so it must hold a value. It
            ' becomes 0 when no minimum age was given, with TestAgeMinMois left False.
            If Not ageMinMois.HasValue Then ageMinMois = 0
            ' Sexe.NonDefini turns the sex filter off. Otherwise the sex is sent as its integer
            ' value.
            Dim testSexe As Boolean = (sexe <> Sexe.NonDefini)
            ' TriState.UseDefault means no filter on the genetic reference; hasRefGen then stays
            ' False.
            Dim testHasRefGen As Boolean = (withRefGen <> GallaTor.Objets.Core.TriState.UseDefault)
            Dim hasRefGen As Boolean
            ' For example, TriState.True gives TestHasRefGen True and HasRefGen True, while
            ' TriState.False gives True and False.
            If withRefGen = GallaTor.Objets.Core.TriState.True Then hasRefGen = True
            If withRefGen = GallaTor.Objets.Core.TriState.False Then hasRefGen = False

            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            Dim col As BovinSIGCollection = NewInstance()
            ' The events are connected before the query so the handler can follow its progress,
            ' and they are disconnected once the table has been processed.
            GallaTor.Objets.Core.BaseDataEntityCollection(Of BovinSIG).ConnectDataProcessingEvents(col, worker, handler)

            Dim args() As SqlParameter = New SqlParameter() {New SqlParameter("@TestCheptel", testCheptel), _
                                                             New SqlParameter("@Cheptel", numCheptelPassage), _
                                                             New SqlParameter("@TestDtRecherche", testDtRecherche), _
                                                             New SqlParameter("@DtRecherche", dtInventaire.GetValueOrDefault()), _
                                                             New SqlParameter("@TestAgeMinMois", testAgeMin), _
                                                             New SqlParameter("@AgeMinMois", ageMinMois.Value), _
                                                             New SqlParameter("@TestSexe", testSexe), _
                                                             New SqlParameter("@Sexe", CInt(sexe)), _
                                                             New SqlParameter("@TestHasRefGen", testHasRefGen), _
                                                             New SqlParameter("@HasRefGen", hasRefGen)}
            Dim dTbl As System.Data.DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_BOVIDE_MulticritereEcb", args)

            ' A Nothing table makes the method return Nothing instead of an empty collection, so
            ' callers must check for it.
            If dTbl Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dTbl)
            End If

            GallaTor.Objets.Core.BaseDataEntityCollection(Of BovinSIG).DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function

#End Region

    End Class

#End Region

End Namespace
