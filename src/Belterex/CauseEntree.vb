' Holds one entry cause, a code with its label, read from a data row, and offers shared lookups by
' code. The lookups go through a dictionary built on first use from CauseEntreeCollection.Load and
' then kept in a shared field for the rest of the process. GetCauseEntree and CauseEntreeExists
' therefore see only the causes present when that first load ran. A single cause can also be
' reread by its code through ReadData.
Imports Lordaren.Data

Namespace Belterex
    <Serializable()>
    Public NotInheritable Class CauseEntree
        Inherits GallaTor.Objets.Core.DataEntity
        Implements GallaTor.Objets.Core.ICopyable(Of CauseEntree)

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
        ''' Code and label are written in the same order that InternalDeserializeOwnedData reads
        ''' them back.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer, "writer")

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_Code)
            writer.WriteOptimized(_LibEntree)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader, "reader")

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _Code = .ReadOptimizedString()
                _LibEntree = .ReadOptimizedString()
            End With
        End Sub

#End Region

#Region " ICopyable "

        Public Shadows Function Copy() As CauseEntree Implements GallaTor.Objets.Core.ICopyable(Of CauseEntree).Copy
            Return CType(CopyCore(), CauseEntree)
        End Function

#End Region

#Region " DataEntity "

        ''' <summary>
        ''' Renvoie l'identifiant technique de l'entit� m�tier, sans
        ''' le type, sous forme d'une cha�ne de caract�res.
        ''' </summary>
        ''' <remarks>
        ''' Dans la plupart des cas, cet ID technique est sous forme num�rique.
        ''' Cependant chaque entit� m�tier peut avoir son propre type
        ''' d'ID.
        ''' </remarks>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' Combines the code and the label; for example, code A and label Label give "A
                ' (Label)".
                Return _Code & " (" & _LibEntree & ")"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Cause d'entr�e"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, "dRow")

            ' Both columns are read without null checks, and a DBNull value becomes an empty
            ' string through ToString.
            _Code = dRow("CAENTR").ToString
            _LibEntree = dRow("LIBELO").ToString
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
            Get
                ' Rereads this cause by its current code through ReadData.
                Return ReadData(_Code)
            End Get
        End Property

#End Region

#Region " Propri�t�s "

        Private _Code As String

        Public ReadOnly Property Code() As String
            Get
                Return _Code
            End Get
        End Property

        Private _LibEntree As String

        Public ReadOnly Property Libelle() As String
            Get
                Return _LibEntree
            End Get
        End Property

#End Region

#Region " DB : R�cup�ration des donn�es "

        Private Shared Function ReadData(ByVal code As String) As System.Data.DataRow
            With NewEdeDataWorker.NewInstance
                Dim args() As Microsoft.Data.SqlClient.SqlParameter = New Microsoft.Data.SqlClient.SqlParameter() {New Microsoft.Data.SqlClient.SqlParameter("@CASORT", code)}
                Return .GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_RFSIPG", args)
            End With
        End Function

#End Region

#Region " Fonctions partag�es "

        Private Shared ReadOnly Property Dictionary() As CauseEntreeDictionary
            Get
                ' Built once on first access and then reused. Nothing in this class rebuilds or
                ' clears it.
                If _DicCauseEntree Is Nothing Then _DicCauseEntree = CauseEntreeDictionary.Load()
                Return _DicCauseEntree
            End Get
        End Property
        Private Shared _DicCauseEntree As CauseEntreeDictionary

        Public Shared Function GetCauseEntree(ByVal code As String) As CauseEntree
            ' ContainsKey is checked first so an unknown code returns Nothing instead of the
            ' KeyNotFoundException the indexer would throw. A Nothing code makes Dictionary throw
            ' ArgumentNullException.
            If Not Dictionary.ContainsKey(code) Then Return Nothing
            Return Dictionary(code)
        End Function

        Public Shared Function CauseEntreeExists(ByVal code As String) As Boolean
            Return Dictionary.ContainsKey(code)
        End Function

#End Region

#Region " Dictionnaire "

        <Serializable()>
        Private NotInheritable Class CauseEntreeDictionary
            Inherits Dictionary(Of String, CauseEntree)

#Region " Constructeurs "

            Private Sub New()
                MyBase.New()
            End Sub

            Public Sub New(ByVal queryResult As IEnumerable(Of CauseEntree))
                MyBase.New()
                ' Add throws ArgumentException when two causes share a code, so the loaded causes
                ' must have unique codes.
                For Each cause As CauseEntree In queryResult
                    Me.Add(cause.Code, cause)
                Next
            End Sub

            Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
                MyBase.New(info, context)
            End Sub

            <System.Security.SecurityCritical()>
            Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
                MyBase.GetObjectData(info, context)
            End Sub

#End Region

#Region " DB : R�cup�ration "

            ''' <summary>
            ''' Loads the causes through CauseEntreeCollection.Load and indexes them by Code through
            ''' the public constructor.
            ''' </summary>
            Public Shared Function Load() As CauseEntreeDictionary
                Return New CauseEntreeDictionary(CauseEntreeCollection.Load)
            End Function

#End Region

        End Class

#End Region

    End Class

End Namespace
