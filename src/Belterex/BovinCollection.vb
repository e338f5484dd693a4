' Builds collections of Belterex animals from two stored procedures: a multi-criteria search and a
' list of the calves of one herd over a year. Each public overload only passes on to a private
' routine, with or without a progress handler. Both routines follow the same sequence: create a
' data worker and an empty collection, connect the processing events, read a table, fill the
' collection or give Nothing, then disconnect the events before returning.
Imports GallaTor.Data, GallaTor.Objets.Core, GallaTor.Objets.References
Imports System.Runtime.Serialization

Namespace Belterex

	<Serializable()>
	Public NotInheritable Class BovinCollection
		Inherits BaseDataEntityCollection(Of Bovin)


#Region " Construction "
		Private Sub New()
			MyBase.New()
		End Sub

		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		<System.Security.SecurityCritical()>
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)
		End Sub

		Public Shared Shadows Function NewInstance() As BovinCollection
			Return New BovinCollection
		End Function

		''' <summary>
		''' Wraps an existing set of animals, such as a LINQ query result, in a new collection
		''' through InitializeCollection.
		''' </summary>
		Public Shared Shadows Function NewInstance(ByVal queryResult As IEnumerable(Of Bovin)) As BovinCollection
			Dim retour As BovinCollection
			retour = NewInstance()
			retour.InitializeCollection(queryResult)
			Return retour
		End Function
#End Region

		''' <summary>
		''' Null or empty values, UseDefault and NonDefini switch the matching filter off.
		''' </summary>
		Public Shared Function Load(numCheptelPassage As String, dtInventaire As DateOnly?, ageMinMois As Integer?, sexe As Sexe,
																withRefGen As TriState) As BovinCollection
			Return LoadBovin(numCheptelPassage, dtInventaire, ageMinMois, sexe, withRefGen, Nothing)
		End Function

		Public Shared Function Load(numCheptelPassage As String, dtInventaire As DateOnly?, ageMinMois As Integer?, sexe As Sexe,
																withRefGen As TriState, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BovinCollection
			Return LoadBovin(numCheptelPassage, dtInventaire, ageMinMois, sexe, withRefGen, handler)
		End Function

		Public Shared Function LoadVeauxCBP(chept As IdentifiantCheptel, an As Annee) As BovinCollection
			Return InternalLoadVeauxCBP(chept, an, Nothing)
		End Function

		Public Shared Function LoadVeauxCBP(chept As IdentifiantCheptel, an As Annee,
																				ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BovinCollection
			Return InternalLoadVeauxCBP(chept, an, handler)
		End Function

#Region " Requêtes "
		Private Shared Function LoadBovin(numCheptelPassage As String, dtInventaire As DateOnly?, ageMinMois As Integer?, sexe As Sexe,
																withRefGen As TriState, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BovinCollection
			' Each filter travels as a Test flag plus a value, so a disabled filter still sends a
			' value: the default date, age 0 or sex "X".
			Dim testCheptel As Boolean = Not String.IsNullOrEmpty(numCheptelPassage)
			Dim testDtRecherche As Boolean = dtInventaire.HasValue
			Dim testAgeMinMois As Boolean = ageMinMois.HasValue
			' Setting a missing age to 0 lets ageMinMois.Value below be read without throwing.
			If Not ageMinMois.HasValue Then
				ageMinMois = 0
			End If
			Dim testSexe As Boolean = (sexe <> Sexe.NonDefini)
			Dim testHasRefGen As Boolean
			Dim hasRefGen As Boolean
			' UseDefault disables the filter and leaves hasRefGen False; True sends TestHasRefGen
			' and HasRefGen both true, while False sends the test true and the value false.
			testHasRefGen = (withRefGen <> TriState.UseDefault)
			If withRefGen = TriState.True Then hasRefGen = True
			If withRefGen = TriState.False Then hasRefGen = False

			Dim c_sexe As String
			' Femelle gives "F" and Male gives "M"; NonDefini and every other value give "X".
			Select Case sexe
				Case Sexe.Femelle
					c_sexe = "F"
				Case Sexe.Male
					c_sexe = "M"
				Case Sexe.NonDefini
					c_sexe = "X"
				Case Else
					c_sexe = "X"
			End Select

			' On prépare le travail
			Dim thisDataWorker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
			Dim newCol As BovinCollection = NewInstance()
			' On connecte les événements
			ConnectDataProcessingEvents(newCol, thisDataWorker, handler)
			' On exécute l'opération de lecture en base de données
			Dim table As DataTable
			table = (thisDataWorker.GetDataTable(handler, CommandType.StoredProcedure,
																					 "belterex.sp_getcol_BOV_MulticritereEcb",
																					 New Microsoft.Data.SqlClient.SqlParameter("@TestCheptel", testCheptel),
																					 New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numCheptelPassage),
																					 New Microsoft.Data.SqlClient.SqlParameter("@TestDtRecherche", testDtRecherche),
																					 New Microsoft.Data.SqlClient.SqlParameter("@DtRecherche", dtInventaire.GetValueOrDefault()),
																					 New Microsoft.Data.SqlClient.SqlParameter("@TestAgeMinMois", testAgeMinMois),
																					 New Microsoft.Data.SqlClient.SqlParameter("@AgeMinMois", ageMinMois.Value),
																					 New Microsoft.Data.SqlClient.SqlParameter("@TestSexe", testSexe),
																					 New Microsoft.Data.SqlClient.SqlParameter("@Sexe", c_sexe),
																					 New Microsoft.Data.SqlClient.SqlParameter("@TestHasRefGen", testHasRefGen),
																					 New Microsoft.Data.SqlClient.SqlParameter("@HasRefGen", hasRefGen)))
			' Nothing is returned when no table came back, which differs from an empty collection
			' for a table with no rows.
			If table Is Nothing Then
				newCol = Nothing
			Else
				newCol.Fill(True, table)
			End If
			' On déconnecte les événements
			DisconnectDataProcessingEvents(newCol, thisDataWorker, handler)
			' On retourne le résultat
			Return newCol
		End Function

		Private Shared Function InternalLoadVeauxCBP(chept As IdentifiantCheptel, an As Annee, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As BovinCollection
			ArgumentNullException.ThrowIfNull(chept, NameOf(chept))
			' Both arguments are checked before any event is connected, so a null argument throws
			' without touching the worker.
			ArgumentNullException.ThrowIfNull(an, NameOf(an))

			' On prépare le travail
			Dim dataWorker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewEdeDataWorker.NewInstance
			Dim col As BovinCollection = NewInstance()
			' On connecte les événements
			ConnectDataProcessingEvents(col, dataWorker, handler)
			' On exécute l'opération de lecture en base de données
			Dim table As DataTable
			' DateOnly.FromDateTime drops the time part, so the year's first and last days are
			' sent as plain dates.
			table = dataWorker.GetDataTable(handler, System.Data.CommandType.StoredProcedure,
																			"belterex.sp_getcol_BOV_VeauxSoumisCPB",
																			New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", chept.Numero),
																			New Microsoft.Data.SqlClient.SqlParameter("@DtDeb", DateOnly.FromDateTime(an.PremierJour)),
																			New Microsoft.Data.SqlClient.SqlParameter("@DtFin", DateOnly.FromDateTime(an.DernierJour)))
			' Same outcome as in LoadBovin: no table gives Nothing, and a table with no rows gives
			' an empty collection.
			If table Is Nothing Then
				col = Nothing
			Else
				col.Fill(True, table)
			End If
			' On déconnecte les événements
			DisconnectDataProcessingEvents(col, dataWorker, handler)
			' On retourne le résultat
			Return col
		End Function
#End Region

	End Class

End Namespace
