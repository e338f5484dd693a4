Option Explicit On
Option Infer Off
Option Strict On

Imports GallaTor.FastSerializer
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Data
Imports Microsoft.Data

Namespace Belterex.Statistiques
''' <summary>
''' État du stock N98 d'un cheptel : how many of the birth tags attributed to the herd are still
''' available and how many are used, as computed by the statistics of the EDE database.
''' </summary>
<Serializable> _
Public NotInheritable Class EtatStockN98
    Inherits GallaTor.Objets.Core.DataEntity
    Implements GallaTor.Objets.Core.ICopyable(Of EtatStockN98)

#Region "Membres privés"
    ''' <summary>
    ''' Every field is filled either from a data row by FillEntityFromDataRow or from the binary
    ''' stream by InternalDeserializeOwnedData. A new field needs matching lines in both of them and
    ''' in InternalSerializeOwnedData.
    ''' </summary>
    Private _NumeroCheptel As IdentifiantCheptel
    Private _NbDisponibles As Integer
    Private _NbUtilisees As Integer
    Private _DtDernAttribution As DateOnly
    Private _DtMaj As Date
#End Region

#Region "Constructeurs"
    ''' <summary>
    ''' New
    ''' </summary>
    Private Sub New(dRow As DataRow, rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    ''' <summary>
    ''' New (deserialize)
    ''' </summary>
    ''' <param name="info">Serialization information.</param>
    ''' <param name="context">Streaming context.</param>
    Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Implémente l'interface ISerializable
    ''' </summary>
    <Security.SecurityCritical> _
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
                                       context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' Serialise les données sur disque
    ''' </summary>
    ''' <param name="writer">Objet de sérialisation</param>
    Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
        If (writer Is Nothing) Then Throw New ArgumentNullException("writer")

        MyBase.InternalSerializeOwnedData(writer, context)

        ' The order and type of these writes must stay identical to the reads in
        ' InternalDeserializeOwnedData.
        writer.WriteObject(_NumeroCheptel)
        writer.WriteOptimized(_NbDisponibles)
        writer.WriteOptimized(_NbUtilisees)
        writer.WriteOptimized(_DtDernAttribution)
        writer.WriteOptimized(_DtMaj)
    End Sub

    ''' <summary>
    ''' Lecture des données binaires sur disque
    ''' </summary>
    ''' <param name="reader">Objet de desérialisation</param>
    ''' <param name="context">Contexte d'appel</param>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, context As Object)
        If (reader Is Nothing) Then Throw New System.ArgumentNullException("reader")

        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            _NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
            _NbDisponibles = .ReadOptimizedInt32
            _NbUtilisees = .ReadOptimizedInt32
            _DtDernAttribution = .ReadOptimizedDateOnly
            _DtMaj = .ReadOptimizedDateTime
        End With
    End Sub
#End Region

#Region "Interface ICopyable"
    ''' <summary>
    ''' Copy courante
    ''' </summary>
    Public Shadows Function Copy() As EtatStockN98 Implements GallaTor.Objets.Core.ICopyable(Of EtatStockN98).Copy
        Return DirectCast(Me.CopyCore(), EtatStockN98)
    End Function
#End Region

#Region "Propriétés d'un EtatStockN98"
    ''' <summary>
    ''' Retourne le numéro du cheptel et la date du calcul
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            If (_NumeroCheptel IsNot Nothing) Then Return (_NumeroCheptel.ToString + " (" + _DtMaj.ToShortDateString + ")")
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Type d'entité Metier
    ''' </summary>
    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "État du stock N98"
        End Get
    End Property

    ''' <summary>
    ''' Rempli l'entité à partir de la ligne de stats.sp_get_ETAT_STOCK_N98
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        If (dRow Is Nothing) Then Throw New ArgumentNullException("dRow")

        _NumeroCheptel = New IdentifiantCheptel(dRow.Item("CpCheptel").ToString, dRow.Item("NumCheptel").ToString)
        ' A NULL count is 0: a herd without any N98 tag has an empty stock.
        _NbDisponibles = If(dRow.IsNull("NbDisponibles"), 0, CInt(dRow.Item("NbDisponibles")))
        _NbUtilisees = If(dRow.IsNull("NbUtilisees"), 0, CInt(dRow.Item("NbUtilisees")))
        ' Nothing (01/01/0001) when no tag was ever attributed.
        _DtDernAttribution = DateOnlyHelper.FromDB(dRow, "DtDernAttribution")
        ' The date of the computation must not be NULL, or CDate throws and the row does not load.
        _DtMaj = CDate(dRow.Item("DMAJ"))
    End Sub

    ''' <summary>
    ''' Relecture de l'état du même cheptel
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            Return ReadData(_NumeroCheptel)
        End Get
    End Property

    ''' <summary>
    ''' Numéro du cheptel
    ''' </summary>
    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    ''' <summary>
    ''' Nombre de boucles N98 disponibles (attribuées au cheptel et pas encore posées)
    ''' </summary>
    Public ReadOnly Property NombreDisponibles As Integer
        Get
            Return Me._NbDisponibles
        End Get
    End Property

    ''' <summary>
    ''' Nombre de boucles N98 utilisées
    ''' </summary>
    Public ReadOnly Property NombreUtilisees As Integer
        Get
            Return Me._NbUtilisees
        End Get
    End Property

    ''' <summary>
    ''' Nombre de boucles N98 attribuées au cheptel : disponibles et utilisées
    ''' </summary>
    Public ReadOnly Property NombreAttribuees As Integer
        Get
            Return Me._NbDisponibles + Me._NbUtilisees
        End Get
    End Property

    ''' <summary>
    ''' Indique que le cheptel n'a plus de boucle N98 disponible.
    ''' </summary>
    Public ReadOnly Property EstEpuise As Boolean
        Get
            Return Me._NbDisponibles <= 0
        End Get
    End Property

    ''' <summary>
    ''' Date de la dernière attribution de boucles N98, Nothing si aucune
    ''' </summary>
    Public ReadOnly Property DateDerniereAttribution As DateOnly
        Get
            Return Me._DtDernAttribution
        End Get
    End Property

    ''' <summary>
    ''' Date du calcul de l'état
    ''' </summary>
    Public ReadOnly Property DateMaj As Date
        Get
            Return Me._DtMaj
        End Get
    End Property
#End Region

#Region "Chargement des données"
    ''' <summary>
    ''' Lecture de l'état du stock d'un cheptel
    ''' </summary>
    Private Shared Function ReadData(numeroCheptel As IdentifiantCheptel) As DataRow
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")

        Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                 "stats.sp_get_ETAT_STOCK_N98",
                                                 New SqlClient.SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                 New SqlClient.SqlParameter("@NumCheptel", numeroCheptel.Numero))
    End Function

    ''' <summary>
    ''' LOAD : état du stock N98 d'un cheptel, Nothing quand la statistique n'a pas de ligne
    ''' </summary>
    Public Shared Function Load(chept As Cheptel) As EtatStockN98
        If (chept Is Nothing) Then Throw New ArgumentNullException("chept")

        Return Load(chept.NumeroCheptel)
    End Function

    ''' <summary>
    ''' LOAD : état du stock N98 d'un cheptel, Nothing quand la statistique n'a pas de ligne
    ''' </summary>
    Public Shared Function Load(numeroCheptel As IdentifiantCheptel) As EtatStockN98
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")

        Dim dRow As DataRow = ReadData(numeroCheptel)
        If (dRow IsNot Nothing) Then Return New EtatStockN98(dRow, 1)
        Return Nothing
    End Function
#End Region

End Class
End Namespace
