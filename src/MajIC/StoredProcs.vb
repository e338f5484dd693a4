' Represents a stored procedure as three name parts (database id, schema and procedure) and builds
' selection lists of the procedures that four databases return for a name prefix. StoredProcs
' fills its parts from its constructors, writes them through the binary serializer in a fixed
' order that the read must follow, and derives its dotted names and equality from them. An object
' counts as empty when any part is null or empty. Each shared loader of StoredProcsCollection
' hands one prefix to QueryProcs, which seeds the list with an empty entry and then appends each
' database's rows in the order the workers are queried.
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.Extensions
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports Lordaren.Datatables

Namespace MajIC
''' <summary>
''' Module de trt
''' </summary>
<Serializable> _
Public NotInheritable Class StoredProcs
    Inherits SerializableObject

    Private _DBId As String
    Private _SchemaName As String
    Private _ProcedureName As String

    ''' <summary>
    ''' All three parts start as empty strings, so IsEmpty is true and FullName yields "[Non
    ''' défini]" until a part is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me._DBId = String.Empty
        Me._SchemaName = String.Empty
        Me._ProcedureName = String.Empty
    End Sub

    ''' <summary>
    ''' Expects "schema.procedure", for example "dbo.sp_x", which gives schema "dbo" and procedure
    ''' "sp_x". Segments after the second are ignored, and a name with no dot makes parts(1) throw
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Sub New(ByVal dbId As String, ByVal schemaProcedureName As String)
        MyBase.New()

        Me._DBId = dbId

        Dim parts As String() = schemaProcedureName.Split(New Char() {"."c})
        Me._SchemaName = parts(0)
        Me._ProcedureName = parts(1)
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor, so a null or empty fullName leaves an empty object.
    ''' Otherwise it needs at least two dots: "DB1.dbo.sp_a" splits into three parts, and anything
    ''' after a third dot is dropped.
    ''' </summary>
    Public Sub New(ByVal fullName As String)
        Me.New()

        If Not String.IsNullOrEmpty(fullName) Then
            Dim parts As String() = fullName.Split(New Char() {"."c})
            Me._DBId = parts(0)
            Me._SchemaName = parts(1)
            Me._ProcedureName = parts(2)
        End If
    End Sub

    ''' <summary>
    ''' Uniquement appelé par la fonction statique pour éviter des error de compilation.
    ''' </summary>
    ''' <param name="dbId"></param>
    ''' <param name="schemaName"></param>
    ''' <param name="procName"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal dbId As String, ByVal schemaName As String, ByVal procName As String)
        ' Stores the parts as given, without splitting. StoredProcsCollection.Add relies on it,
        ' including for the all-empty placeholder entry.
        MyBase.New()

        Me._DBId = dbId
        Me._SchemaName = schemaName
        Me._ProcedureName = procName
    End Sub

#Region "BinarySerializable"

    ''' <summary>
    ''' Désérialisation de l'objet.
    ''' </summary>
    ''' <param name="info">Information de sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Spécifie les données de sérialisation de l'objet
    ''' </summary>
    ''' <param name="info">Sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    <System.Security.SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

    ''' <summary>
    ''' Sérialiser les données propres à cet objet.
    ''' </summary>
    ''' <param name="writer">Processus d'écriture</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If

        ' Base data goes first, then the three strings. InternalDeserializeOwnedData reads them
        ' back in exactly this order, so both sides must change together.
        MyBase.InternalSerializeOwnedData(writer, context)

        writer.WriteOptimized(Me._DBId)
        writer.WriteOptimized(Me._SchemaName)
        writer.WriteOptimized(Me._ProcedureName)
    End Sub

    ''' <summary>
    ''' Désérialiser les données propres à cet objet.
    ''' </summary>
    ''' <param name="reader">Processus de lecture</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
        If reader Is Nothing Then
            Throw New ArgumentNullException("reader")
        End If

        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._DBId = .ReadOptimizedString()
            Me._SchemaName = .ReadOptimizedString()
            Me._ProcedureName = .ReadOptimizedString()
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Surcharger EQUALS.
    ''' </summary>
    ''' <param name="obj">Objet cible de la comparaison</param>
    ''' <returns>TRUE si des objets sont égaux</returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Nothing fails the TypeOf test and returns False. Comparing by FullName makes every empty
        ' object equal to every other, whichever parts are missing, because all of them yield the
        ' same placeholder.
        If TypeOf obj IsNot StoredProcs Then Return False

        Dim target As StoredProcs = DirectCast(obj, StoredProcs)
        Return (Me.FullName = target.FullName)
    End Function

    ''' <summary>
    ''' Surcharger GETHASHCODE.
    ''' </summary>
    ''' <returns>Hash du nom complet</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetHashCode() As Integer
        ' Hashes the same FullName that Equals compares, so equal objects always share a hash
        ' code.
        Return Me.FullName.GetHashCode()
    End Function

    ''' <summary>
    ''' Montrer le nom Complet
    ''' </summary>
    ''' <returns>Nom complet de la procédure</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return Me.FullName
    End Function

    Public ReadOnly Property DBName() As String
        Get
            Return Me._DBId
        End Get
    End Property

    Public ReadOnly Property SchemaName() As String
        Get
            Return Me._SchemaName
        End Get
    End Property

    Public ReadOnly Property ProcedureName() As String
        Get
            Return Me._ProcedureName
        End Get
    End Property

    Public ReadOnly Property SchemaProcedureName() As String
        Get
            ' Returns empty when any of the three parts is missing, even if both schema and
            ' procedure are set.
            If Me.IsEmpty = True Then Return String.Empty

            Return Me._SchemaName & "." & Me._ProcedureName
        End Get
    End Property

    ''' <summary>
    ''' Produces the same dotted string as FullName when the object is filled. The two differ only
    ''' for an empty object, where Id returns an empty string and FullName returns the placeholder.
    ''' </summary>
    Public ReadOnly Property Id() As String
        Get
            If Me.IsEmpty = True Then Return String.Empty

            Return Me._DBId & "." & Me.SchemaProcedureName()
        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            If Me.IsEmpty = True Then Return "[Non défini]"

            Return Me._DBId & "." & Me.SchemaProcedureName()
        End Get
    End Property

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Only null or zero-length parts count as missing. A part made of spaces counts as
            ' filled.
            If String.IsNullOrEmpty(Me._DBId) = True Then Return True
            If String.IsNullOrEmpty(Me._SchemaName) = True Then Return True
            If String.IsNullOrEmpty(Me._ProcedureName) = True Then Return True

            Return False
        End Get
    End Property
End Class

Public NotInheritable Class StoredProcsCollection
    Inherits ObjectModel.Collection(Of StoredProcs)

    ''' <summary>
    ''' The private constructor means instances come only from QueryProcs.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

#Region "Methods"

    Public Overloads Sub Add(ByVal dbId As String, ByVal schemaName As String, ByVal procName As String)
        Dim sp As New StoredProcs(dbId, schemaName, procName)
        Me.Add(sp)
    End Sub

    ''' <summary>
    ''' The five loaders differ only in the prefix they hand to QueryProcs.
    ''' </summary>
    Public Shared Function LoadProcsTableBefore() As StoredProcsCollection
        Return QueryProcs("SPTBBE")
    End Function

    Public Shared Function LoadProcsTableCharge() As StoredProcsCollection
        Return QueryProcs("SPTBCH")
    End Function

    Public Shared Function LoadProcsTableAfter() As StoredProcsCollection
        Return QueryProcs("SPTBAF")
    End Function

    Public Shared Function LoadProcsGlobalBefore() As StoredProcsCollection
        Return QueryProcs("SPGLBE")
    End Function

    Public Shared Function LoadProcsGlobalAfter() As StoredProcsCollection
        Return QueryProcs("SPGLAF")
    End Function

    ''' <summary>
    ''' Lee la liste des stored procs.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function QueryProcs(ByVal prefix As String) As StoredProcsCollection
        'Creation d'une liste de Stored procs vides pour forcement la présence d'un choix
        Dim liProcs As New StoredProcsCollection()
        ' The placeholder sits at index 0, so a list built from this collection always offers an
        ' empty choice even when no database returns a row.
        liProcs.Add(String.Empty, String.Empty, String.Empty)

        'Lecture des procs sur chaque catalogue
        DbSearchQueryProcs(prefix, NewBelterexCpbDataWorker.NewInstance(), liProcs)
        ' Entries are appended database by database in this order, with no merging. A procedure
        ' found in two databases appears twice, each with its own DbId.
        DbSearchQueryProcs(prefix, NewBelterexIpgDataWorker.NewInstance(), liProcs)
        DbSearchQueryProcs(prefix, NewBelterexIpg2DataWorker.NewInstance(), liProcs)
        DbSearchQueryProcs(prefix, NewBelterexPerfDataWorker.NewInstance(), liProcs)

        Return liProcs
    End Function

    Private Shared Sub DbSearchQueryProcs(ByVal prefix As String, ByVal db As Lordaren.Core.Data.NewLordarenDataWorker, ByVal liProcs As StoredProcsCollection)
        ' Keeps objects of type 'P' or 'SN' whose name matches the LIKE pattern. In that pattern,
        ' "_" matches any single character, so "sp_" accepts "sp" followed by any one character.
        ' Results are sorted by name within each database only.
        Dim sSQL As String = "SELECT sch.name AS schemaName, pr.Name AS procName FROM sys.objects pr INNER JOIN sys.schemas sch ON (pr.schema_id = sch.schema_id) WHERE (((type='P') OR (type='SN')) AND (pr.name like '%sp_' + @Prefix + '_%')) ORDER BY pr.name ASC;"
        Dim dTable As System.Data.DataTable = db.GetDataTable(Nothing, CommandType.Text, sSQL, New Microsoft.Data.SqlClient.SqlParameter("@Prefix", prefix))

        ' When no table comes back, this database adds nothing and the entries already collected
        ' are kept.
        If dTable Is Nothing Then Return

        For Each row As DataRow In dTable.Rows
            ' Each row is tagged with the worker's own DbId.Id, which becomes the first part of
            ' the entry's FullName.
            liProcs.Add(db.DbId.Id, row("schemaName").ToString(), row("procName").ToString())
        Next
    End Sub

#End Region

End Class
End Namespace
