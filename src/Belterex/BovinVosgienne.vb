Imports GallaTor.TimeDateHelpers
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>
    ''' Record of one animal of the regional breed, read from the RVG tables. It carries movements
    ''' and lactations, but no milk observations or genetic reference.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class BovinVosgienne
        Inherits BaseBovin
        Implements GallaTor.Objets.Core.ICopyable(Of BovinVosgienne)

#Region " Constructeurs "

        ''' <summary>
        ''' Used only by Load, which passes the single stored-procedure row with rowPosition 1; the
        ''' base constructor receives the row and its position.
        ''' </summary>
        Private Sub New(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Runtime deserialization constructor; it reads nothing itself, so all restored state
        ''' comes from the base class and from InternalDeserializeOwnedData.
        ''' </summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Adds nothing beyond the base serialization data. The movement and lactation fields
        ''' travel only through InternalSerializeOwnedData below.
        ''' </summary>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " S�rialisation "

        ''' <summary>
        ''' The write order must match InternalDeserializeOwnedData: base data, movements, loaded
        ''' flag, lactations.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ' Fails at once on a missing writer rather than after the base data has been partly
            ' written.
            ArgumentNullException.ThrowIfNull(writer, "writer")

            MyBase.InternalSerializeOwnedData(writer, context)

            ' If movements were never read, the field is Nothing here. If it comes back as
            ' Nothing, the Mouvements getter still works, because it tests for Nothing and queries
            ' again.
            writer.WriteObject(_Mouvements)

            ' The flag goes before the collection so a reader restores both in step. A True flag
            ' always travels with a non-Nothing collection, because the Lactations getter sets the
            ' flag only after replacing Nothing with an empty instance.
            writer.Write(_Loaded_Lactations)
            writer.WriteObject(_Lactations)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader, "reader")

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                ' These CType casts throw InvalidCastException if the stream holds another type at
                ' this position, so the read order must stay aligned with the write order.
                _Mouvements = CType(.ReadObject(), MvtVosgienneCollection)
                _Loaded_Lactations = .ReadBoolean()
                _Lactations = CType(.ReadObject(), LactationVosgienneCollection)
            End With
        End Sub

#End Region

#Region " ICopyable "

        Public Shadows Function Copy() As BovinVosgienne Implements GallaTor.Objets.Core.ICopyable(Of BovinVosgienne).Copy
            ' CopyCore comes from the base class; Shadows lets callers holding this type get a
            ' typed copy without casting.
            Return CType(CopyCore(), BovinVosgienne)
        End Function

#End Region

#Region " Impl�mentation de <DataEntity> "

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Bovin (Race vosgienne)"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, "dRow")

            ' The animal's number is built from its country code and national number, the same
            ' pair that ReadData and LoadDateDernierVelage use as their key.
            SetNumAnimal(dRow("COPAIP").ToString, dRow("NUNATI").ToString)
            ' The sex code is upper-cased invariantly, so a lower-case value in this table reads
            ' the same as an upper-case one.
            SetSexe(dRow("SEXBOV").ToString.ToUpperInvariant)

            If Not dRow.IsNull("NOBOVI") Then
                SetNom(dRow("NOBOVI").ToString)
            Else
                SetNom(String.Empty)
            End If

            SetDateNaissance(DateOnlyHelper.FromDB(dRow, "DANAIS"))

            ' A birth herd is kept only when both its country code and its number are present; if
            ' either column is null, both parts are set to empty strings.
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

            ' Same rule for the dam: a null in COPAMI or NUMEIP clears both parts, so a half-known
            ' identifier is never stored.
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

            ' Same both-or-neither rule for the sire's country code and number.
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

            ' This procedure names the first-calving column DtPremVelage. BovinSIG reads the same
            ' value from DatePremVelage.
            If Not dRow.IsNull("DtPremVelage") Then
                SetDatePremierVelage(DateOnlyHelper.FromDB(dRow, "DtPremVelage"))
            Else
                SetDatePremierVelage(Nothing)
            End If

            ' Clearing the flag makes the next Lactations access query again.
            _Loaded_Lactations = False
        End Sub

        ''' <summary>
        ''' Re-runs the same stored procedure keyed by this animal's Numero. The row can be Nothing
        ''' when the animal is no longer found, as Load's check shows.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
            Get
                Return ReadData(Me.Numero)
            End Get
        End Property

        ''' <summary>
        ''' The genealogy is loaded by this animal's own Numero, and this is the value the typed
        ''' Genealogie property casts back to GenealogieVosgienne.
        ''' </summary>
        Protected Overrides Function LoadGenealogie(bov As IdentifiantBovin) As BaseGenealogie
            Return GenealogieVosgienne.Load(Me.Numero)
        End Function

#End Region

#Region " IBovin "

        ''' <summary>
        ''' Not cached: each read runs a query.
        ''' </summary>
        Public Overrides ReadOnly Property DateDernierVelage() As DateOnly
            Get
                ' Goes through the shared loader, so an animal with no calving rows reads as the
                ' default DateOnly on every access.
                Return LoadDateDernierVelage(MyBase.Numero)
            End Get
        End Property

        ''' <summary>
        ''' Always the default DateOnly, because no insemination data is read for this breed.
        ''' </summary>
        Public Overrides ReadOnly Property DateDerniereIA() As DateOnly
            Get
                Return Nothing
            End Get
        End Property

#End Region

#Region " Mouvements "

        Private _Mouvements As MvtVosgienneCollection

        Public ReadOnly Property Mouvements() As MvtVosgienneCollection
            Get
                ' The result is cached once loaded. If LoadFromBovin returns Nothing, the field
                ' stays Nothing and every later access queries again.
                If _Mouvements Is Nothing Then
                    _Mouvements = MvtVosgienneCollection.LoadFromBovin(Me)
                End If
                Return _Mouvements
            End Get
        End Property

#End Region

#Region " G�n�alogie "

        Public Shadows ReadOnly Property Genealogie() As GenealogieVosgienne
            Get
                ' The cast succeeds when the base value was produced by LoadGenealogie above,
                ' which always builds a GenealogieVosgienne.
                Return CType(MyBase.Genealogie, GenealogieVosgienne)
            End Get
        End Property

#End Region

#Region " Lactations "

        Private _Loaded_Lactations As Boolean

        Private _Lactations As LactationVosgienneCollection

        ''' <summary>
        ''' The flag also caches an empty result. A Nothing from Load becomes an empty collection.
        ''' </summary>
        Public ReadOnly Property Lactations() As LactationVosgienneCollection
            Get
                ' The flag, not a Nothing test, guards the load. This lets an empty result stay
                ' cached, and FillEntityFromDataRow forces a reload by clearing it.
                If Not _Loaded_Lactations Then
                    _Lactations = LactationVosgienneCollection.Load(Me)
                    If _Lactations Is Nothing Then _Lactations = LactationVosgienneCollection.NewInstance
                    _Loaded_Lactations = True
                End If
                Return _Lactations
            End Get
        End Property

#End Region

#Region " Mouvement courant "

        ''' <summary>
        ''' Latest DateEntree first. With no movements, indexing the query returns Nothing.
        ''' </summary>
        Public ReadOnly Property MouvementCourant() As MvtVosgienne
            Get
                ' Mouvements loads on demand, so this check is true only when LoadFromBovin
                ' returned Nothing.
                If Me.Mouvements Is Nothing Then
                    Return Nothing
                End If
                ' Sorting is stable, so among movements sharing the latest DateEntree, the one
                ' first in collection order is returned. For example, with two movements entered
                ' in different years, the later one wins.
                Return (From m As MvtVosgienne In Me.Mouvements
                       Order By m.DateEntree Descending)(0)
            End Get
        End Property

#End Region

#Region " DB : R�cup�ration des donn�es "

        Private Shared Function ReadData(ByVal bovin As IdentifiantBovin) As System.Data.DataRow
            ArgumentNullException.ThrowIfNull(bovin, "bovin")

            ' A fresh worker is created for each read, so no connection state is shared between
            ' calls.
            With NewEdeDataWorker.NewInstance
                Dim args() As SqlParameter = New SqlParameter() {New SqlParameter("@CpBovin", bovin.CodePays), _
                                                                 New SqlParameter("@NumBovin", bovin.NumeroNational)}
                ' The procedure is expected to return at most one row; GetDataRow hands back that
                ' row for FillEntityFromDataRow to read by column name.
                Return .GetDataRow(System.Data.CommandType.StoredProcedure, "belterex.sp_get_RVG_BOVIDE", args)
            End With
        End Function

        Public Shared Function Load(ByVal bovin As IdentifiantBovin) As BovinVosgienne
            ArgumentNullException.ThrowIfNull(bovin, "bovin")

            Dim dRow As System.Data.DataRow = ReadData(bovin)

            ' A missing animal yields Nothing rather than an exception, so callers must test the
            ' result.
            If dRow IsNot Nothing Then Return New BovinVosgienne(dRow, 1)
            Return Nothing
        End Function

        ''' <summary>
        ''' Public and keyed only by identifier, so it can be called without loading the animal.
        ''' With no DAFIGE row for this animal, it returns the default DateOnly.
        ''' </summary>
        Public Shared Function LoadDateDernierVelage(ByVal bovin As IdentifiantBovin) As DateOnly
            ArgumentNullException.ThrowIfNull(bovin, "bovin")

            ' Despite the parameter names, the key is this animal's own country code and national
            ' number.
            Dim res As Object = NewEdeDataWorker.NewInstance.ExecuteScalar(System.Data.CommandType.Text, "SELECT Max(DAFIGE) AS DtDernierVelage FROM belterex.RVG_BOFIGE WHERE ((COPAIP=@CpMere) AND (NUNATI=@NumMere));", _
                                                                           New SqlParameter("@CpMere", bovin.CodePays), _
                                                                           New SqlParameter("@NumMere", bovin.NumeroNational))

            ' Max over no matching rows returns one NULL, which arrives as DBNull.Value; the
            ' Nothing test covers a call that returns no result at all. For an animal with three
            ' calving rows, the greatest DAFIGE is converted through CDate and its time part is
            ' dropped by DateOnly.FromDateTime.
            If (res IsNot Nothing) AndAlso (res IsNot DBNull.Value) Then Return DateOnly.FromDateTime(CDate(res))

            Return Nothing
        End Function

#End Region

    End Class

#Region " Collection "

    ''' <summary>
    ''' Has no load method of its own; instances come from NewInstance, optionally filled from a
    ''' query result.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class BovinVosgienneCollection
        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of BovinVosgienne)

#Region " Constructeurs "

        ''' <summary>
        ''' Private, so instances come only from the NewInstance factories.
        ''' </summary>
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
        ''' Shadows hides the base factory so callers receive the typed collection.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As BovinVosgienneCollection
            Return New BovinVosgienneCollection
        End Function

        Public Shared Shadows Function NewInstance(ByVal queryResult As IEnumerable(Of BovinVosgienne)) As BovinVosgienneCollection
            Dim col As BovinVosgienneCollection = NewInstance()
            ' The collection is created empty first, then filled from the query result by the base
            ' class's InitializeCollection.
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

    End Class

#End Region

End Namespace
