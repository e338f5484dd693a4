' Loads collections of ObservationLaitiere for one animal, either all its observations or only
' those of one lactation. Public Load overloads accept an IdentifiantBovin, a BaseBovin or a
' Lactation. Each checks for null, reduces its argument to an animal identifier and an optional
' lactation number, and delegates to one of two private loaders. Each loader runs a stored
' procedure through a new data worker between connecting and disconnecting the optional progress
' handler. It then fills a new collection from the table, or returns Nothing when no table comes
' back.
Imports System.Runtime.Serialization

Imports GallaTor.Data
Imports GallaTor.Objets.Core

Imports Lordaren.Core.Data
Imports Lordaren.Data

Namespace Belterex
	''' <summary>
	''' BaseDataEntityCollection handles serialization and item storage, so this class only adds
	''' factory and load methods.
	''' </summary>
	<Serializable()> _
	Public NotInheritable Class ObservationLaitiereCollection : Inherits BaseDataEntityCollection(Of ObservationLaitiere)


#Region "Constructeurs"
		Private Sub New()
			'Empêche l'instanciation directe de la collection
		End Sub 'New

		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.new(info, context)
			'The collection does not have fields. It has a internal list. 
			'The creation of that list is hidden by the inherited constructor.
			'A comment is added here to avoid the missing constructor warning.
		End Sub 'New
#End Region

#Region "M�thodes Impl�ment�es"
		<System.Security.SecurityCritical()> _
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)
			'The collection does not have an internal list of its own. 
			'It inherits this internal list from its base class.
			'A comment is added here to avoid the interface not implemented warning.
		End Sub 'GetObjectData
#End Region

#Region "M�thodes Publiques Partag�es"
		Public Shared Function NewInstance() As ObservationLaitiereCollection
			Return New ObservationLaitiereCollection()
		End Function 'NewInstance

		''' <summary>
		''' Wraps an in-memory sequence of observations through InitializeCollection without
		''' querying the database.
		''' </summary>
		Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of ObservationLaitiere)) As ObservationLaitiereCollection
			Dim list As ObservationLaitiereCollection = NewInstance()
			list.InitializeCollection(queryResult)
			Return list
		End Function 'NewInstance

		Public Shared Function Load(ByVal bov As IdentifiantBovin) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoad(bov, Nothing)
		End Function 'Load

		Public Shared Function Load(ByVal bov As IdentifiantBovin, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoad(bov, handler)
		End Function 'Load

		''' <summary>
		''' The BaseBovin overloads pass its Numero, so they load the same rows as the
		''' IdentifiantBovin overloads.
		''' </summary>
		Public Shared Function Load(ByVal bov As BaseBovin) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoad(bov.Numero, Nothing)
		End Function 'Load

		Public Shared Function Load(ByVal bov As BaseBovin, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoad(bov.Numero, handler)
		End Function 'Load

		''' <summary>
		''' The lactation number comes from the Lactation object and is widened to the Int16
		''' parameter of the private loader.
		''' </summary>
		Public Shared Function Load(ByVal lact As Lactation) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(lact, "lact")
			Return InternalLoad(lact.NumeroAnimal, lact.NumLactation, Nothing)
		End Function 'Load

		Public Shared Function Load(ByVal lact As Lactation, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(lact, "lact")
			Return InternalLoad(lact.NumeroAnimal, lact.NumLactation, handler)
		End Function 'Load

		Public Shared Function Load(ByVal bov As IdentifiantBovin, ByVal numLact As Int16) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoad(bov, numLact, Nothing)
		End Function 'Load

		Public Shared Function Load(ByVal bov As IdentifiantBovin, ByVal numLact As Int16, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoad(bov, numLact, handler)
		End Function 'Load

		Private Shared Function InternalLoad(ByVal bov As IdentifiantBovin, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ObservationLaitiereCollection
			' The null check is repeated here, so every caller of this loader gets an
			' ArgumentNullException for a null bov.
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
			Dim list As ObservationLaitiereCollection = NewInstance()
			ConnectDataProcessingEvents(list, worker, handler)
			' Only NumeroNational is sent, as @Bovin, so the identifier's country code plays no
			' part in the query, unlike the movement loaders that also send a country code.
			Dim table As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_OBSV_bovin", New Microsoft.Data.SqlClient.SqlParameter("@Bovin", bov.NumeroNational))
			' No table yields Nothing, while an empty table yields an empty collection.
			If (table Is Nothing) Then
				list = Nothing
			Else
				list.Fill(True, table)
			End If
			DisconnectDataProcessingEvents(list, worker, handler)
			Return list
		End Function 'InternalLoad

		Private Shared Function InternalLoad(ByVal bov As IdentifiantBovin, ByVal numLact As Int16, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As ObservationLaitiereCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
			Dim list As ObservationLaitiereCollection = NewInstance()
			ConnectDataProcessingEvents(list, worker, handler)
			Dim table As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_CL_OBSV_lactation", New Microsoft.Data.SqlClient.SqlParameter("@Bovin", bov.NumeroNational), New Microsoft.Data.SqlClient.SqlParameter("@NuLact", numLact))
			If (table Is Nothing) Then
				list = Nothing
			Else
				list.Fill(True, table)
			End If
			DisconnectDataProcessingEvents(list, worker, handler)
			Return list
		End Function 'InternalLoad
#End Region

	End Class 'ObservationLaitiereCollection
End Namespace
