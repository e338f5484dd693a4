' Loads collections of MvtVosgienne entities from the database, either for one animal or for one
' herd, and the herd variant can be narrowed by a search date. Every public LoadFromBovin and
' LoadFromCheptel overload rejects a null argument, reduces an entity to its identifier where
' needed, and delegates to one of three private loaders. Each loader creates a data worker and an
' empty collection, then connects the optional progress handler. It runs a stored procedure with
' the identifier's country code and number, fills the collection from the returned table and
' disconnects the handler. A null table yields Nothing instead of an empty collection, so callers
' must test the result.
Imports System.Runtime.Serialization

Imports GallaTor.Data
Imports GallaTor.Objets.Core

Imports Lordaren.Core.Data
Imports Lordaren.Data

Namespace Belterex
	''' <summary>
	''' Serializable, with both the serialization constructor and GetObjectData deferring to
	''' BaseDataEntityCollection, which holds the item list.
	''' </summary>
	<Serializable()> _
	Public NotInheritable Class MvtVosgienneCollection : Inherits BaseDataEntityCollection(Of MvtVosgienne)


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
		''' <summary>
		''' Callers outside the class get an empty collection only through this method, because the
		''' parameterless constructor is private.
		''' </summary>
		Public Shared Function NewInstance() As MvtVosgienneCollection
			Return New MvtVosgienneCollection()
		End Function 'NewInstance

		''' <summary>
		''' Wraps an existing sequence, such as a LINQ query result over MvtVosgienne, in a new
		''' collection through the base InitializeCollection, and does not touch the database.
		''' </summary>
		Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of MvtVosgienne)) As MvtVosgienneCollection
			Dim list As MvtVosgienneCollection = NewInstance()
			list.InitializeCollection(queryResult)
			Return list
		End Function 'NewInstance

		''' <summary>
		''' The overloads that take an entity read only its Numero or NumeroCheptel and load by that
		''' identifier, so the entity form and the identifier form of a call return the same rows.
		''' </summary>
		Public Shared Function LoadFromBovin(ByVal bov As BovinVosgienne) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoadFromBovin(bov.Numero, Nothing)
		End Function 'LoadFromBovin

		''' <summary>
		''' The handler is passed both to the event connection and to GetDataTable; Nothing is
		''' accepted, and it is what the handler-less overloads pass.
		''' </summary>
		Public Shared Function LoadFromBovin(ByVal bov As BovinVosgienne, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return InternalLoadFromBovin(bov.Numero, handler)
		End Function 'LoadFromBovin

		Public Shared Function LoadFromBovin(ByVal bovin As IdentifiantBovin) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(bovin, "bovin")
			Return InternalLoadFromBovin(bovin, Nothing)
		End Function 'LoadFromBovin

		Public Shared Function LoadFromBovin(ByVal bovin As IdentifiantBovin, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(bovin, "bovin")
			Return InternalLoadFromBovin(bovin, handler)
		End Function 'LoadFromBovin

		Public Shared Function LoadFromCheptel(ByVal chept As Cheptel) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(chept, "chept")
			Return InternalLoadFromCheptel(chept.NumeroCheptel, Nothing)
		End Function 'LoadFromCheptel

		Public Shared Function LoadFromCheptel(ByVal chept As Cheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(chept, "chept")
			Return InternalLoadFromCheptel(chept.NumeroCheptel, handler)
		End Function 'LoadFromCheptel

		Public Shared Function LoadFromCheptel(ByVal numeroCheptel As IdentifiantCheptel) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(numeroCheptel, "numeroCheptel")
			Return InternalLoadFromCheptel(numeroCheptel, Nothing)
		End Function 'LoadFromCheptel

		Public Shared Function LoadFromCheptel(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(numeroCheptel, "numeroCheptel")
			Return InternalLoadFromCheptel(numeroCheptel, handler)
		End Function 'LoadFromCheptel

		Public Shared Function LoadFromCheptel(ByVal chept As Cheptel, ByVal dtRecherche As DateOnly) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(chept, "chept")
			Return InternalLoadFromCheptel(chept.NumeroCheptel, dtRecherche, Nothing)
		End Function 'LoadFromCheptel

		Public Shared Function LoadFromCheptel(ByVal chept As Cheptel, ByVal dtRecherche As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(chept, "chept")
			Return InternalLoadFromCheptel(chept.NumeroCheptel, dtRecherche, handler)
		End Function 'LoadFromCheptel

		Public Shared Function LoadFromCheptel(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtRecherche As DateOnly) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(numeroCheptel, "numeroCheptel")
			Return InternalLoadFromCheptel(numeroCheptel, dtRecherche, Nothing)
		End Function 'LoadFromCheptel

		Public Shared Function LoadFromCheptel(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtRecherche As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			ArgumentNullException.ThrowIfNull(numeroCheptel, "numeroCheptel")
			Return InternalLoadFromCheptel(numeroCheptel, dtRecherche, handler)
		End Function 'LoadFromCheptel

		''' <summary>
		''' Shared body of the per-animal loads; the herd loaders below follow the same sequence
		''' with different procedure names and parameters.
		''' </summary>
		Private Shared Function InternalLoadFromBovin(ByVal bovin As IdentifiantBovin, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
			Dim list As MvtVosgienneCollection = NewInstance()
			' The handler is connected before the query and disconnected after the fill, so this
			' pair brackets both the data fetch and the filling of the collection.
			ConnectDataProcessingEvents(list, worker, handler)
			' The animal key goes out as two parameters: @CpBovin from CodePays and @Bovin from
			' NumeroNational.
			Dim table As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_RVG_IPGMOU_bovin", New Microsoft.Data.SqlClient.SqlParameter("@CpBovin", bovin.CodePays), New Microsoft.Data.SqlClient.SqlParameter("@Bovin", bovin.NumeroNational))
			' A missing table makes the method return Nothing, while an empty table still gives an
			' empty, non-null collection.
			If (table Is Nothing) Then
				list = Nothing
			Else
				list.Fill(True, table)
			End If
			DisconnectDataProcessingEvents(list, worker, handler)
			Return list
		End Function 'InternalLoadFromBovin

		Private Shared Function InternalLoadFromCheptel(ByVal numeroCheptel As IdentifiantCheptel, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
			Dim list As MvtVosgienneCollection = NewInstance()
			ConnectDataProcessingEvents(list, worker, handler)
			' The herd key goes out as @CpCheptel and @Cheptel, taken from the
			' IdentifiantCheptel's CodePays and Numero.
			Dim table As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_RVG_IPGMOU_cheptel", New Microsoft.Data.SqlClient.SqlParameter("@CpCheptel", numeroCheptel.CodePays), New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero))
			If (table Is Nothing) Then
				list = Nothing
			Else
				list.Fill(True, table)
			End If
			DisconnectDataProcessingEvents(list, worker, handler)
			Return list
		End Function 'InternalLoadFromCheptel

		''' <summary>
		''' The DateOnly parameter is what separates this overload from the undated herd loader
		''' above during overload resolution.
		''' </summary>
		Private Shared Function InternalLoadFromCheptel(ByVal numeroCheptel As IdentifiantCheptel, ByVal dtRecherche As DateOnly, ByVal handler As EventHandler(Of DataProcessingEventArgs)) As MvtVosgienneCollection
			Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
			Dim list As MvtVosgienneCollection = NewInstance()
			ConnectDataProcessingEvents(list, worker, handler)
			' Sends the same herd parameters as the undated loader plus @DtRecherche, and calls a
			' separate procedure.
			Dim table As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_RVG_IPGMOU_dtrech", New Microsoft.Data.SqlClient.SqlParameter("@CpCheptel", numeroCheptel.CodePays), New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero), New Microsoft.Data.SqlClient.SqlParameter("@DtRecherche", dtRecherche))
			If (table Is Nothing) Then
				list = Nothing
			Else
				list.Fill(True, table)
			End If
			DisconnectDataProcessingEvents(list, worker, handler)
			Return list
		End Function 'InternalLoadFromCheptel
#End Region

	End Class 'MvtVosgienneCollection
End Namespace
