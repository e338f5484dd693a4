Imports Lordaren.Data

Namespace Belterex
    ''' <summary>
    ''' Reference entry of an exit cause, made of a code and a label. Lookups go through a shared
    ''' dictionary keyed by Code.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class CauseSortie
        Inherits GallaTor.Objets.Core.DataEntity
        Implements GallaTor.Objets.Core.ICopyable(Of CauseSortie)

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

#Region " Sérialisation "

        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer, "writer")

            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_Code)
            writer.WriteOptimized(_LibSortie)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader, "reader")

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _Code = .ReadOptimizedString()
                _LibSortie = .ReadOptimizedString()
            End With
        End Sub

#End Region

#Region " ICopyable "

        Public Shadows Function Copy() As CauseSortie Implements GallaTor.Objets.Core.ICopyable(Of CauseSortie).Copy
            Return CType(CopyCore(), CauseSortie)
        End Function

#End Region

#Region " DataEntity "

        ''' <summary>
        ''' Renvoie l'identifiant technique de l'entité métier, sans
        ''' le type, sous forme d'une chaîne de caractères.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' For example, code "B" with label "Boucherie" gives "B (Boucherie)".
                Return _Code & " (" & _LibSortie & ")"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Cause de sortie"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, "dRow")

            ' ToString on a DBNull column gives String.Empty, so Code and Libelle are never
            ' Nothing after a fill.
            _Code = dRow("CASORT").ToString
            _LibSortie = dRow("LIBELO").ToString
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
            Get
                Return ReadData(_Code)
            End Get
        End Property

#End Region

#Region " Propriétés "

        Private _Code As String

        Public ReadOnly Property Code() As String
            Get
                Return _Code
            End Get
        End Property

        Private _LibSortie As String

        Public ReadOnly Property Libelle() As String
            Get
                Return _LibSortie
            End Get
        End Property

#End Region

#Region " DB : Récupération des données "

        Private Shared Function ReadData(ByVal code As String) As System.Data.DataRow
            With NewEdeDataWorker.NewInstance
                Dim args() As Microsoft.Data.SqlClient.SqlParameter = New Microsoft.Data.SqlClient.SqlParameter() {New Microsoft.Data.SqlClient.SqlParameter("@CASORT", code)}
                Return .GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_RFSIPG_CauseSortie", args)
            End With
        End Function

#End Region

#Region " Fonctions partagées "

        ''' <summary>
        ''' Loaded on first access and kept for the life of the process. Causes added to the
        ''' database later are not seen. An empty list, which is also what a failed read gives,
        ''' is not kept, so the next lookup reads again.
        ''' </summary>
        Private Shared ReadOnly Property Dictionary() As CauseSortieDictionary
            Get
                If _DicCauseSortie Is Nothing Then
                    Dim dic As CauseSortieDictionary = CauseSortieDictionary.Load()
                    If dic.Count = 0 Then Return dic
                    _DicCauseSortie = dic
                End If
                Return _DicCauseSortie
            End Get
        End Property
        Private Shared _DicCauseSortie As CauseSortieDictionary

        ''' <summary>
        ''' An unknown code returns Nothing. A Nothing or empty code, which is what a movement with
        ''' no exit holds, also returns Nothing, without loading the dictionary.
        ''' </summary>
        Public Shared Function GetCauseSortie(ByVal code As String) As CauseSortie
            If String.IsNullOrEmpty(code) Then Return Nothing
            Dim cause As CauseSortie = Nothing
            Return If(Dictionary.TryGetValue(code, cause), cause, Nothing)
        End Function

        ''' <summary>
        ''' Also loads the dictionary on first call, unless the code is Nothing or empty.
        ''' </summary>
        Public Shared Function CauseSortieExists(ByVal code As String) As Boolean
            If String.IsNullOrEmpty(code) Then Return False
            Return Dictionary.ContainsKey(code)
        End Function

#End Region

#Region " Dictionnaire "

        <Serializable()>
        Private NotInheritable Class CauseSortieDictionary
            Inherits Dictionary(Of String, CauseSortie)

#Region " Constructeurs "

            Private Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Add throws on a duplicate code, so a single duplicate in the query result makes the
            ''' whole dictionary load fail. A Nothing result gives an empty dictionary.
            ''' </summary>
            Public Sub New(ByVal queryResult As IEnumerable(Of CauseSortie))
                MyBase.New()
                If queryResult Is Nothing Then Return
                For Each cause As CauseSortie In queryResult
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

#Region " DB : Récupération "

            ''' <summary>
            ''' Built from the full result of CauseSortieCollection.Load. A failed read (Nothing)
            ''' gives an empty dictionary.
            ''' </summary>
            Public Shared Function Load() As CauseSortieDictionary
                Return New CauseSortieDictionary(CauseSortieCollection.Load)
            End Function

#End Region

        End Class

#End Region

    End Class

End Namespace
