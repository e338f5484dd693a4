' Builds one Belterex animal from a single stored-procedure row and adds data around it that other
' queries fetch on demand. The shared Load method runs ReadData, then a private constructor hands
' the row to FillEntityFromDataRow through the base class. Movements, lactations and milk
' observations stay unloaded until their properties are read, and the cached state is written and
' read by the two owned-data methods in one fixed order. The last insemination and last calving
' dates are never cached: each read runs its own stored procedure.
Imports System.Runtime.Serialization


Namespace Belterex

	''' <summary>
	''' Animal record filled from one row of belterex.sp_get_BOV. Movements, lactations and milk test
	''' results are loaded on first access, and they are carried through serialization.
	''' </summary>
	<Serializable()>
	Public NotInheritable Class Bovin
		Inherits BaseBovin
		Implements GallaTor.Objets.Core.ICopyable(Of Bovin)


		''' <summary>
		''' Set from the DernRefGen and DernDateRefGen columns in FillEntityFromDataRow and
		''' afterwards only exposed read-only and carried through serialization.
		''' </summary>
		Private _DerniereRefGen As String

		Private _DerniereDateRefGen As DateOnly


		''' <summary>
		''' Has no load flag, so Nothing means not loaded yet and the Mouvements getter queries
		''' again.
		''' </summary>
		Private _Mouvements As MvtCollection

		''' <summary>
		''' The flag is kept apart from the collection so that a loaded but empty result is not
		''' queried again.
		''' </summary>
		Private _Loaded_Lactations As Boolean
		Private _Lactations As LactationCollection

		Private _Loaded_ObservationsLaitieres As Boolean
		Private _ObservationsLaitieres As ObservationLaitiereCollection

#Region " Construction "
		''' <summary>
		''' Private, so instances come only from Load or from deserialization.
		''' </summary>
		Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
			MyBase.New(dRow, rowPosition)
		End Sub


		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub
#End Region

		<System.Security.SecurityCritical()>
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)
		End Sub

		''' <summary>
		''' The base data goes first, then each field in exactly the order
		''' InternalDeserializeOwnedData reads it back.
		''' </summary>
		Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
			ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

			MyBase.InternalSerializeOwnedData(writer, context)

			writer.WriteOptimized(_DerniereRefGen)
			writer.WriteOptimized(_DerniereDateRefGen)
			writer.WriteObject(_Mouvements)
			' The load flags are written too, so a deserialized animal reuses its collections
			' without querying the database again.
			writer.Write(_Loaded_Lactations)
			writer.WriteObject(_Lactations)
			writer.Write(_Loaded_ObservationsLaitieres)
			writer.WriteObject(_ObservationsLaitieres)
		End Sub

		Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
			ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

			MyBase.InternalDeserializeOwnedData(reader, context)

			' Reads must mirror the write order in InternalSerializeOwnedData, or every later
			' field is read at the wrong position.
			With reader
				_DerniereRefGen = .ReadOptimizedString
				_DerniereDateRefGen = .ReadOptimizedDateOnly
				_Mouvements = DirectCast(.ReadObject, MvtCollection)
				_Loaded_Lactations = .ReadBoolean
				_Lactations = DirectCast(.ReadObject, LactationCollection)
				_Loaded_ObservationsLaitieres = .ReadBoolean
				_ObservationsLaitieres = DirectCast(.ReadObject, ObservationLaitiereCollection)
			End With
		End Sub

		''' <summary>
		''' Returns CopyCore's result typed as Bovin, so the cast throws if CopyCore yields any
		''' other type.
		''' </summary>
		Public Shadows Function [Copy]() As Bovin Implements GallaTor.Objets.Core.ICopyable(Of Bovin).Copy
			Return DirectCast(Me.CopyCore, Bovin)
		End Function

		Public Overrides ReadOnly Property TypeEntiteMetier() As String
			Get
				Return "Bovin"
			End Get
		End Property

		Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
			ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

			' Column names must match what belterex.sp_get_BOV returns. The sex is upper-cased so
			' later comparisons see a single case.
			SetNumAnimal(dRow("CpBovin").ToString, dRow("NumBovin").ToString)
			SetSexe(dRow("Sexe").ToString.ToUpperInvariant)
			' A null Nom becomes an empty string; NumTravail and the racial types below follow the
			' same pattern.
			If Not dRow.IsNull("Nom") Then
				SetNom(dRow("Nom").ToString)
			Else
				SetNom(String.Empty)
			End If
			SetDateNaissance(GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DtNaissance"))
			' Each code and number pair is kept only if both columns are filled; if either is
			' null, both parts become empty strings.
			If Not dRow.IsNull("CpNaisseur") And Not dRow.IsNull("NumNaisseur") Then
				SetChepNaiss(dRow("CpNaisseur").ToString, dRow("NumNaisseur").ToString)
			Else
				SetChepNaiss(String.Empty, String.Empty)
			End If
			If Not dRow.IsNull("NumTravail") Then
				SetNumTravail(dRow("NumTravail").ToString)
			Else
				SetNumTravail(String.Empty)
			End If
			If Not dRow.IsNull("TypeRacial") Then
				Me.SetTypeRacialSujet(dRow("TypeRacial").ToString)
			Else
				Me.SetTypeRacialSujet(String.Empty)
			End If
			If Not dRow.IsNull("CpMere") And Not dRow.IsNull("NumMere") Then
				SetNumMere(dRow("CpMere").ToString, dRow("NumMere").ToString)
			Else
				SetNumMere(String.Empty, String.Empty)
			End If
			If Not dRow.IsNull("TypeRacialMere") Then
				Me.SetTypeRacialMere(dRow("TypeRacialMere").ToString)
			Else
				Me.SetTypeRacialMere(String.Empty)
			End If
			If Not dRow.IsNull("TypeRacialPere") Then
				Me.SetTypeRacialPere(dRow("TypeRacialPere").ToString)
			Else
				Me.SetTypeRacialPere(String.Empty)
			End If
			' A null first calving date gives the default DateOnly rather than a null value.
			If Not dRow.IsNull("DatePremVelage") Then
				SetDatePremierVelage(GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DatePremVelage"))
			Else
				SetDatePremierVelage(CType(Nothing, DateOnly))
			End If
			If Not dRow.IsNull("CpPere") And Not dRow.IsNull("NumPere") Then
				SetNumPere(dRow("CpPere").ToString, dRow("NumPere").ToString)
			Else
				SetNumPere(String.Empty, String.Empty)
			End If

			_DerniereRefGen = If(Not dRow.IsNull("DernRefGen"), dRow("DernRefGen").ToString, String.Empty)
			_DerniereDateRefGen = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DernDateRefGen")

			' Clearing both flags makes the next read of Lactations or ObservationsLaitieres query
			' the database again.
			_Loaded_Lactations = False
			_Loaded_ObservationsLaitieres = False
		End Sub

		Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
			Get
				' Re-reads this animal by its own Numero through the same stored procedure that
				' Load uses.
				Return ReadData(Me.Numero)
			End Get
		End Property

		Protected Overrides Function LoadGenealogie(ByVal bov As IdentifiantBovin) As BaseGenealogie
			Return Belterex.Genealogie.Load(Me.Numero)
		End Function

		Public ReadOnly Property DerniereReferenceGenetique() As String
			Get
				Return _DerniereRefGen
			End Get
		End Property

		Public ReadOnly Property DateDerniereReferenceGenetique() As DateOnly
			Get
				Return _DerniereDateRefGen
			End Get
		End Property

		Public Overrides ReadOnly Property DateDerniereIA() As DateOnly
			Get
				' Not cached: every read runs a query whose limit is today's date.
				Return LoadDateDerniereIA(Me.Numero, GallaTor.TimeDateHelpers.DateOnlyHelper.Now)
			End Get
		End Property

		Public Overrides ReadOnly Property DateDernierVelage() As DateOnly
			Get
				Return LoadDateDernierVelage(Me.Numero, GallaTor.TimeDateHelpers.DateOnlyHelper.Now)
			End Get
		End Property

		Public ReadOnly Property Mouvements() As MvtCollection
			Get
				' If LoadFromBovin returns Nothing, the field stays Nothing and the next read
				' queries again.
				If _Mouvements Is Nothing Then
					_Mouvements = MvtCollection.LoadFromBovin(Me)
				End If
				Return _Mouvements
			End Get
		End Property

		Public Shadows ReadOnly Property Genealogie() As Belterex.Genealogie
			Get
				' A Nothing value passes through the cast; a value of any other type throws
				' InvalidCastException.
				Return DirectCast(MyBase.Genealogie, Belterex.Genealogie)
			End Get
		End Property

		Public ReadOnly Property Lactations() As LactationCollection
			Get
				If Not _Loaded_Lactations Then
					_Lactations = LactationCollection.Load(Me)
					' A missing result is swapped for an empty collection, so once loaded this
					' property never returns Nothing.
					If _Lactations Is Nothing Then
						_Lactations = LactationCollection.NewInstance()
					End If
					_Loaded_Lactations = True
				End If
				Return _Lactations
			End Get
		End Property

		Public ReadOnly Property ObservationsLaitieres() As ObservationLaitiereCollection
			Get
				If Not _Loaded_ObservationsLaitieres Then
					_ObservationsLaitieres = ObservationLaitiereCollection.Load(Me)
					If _ObservationsLaitieres Is Nothing Then
						_ObservationsLaitieres = ObservationLaitiereCollection.NewInstance
					End If
					_Loaded_ObservationsLaitieres = True
				End If
				Return _ObservationsLaitieres
			End Get
		End Property

		Public ReadOnly Property MouvementCourant() As Mvt
			Get
				' The Mouvements getter can still return Nothing when LoadFromBovin found nothing.
				If Me.Mouvements Is Nothing Then
					Return Nothing
				Else
					' Sorts by entry date, newest first, and takes the first element: with one
					' movement entered in March and one in June of a later year, the June one is
					' returned, and an empty list gives Nothing.
					Return (From m In Me.Mouvements Order By m.DateEntree Descending).ElementAtOrDefault(0)
				End If
			End Get
		End Property

#Region " Requêtes "
		Private Shared Function ReadData(ByVal bovin As IdentifiantBovin) As DataRow
			ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

			' The upper bound 1 gives a two-element array, one slot for each part of the animal
			' identifier.
			Dim params(1) As Microsoft.Data.SqlClient.SqlParameter
			params(0) = New Microsoft.Data.SqlClient.SqlParameter("@CpBovin", bovin.CodePays)
			params(1) = New Microsoft.Data.SqlClient.SqlParameter("@NumBovin", bovin.NumeroNational)
			Return Lordaren.Data.NewEdeDataWorker.NewInstance.GetDataRow(System.Data.CommandType.StoredProcedure, "belterex.sp_get_BOV", params)
		End Function

		Public Shared Function Load(ByVal bovin As IdentifiantBovin) As Bovin
			ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

			Dim bovRow As DataRow = ReadData(bovin)
			' A missing row means the animal is unknown, which callers get as Nothing rather than
			' an exception.
			If bovRow Is Nothing Then Return Nothing
			' The single row is passed with position 1.
			Return New Bovin(bovRow, 1)
		End Function

		Public Shared Function LoadDateDerniereIA(ByVal bovin As IdentifiantBovin, ByVal dtLimite As DateOnly) As DateOnly
			ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

			Dim retour As Object
			' The event type "IA" limits the query to inseminations, and dtLimite is passed
			' through as the date limit.
			retour = Lordaren.Data.NewEdeDataWorker.NewInstance.ExecuteScalar(
			  CommandType.StoredProcedure, "belterex.sp_getval_EVTREPRO_DernierEvt",
			  New Microsoft.Data.SqlClient.SqlParameter("@PaysBovin", bovin.CodePays),
			  New Microsoft.Data.SqlClient.SqlParameter("@Bovin", bovin.NumeroNational),
			  New Microsoft.Data.SqlClient.SqlParameter("@TypeEven", "IA"),
			  New Microsoft.Data.SqlClient.SqlParameter("@DtLimite", dtLimite))
			' A null or DBNull result gives the default DateOnly (MinValue), so callers test
			' against that value rather than against null.
			If retour IsNot Nothing AndAlso retour IsNot DBNull.Value Then
				Return DateOnly.FromDateTime(CDate(retour))
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' The animal is passed as the mother parameters, and the result follows the same null
		''' handling as LoadDateDerniereIA.
		''' </summary>
		Public Shared Function LoadDateDernierVelage(ByVal bovin As IdentifiantBovin, ByVal dtLimite As DateOnly) As DateOnly
			ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

			Dim retour As Object
			retour = Lordaren.Data.NewEdeDataWorker.NewInstance.ExecuteScalar(
			  CommandType.StoredProcedure, "belterex.sp_getval_BOV_DernierVelage",
			  New Microsoft.Data.SqlClient.SqlParameter("@CpMere", bovin.CodePays),
			  New Microsoft.Data.SqlClient.SqlParameter("@NumMere", bovin.NumeroNational),
			  New Microsoft.Data.SqlClient.SqlParameter("@DtLimite", dtLimite))
			If retour IsNot Nothing AndAlso retour IsNot DBNull.Value Then
				Return DateOnly.FromDateTime(CDate(retour))
			Else
				Return Nothing
			End If
		End Function
#End Region

	End Class

End Namespace
