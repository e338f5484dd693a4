Option Explicit On
Option Infer Off
Option Strict On

Imports GallaTor.FastSerializer
Imports GallaTor.TimeDateHelpers

Namespace Belterex.Statistiques
''' <summary>
''' Statistique des notifications d'un cheptel pour un type de notification : how many
''' notifications the herd made of that type, and the date of the latest. Rows come from
''' stats.sp_getcol_STAT_TYPE_NOTIF through StatTypeNotifCollection.
''' </summary>
<Serializable> _
Public NotInheritable Class StatTypeNotif
    Inherits GallaTor.Objets.Core.DataEntity
    Implements GallaTor.Objets.Core.ICopyable(Of StatTypeNotif)

#Region "Membres privés"
    ''' <summary>
    ''' Every field is filled either from a data row by FillEntityFromDataRow or from the binary
    ''' stream by InternalDeserializeOwnedData. A new field needs matching lines in both of them and
    ''' in InternalSerializeOwnedData.
    ''' </summary>
    Private _NumeroCheptel As IdentifiantCheptel
    Private _TypeNotif As String
    Private _LibTypeNotif As String
    Private _NbNotif As Integer
    Private _DtDernNotif As DateOnly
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
        writer.WriteOptimized(_TypeNotif)
        writer.WriteOptimized(_LibTypeNotif)
        writer.WriteOptimized(_NbNotif)
        writer.WriteOptimized(_DtDernNotif)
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
            _TypeNotif = .ReadOptimizedString
            _LibTypeNotif = .ReadOptimizedString
            _NbNotif = .ReadOptimizedInt32
            _DtDernNotif = .ReadOptimizedDateOnly
        End With
    End Sub
#End Region

#Region "Interface ICopyable"
    ''' <summary>
    ''' Copy courante
    ''' </summary>
    Public Shadows Function Copy() As StatTypeNotif Implements GallaTor.Objets.Core.ICopyable(Of StatTypeNotif).Copy
        Return DirectCast(Me.CopyCore(), StatTypeNotif)
    End Function
#End Region

#Region "Propriétés d'un StatTypeNotif"
    ''' <summary>
    ''' Retourne le numéro du cheptel et le type de notification
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            If (_NumeroCheptel IsNot Nothing) Then Return (_NumeroCheptel.ToString + " - " + _TypeNotif)
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Type d'entité Metier
    ''' </summary>
    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Statistique par type de notification"
        End Get
    End Property

    ''' <summary>
    ''' Rempli l'entité à partir d'une ligne de stats.sp_getcol_STAT_TYPE_NOTIF
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        If (dRow Is Nothing) Then Throw New ArgumentNullException("dRow")

        _NumeroCheptel = New IdentifiantCheptel(dRow.Item("CpCheptel").ToString, dRow.Item("NumCheptel").ToString)
        _TypeNotif = dRow.Item("TypeNotif").ToString
        _LibTypeNotif = If(Not dRow.IsNull("LibTypeNotif"), dRow.Item("LibTypeNotif").ToString, String.Empty)
        ' A NULL count is 0.
        _NbNotif = If(dRow.IsNull("NbNotif"), 0, CInt(dRow.Item("NbNotif")))
        _DtDernNotif = DateOnlyHelper.FromDB(dRow, "DtDernNotif")
    End Sub

    ''' <summary>
    ''' Statistics are only read by herd, as a list; there is no single-row reload.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            ThrowNoReloadSupportException()
            Return Nothing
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
    ''' Code du type de notification
    ''' </summary>
    Public ReadOnly Property TypeNotification As String
        Get
            Return Me._TypeNotif
        End Get
    End Property

    ''' <summary>
    ''' Libellé du type de notification
    ''' </summary>
    Public ReadOnly Property LibelleTypeNotification As String
        Get
            Return Me._LibTypeNotif
        End Get
    End Property

    ''' <summary>
    ''' Nombre de notifications de ce type
    ''' </summary>
    Public ReadOnly Property NombreNotifications As Integer
        Get
            Return Me._NbNotif
        End Get
    End Property

    ''' <summary>
    ''' Date de la dernière notification de ce type, Nothing si aucune
    ''' </summary>
    Public ReadOnly Property DateDerniereNotification As DateOnly
        Get
            Return Me._DtDernNotif
        End Get
    End Property
#End Region

End Class
End Namespace
