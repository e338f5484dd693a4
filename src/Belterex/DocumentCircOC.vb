Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports GallaTor.TimeDateHelpers

Namespace Belterex
    ''' <summary>
    ''' Document de circulation d'ovins/caprins notifié par un cheptel : one movement of sheep and
    ''' goats from a herd of origin to a herd of destination. Rows come from
    ''' belterex.sp_getcol_CIRC_Cheptel and belterex.sp_getcol_CIRC_CheptelPeriodeMode through
    ''' DocumentCircOCCollection.
    ''' </summary>
    <Serializable()> Public NotInheritable Class DocumentCircOC
        Inherits DataEntity
        Implements ICopyable(Of DocumentCircOC)

#Region " Champs privés "
        Private _NumDocument As String
        Private _NumeroCheptelNotifiant As IdentifiantCheptel
        Private _NumeroCheptelProvenance As IdentifiantCheptel
        Private _NumeroCheptelDestination As IdentifiantCheptel
        Private _DtMouvement As DateOnly
        Private _DtNotification As DateOnly
        Private _ModeNotification As String
        Private _NbOvins As Integer
        Private _NbCaprins As Integer
#End Region

#Region " Constructeurs "
        ''' <summary>
        ''' Constructeur à usage interne : instances come only from DocumentCircOCCollection.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#Region " Method  de sérialisation binaire "
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Permet la sérialisation de l'objet dans un flux d'octets
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            ' The write order must match InternalDeserializeOwnedData exactly.
            MyBase.InternalSerializeOwnedData(writer, context)
            With writer
                .WriteOptimized(Me._NumDocument)
                .WriteObject(Me._NumeroCheptelNotifiant)
                .WriteObject(Me._NumeroCheptelProvenance)
                .WriteObject(Me._NumeroCheptelDestination)
                .WriteOptimized(Me._DtMouvement)
                .WriteOptimized(Me._DtNotification)
                .WriteOptimized(Me._ModeNotification)
                .WriteOptimized(Me._NbOvins)
                .WriteOptimized(Me._NbCaprins)
            End With
        End Sub

        ''' <summary>
        ''' Permet la désérialisation de l'objet depuis un flux d'octets
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                Me._NumDocument = .ReadOptimizedString
                Me._NumeroCheptelNotifiant = DirectCast(.ReadObject(), IdentifiantCheptel)
                Me._NumeroCheptelProvenance = DirectCast(.ReadObject(), IdentifiantCheptel)
                Me._NumeroCheptelDestination = DirectCast(.ReadObject(), IdentifiantCheptel)
                Me._DtMouvement = .ReadOptimizedDateOnly
                Me._DtNotification = .ReadOptimizedDateOnly
                Me._ModeNotification = .ReadOptimizedString
                Me._NbOvins = .ReadOptimizedInt32
                Me._NbCaprins = .ReadOptimizedInt32
            End With
        End Sub
#End Region
#End Region

#Region " ICopyable "
        Public Shadows Function Copy() As DocumentCircOC Implements ICopyable(Of DocumentCircOC).Copy
            Return DirectCast(CopyCore(), DocumentCircOC)
        End Function
#End Region

#Region " Implementation des abstract members "
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return Me._NumDocument & " (" & Me._DtMouvement.ToShortDateString & ")"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Document de circulation O/C"
            End Get
        End Property

        ''' <summary>
        ''' Remplit l'entité à partir d'une ligne de belterex.sp_getcol_CIRC_*
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            Me._NumDocument = dRow("NumDoc").ToString
            Me._NumeroCheptelNotifiant = New IdentifiantCheptel(dRow("CpCheptelNot").ToString, dRow("CheptelNot").ToString)
            ' The herd of origin or of destination is Nothing when the document does not name it
            ' (a herd outside the database, a slaughterhouse, a market...).
            Me._NumeroCheptelProvenance = If(dRow.IsNull("CheptelProv"), Nothing, New IdentifiantCheptel(dRow("CpCheptelProv").ToString, dRow("CheptelProv").ToString))
            Me._NumeroCheptelDestination = If(dRow.IsNull("CheptelDest"), Nothing, New IdentifiantCheptel(dRow("CpCheptelDest").ToString, dRow("CheptelDest").ToString))
            Me._DtMouvement = DateOnlyHelper.FromDB(dRow, "DtMvt")
            Me._DtNotification = DateOnlyHelper.FromDB(dRow, "DtNotif")
            Me._ModeNotification = dRow("ModeNotif").ToString
            ' A NULL count is 0.
            Me._NbOvins = If(dRow.IsNull("NbOvins"), 0, CInt(dRow("NbOvins")))
            Me._NbCaprins = If(dRow.IsNull("NbCaprins"), 0, CInt(dRow("NbCaprins")))
        End Sub

        ''' <summary>
        ''' Documents are only read in lists; there is no single-document reload.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property
#End Region

#Region " Propriétés "
        Public ReadOnly Property NumeroDocument As String
            Get
                Return Me._NumDocument
            End Get
        End Property

        ''' <summary>
        ''' Cheptel ayant notifié la circulation
        ''' </summary>
        Public ReadOnly Property NumeroCheptelNotifiant As IdentifiantCheptel
            Get
                Return Me._NumeroCheptelNotifiant
            End Get
        End Property

        ''' <summary>
        ''' Cheptel de provenance, ou Nothing
        ''' </summary>
        Public ReadOnly Property NumeroCheptelProvenance As IdentifiantCheptel
            Get
                Return Me._NumeroCheptelProvenance
            End Get
        End Property

        ''' <summary>
        ''' Cheptel de destination, ou Nothing
        ''' </summary>
        Public ReadOnly Property NumeroCheptelDestination As IdentifiantCheptel
            Get
                Return Me._NumeroCheptelDestination
            End Get
        End Property

        Public ReadOnly Property DateMouvement As DateOnly
            Get
                Return Me._DtMouvement
            End Get
        End Property

        Public ReadOnly Property DateNotification As DateOnly
            Get
                Return Me._DtNotification
            End Get
        End Property

        ''' <summary>
        ''' Mode de saisie de la notification, the value the period loads filter on
        ''' </summary>
        Public ReadOnly Property ModeNotification As String
            Get
                Return Me._ModeNotification
            End Get
        End Property

        Public ReadOnly Property NombreOvins As Integer
            Get
                Return Me._NbOvins
            End Get
        End Property

        Public ReadOnly Property NombreCaprins As Integer
            Get
                Return Me._NbCaprins
            End Get
        End Property

        Public ReadOnly Property NombreAnimaux As Integer
            Get
                Return Me._NbOvins + Me._NbCaprins
            End Get
        End Property

        Public ReadOnly Property CheptelNotifiant As Cheptel
            Get
                ' Each access runs a new database load of the herd.
                Return Cheptel.Load(Me._NumeroCheptelNotifiant)
            End Get
        End Property
#End Region

    End Class
End Namespace
