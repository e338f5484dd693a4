' Represents one milk recording observation of an animal, loaded from stored procedures. It holds
' the control date, the lactation and control numbers, the herd, the analysis date and the values
' exposed as Lait, TauxButireux, TauxProteique, TauxAzote, Cellule and Uree. Instances come either
' from a DataRow or from deserialization, both through private constructors; for a row,
' FillEntityFromDataRow copies the columns into private fields and turns nulls in optional columns
' into 0 or an empty string. The shared Load overloads find the row either by animal number,
' lactation and control number, or by animal number, lactation and control date, and return
' Nothing when no row comes back. Binary serialization writes and reads the fields in one fixed
' order, and ReloadDataRow fetches the row again by animal, lactation and control number.
Imports System.Data
Imports System.Runtime.Serialization

Imports GallaTor.Data
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers

Imports Lordaren.Core.Data
Imports Lordaren.Data

Namespace Belterex
	<Serializable()> _
	Public NotInheritable Class ObservationLaitiere : Inherits DataEntity : Implements ICopyable(Of ObservationLaitiere)
		''' <summary>
		''' Fields hold raw column values; the race and the herd are stored as codes and resolved
		''' only when the Race and Cheptel properties are read.
		''' </summary>
		Private _DtControle As DateOnly
		Private _NumBovin As String
		Private _CauseAbsTaux As String
		Private _CodeEtat As String
		Private _NumLact As Byte
		Private _Lait As Int16
		Private _TB As Int16
		Private _TP As Int16
		Private _TA As Int16
		Private _Cellule As Int16
		Private _Uree As Int16
		Private _DtAnalyse As DateOnly
		Private _NumUL As String
		Private _Race As String
		Private _NuCont As Byte

		''' <summary>
		''' Built from the Cheptel column with a fixed "FR" country code; see FillEntityFromDataRow.
		''' </summary>
		Private _NumeroCheptel As IdentifiantCheptel
		Private _Departement As String

#Region "Constructeurs"
		''' <summary>
		''' rowPosition is forwarded to the base constructor, and both Load paths pass 1.
		''' </summary>
		Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
			MyBase.new(dRow, rowPosition)
		End Sub 'New

		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.new(info, context)
		End Sub 'New
#End Region

#Region "M�thodes Impl�ment�es"
		<System.Security.SecurityCritical()> _
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)
		End Sub 'GetObjectData

		''' <summary>
		''' The write order here is the format: InternalDeserializeOwnedData must read the same
		''' fields in the same order with matching types. A new field must therefore be added at the
		''' same position in both methods, after the base class data, which goes first in each.
		''' </summary>
		Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
			ArgumentNullException.ThrowIfNull(writer, "writer")
			MyBase.InternalSerializeOwnedData(writer, context)
			writer.WriteOptimized(_DtControle)
			writer.WriteOptimized(_NumBovin)
			writer.WriteOptimized(_CauseAbsTaux)
			writer.WriteOptimized(_CodeEtat)
			' Byte fields use plain Write and are read back with ReadByte, while strings, Int16
			' and DateOnly values use the optimized forms on both sides.
			writer.Write(_NumLact)
			writer.WriteOptimized(_Lait)
			writer.WriteOptimized(_TB)
			writer.WriteOptimized(_TP)
			writer.WriteOptimized(_TA)
			writer.WriteOptimized(_Cellule)
			writer.WriteOptimized(_Uree)
			writer.WriteOptimized(_DtAnalyse)
			writer.WriteOptimized(_NumUL)
			writer.WriteOptimized(_Race)
			writer.Write(_NuCont)
			' The herd identifier is written as an object and read back with ReadObject, which is
			' converted to IdentifiantCheptel on assignment.
			writer.WriteObject(_NumeroCheptel)
			writer.WriteOptimized(_Departement)
		End Sub 'InternalSerializeOwnedData

		Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
			ArgumentNullException.ThrowIfNull(reader, "reader")
			MyBase.InternalDeserializeOwnedData(reader, context)
			With reader
				_DtControle = .ReadOptimizedDateOnly
				_NumBovin = .ReadOptimizedString
				_CauseAbsTaux = .ReadOptimizedString
				_CodeEtat = .ReadOptimizedString
				_NumLact = .ReadByte
				_Lait = .ReadOptimizedInt16
				_TB = .ReadOptimizedInt16
				_TP = .ReadOptimizedInt16
				_TA = .ReadOptimizedInt16
				_Cellule = .ReadOptimizedInt16
				_Uree = .ReadOptimizedInt16
				_DtAnalyse = .ReadOptimizedDateOnly
				_NumUL = .ReadOptimizedString
				_Race = .ReadOptimizedString
				_NuCont = .ReadByte
				_NumeroCheptel = .ReadObject
				_Departement = .ReadOptimizedString
			End With
		End Sub 'InternalDeserializeOwnedData
#End Region

#Region "M�thodes Publiques"
		''' <summary>
		''' Satisfies ICopyable by returning the result of the base CopyCore.
		''' </summary>
		Public Overloads Function Copy() As ObservationLaitiere Implements ICopyable(Of ObservationLaitiere).Copy
			Return CopyCore()
		End Function 'Copy
#End Region

#Region "Propri�t�s Impl�ment�es"
		''' <summary>
		''' For an animal number 1234, this gives 1234 followed by the control date in brackets,
		''' with the date in the current culture's short date pattern, so the text depends on the
		''' thread culture.
		''' </summary>
		Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
			Get
				Return _NumBovin & " (" & _DtControle.ToShortDateString & ")"
			End Get
		End Property 'IdentiteEntiteMetier

		Public Overrides ReadOnly Property TypeEntiteMetier() As String
			Get
				Return "Observation laiti�re d'un bovin"
			End Get
		End Property 'TypeEntiteMetier
#End Region

#Region "M�thodes Protected Overrides"
		''' <summary>
		''' DaPaUL supplies the control date and DaAnEc the analysis date, and DateOnlyHelper.FromDB
		''' converts both.
		''' </summary>
		Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
			ArgumentNullException.ThrowIfNull(dRow, "dRow")
			_DtControle = DateOnlyHelper.FromDB(dRow, "DaPaUL")
			_NumBovin = dRow("Bovin").ToString
			' Optional columns fall back to defaults, so a missing value reads as an empty string
			' or 0, and a stored 0 cannot be told apart from a null.
			If (dRow.IsNull("CaAbTx")) Then
				_CauseAbsTaux = String.Empty
			Else
				_CauseAbsTaux = dRow("CaAbTx").ToString
			End If
			' EtFeOb, UL, Race and Departement have no null test, and ToString on a DBNull value
			' gives an empty string.
			_CodeEtat = dRow("EtFeOb").ToString
			' NuLact and NuCont are converted straight to Byte, so these columns are expected to
			' be non-null and within 0 to 255.
			_NumLact = dRow("NuLact")
			If (dRow.IsNull("Lai24H")) Then
				_Lait = 0
			Else
				' The numeric columns are converted to Int16 on assignment, so a value outside
				' -32768 to 32767 fails the conversion.
				_Lait = dRow("Lai24H")
			End If
			If (dRow.IsNull("TB")) Then
				_TB = 0
			Else
				_TB = dRow("TB")
			End If
			If (dRow.IsNull("TP")) Then
				_TP = 0
			Else
				_TP = dRow("TP")
			End If
			If (dRow.IsNull("TA")) Then
				_TA = 0
			Else
				_TA = dRow("TA")
			End If
			If (dRow.IsNull("Cellule")) Then
				_Cellule = 0
			Else
				_Cellule = dRow("Cellule")
			End If
			If (dRow.IsNull("Uree")) Then
				_Uree = 0
			Else
				_Uree = dRow("Uree")
			End If
			_DtAnalyse = DateOnlyHelper.FromDB(dRow, "DaAnEc")
			_NumUL = dRow("UL").ToString
			_Race = dRow("Race").ToString
			_NuCont = dRow("NuCont")
			' The country code is always "FR", and the row supplies only the herd number.
			_NumeroCheptel = New IdentifiantCheptel("FR", dRow("Cheptel").ToString)
			_Departement = dRow("Departement").ToString
		End Sub 'FillEntityFromDataRow

		''' <summary>
		''' Reloading uses the animal number, lactation and control number, the same key as the Load
		''' overload by control number, even when the entity was first loaded by control date.
		''' </summary>
		Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
			Get
				Return ReadData(_NumBovin, _NumLact, _NuCont)
			End Get
		End Property 'ReloadDataRow
#End Region

#Region "Propri�t�s Publiques"
		Public ReadOnly Property DateControle() As DateOnly
			Get
				Return _DtControle
			End Get
		End Property 'DateControle

		Public ReadOnly Property NumBovin() As String
			Get
				Return _NumBovin
			End Get
		End Property 'NumBovin

		Public ReadOnly Property CauseAbsenceTaux() As String
			Get
				Return _CauseAbsTaux
			End Get
		End Property 'CauseAbsenceTaux

		Public ReadOnly Property CodeEtat() As String
			Get
				Return _CodeEtat
			End Get
		End Property 'CodeEtat

		Public ReadOnly Property NumLactation() As Byte
			Get
				Return _NumLact
			End Get
		End Property 'NumLactation

		Public ReadOnly Property Lait() As Int16
			Get
				Return _Lait
			End Get
		End Property 'Lait

		Public ReadOnly Property TauxButireux() As Int16
			Get
				Return _TB
			End Get
		End Property 'TauxButireux

		Public ReadOnly Property TauxProteique() As Int16
			Get
				Return _TP
			End Get
		End Property 'TauxProteique

		Public ReadOnly Property TauxAzote() As Int16
			Get
				Return _TA
			End Get
		End Property 'TauxAzote

		Public ReadOnly Property Cellule() As Int16
			Get
				Return _Cellule
			End Get
		End Property 'Cellule

		Public ReadOnly Property Uree() As Int16
			Get
				Return _Uree
			End Get
		End Property 'Uree

		Public ReadOnly Property DateAnalyse() As DateOnly
			Get
				Return _DtAnalyse
			End Get
		End Property 'DateAnalyse

		Public ReadOnly Property NumUniteLait() As String
			Get
				Return _NumUL
			End Get
		End Property 'NumUniteLait

		''' <summary>
		''' Returns Nothing for any code that Race does not know, including the empty string that a
		''' null column leaves.
		''' </summary>
		Public ReadOnly Property Race() As Race
			Get
				If (Race.RaceExists(_Race)) Then
					Return Race.GetRace(_Race)
				Else
					Return Nothing
				End If
			End Get
		End Property 'Race

		Public ReadOnly Property NumControle() As Byte
			Get
				Return _NuCont
			End Get
		End Property 'NumControle

		Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
			Get
				Return _NumeroCheptel
			End Get
		End Property 'NumeroCheptel

		''' <summary>
		''' Calls Cheptel.Load on every read instead of keeping the result in a field.
		''' </summary>
		Public ReadOnly Property Cheptel() As Cheptel
			Get
				Return Cheptel.Load(_NumeroCheptel)
			End Get
		End Property 'Cheptel

		Public ReadOnly Property Departement() As String
			Get
				Return _Departement
			End Get
		End Property 'Departement
#End Region

#Region "M�thodes Priv�es Partag�es"
		''' <summary>
		''' Single-row query shared by the Load overload by control number and by ReloadDataRow; it
		''' sends only the national animal number and no country code.
		''' </summary>
		Private Shared Function ReadData(ByVal numBovin As String, _
		ByVal numLactation As Byte, _
		ByVal numControle As Byte) As DataRow
			Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
			Return worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_CL_OBSV", _
			New Microsoft.Data.SqlClient.SqlParameter("@Bovin", numBovin), _
			New Microsoft.Data.SqlClient.SqlParameter("@NuLact", numLactation), _
			New Microsoft.Data.SqlClient.SqlParameter("@NuCont", numControle))
		End Function 'ReadData
#End Region

#Region "M�thodes Publiques Partag�es"
		Public Shared Function Load(ByVal lact As Lactation, ByVal numControle As Byte) As ObservationLaitiere
			ArgumentNullException.ThrowIfNull(lact, "lact")
			Return Load(lact.NumeroAnimal.NumeroNational, lact.NumLactation, numControle)
		End Function 'Load

		Public Shared Function Load(ByVal bov As Bovin, ByVal numLactation As Byte, ByVal numControle As Byte) As ObservationLaitiere
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return Load(bov.Numero.NumeroNational, numLactation, numControle)
		End Function 'Load

		Public Shared Function Load(ByVal numBovin As String, _
		ByVal numLactation As Byte, _
		ByVal numControle As Byte) As ObservationLaitiere
			' A null row means there is no matching observation, so the method returns Nothing.
			Dim data As DataRow = ReadData(numBovin, numLactation, numControle)
			If (Not data Is Nothing) Then
				Return New ObservationLaitiere(data, 1)
			Else
				Return Nothing
			End If
		End Function 'Load

		Public Shared Function Load(ByVal lact As Lactation, ByVal dtControle As DateOnly) As ObservationLaitiere
			ArgumentNullException.ThrowIfNull(lact, "lact")
			Return Load(lact.NumeroAnimal.NumeroNational, lact.NumLactation, dtControle)
		End Function 'Load

		Public Shared Function Load(ByVal bov As Bovin, ByVal numLactation As Byte, ByVal dtControle As DateOnly) As ObservationLaitiere
			ArgumentNullException.ThrowIfNull(bov, "bov")
			Return Load(bov.Numero.NumeroNational, numLactation, dtControle)
		End Function 'Load

		Public Shared Function Load(ByVal numBovin As String, _
		ByVal numLactation As Byte, _
		ByVal dtControle As DateOnly) As ObservationLaitiere
			Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
			Dim data As DataRow = worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_CL_OBSV_DateBovinLact", _
			New Microsoft.Data.SqlClient.SqlParameter("@DaPaUL", dtControle), _
			New Microsoft.Data.SqlClient.SqlParameter("@Bovin", numBovin), _
			New Microsoft.Data.SqlClient.SqlParameter("@NuLact", numLactation))
			If (Not data Is Nothing) Then
				Return New ObservationLaitiere(data, 1)
			Else
				Return Nothing
			End If
		End Function 'Load
#End Region

	End Class 'ObservationLaitiere
End Namespace
