Option Explicit On
Option Strict On

Imports Lordaren.Data
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports Microsoft.Data

Namespace Belterex
''' <summary>
''' Suivi qualité apca
''' </summary>
<Serializable> _
Public NotInheritable Class SuiviApca
    Inherits GallaTor.Objets.Core.DataEntity
    Implements GallaTor.Objets.Core.ICopyable(Of SuiviApca)

#Region "Membres privés"
    ''' <summary>
    ''' The entity key is herd, period and criterion together. ReloadDataRow and
    ''' IdentiteEntiteMetier both use these three fields.
    ''' </summary>
    Private _NumeroCheptel As IdentifiantCheptel
    Private _Critere As String
    Private _Libelle As String
    Private _Departement As String
    Private _Periode As String
    Private _Valeur As Decimal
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
    ''' <param name="info">SerializationInfo information about the data needed to serialize the target object.</param>
    ''' <param name="context">StreamingContext information about the source or destination of the serialization stream.</param>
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

        ' Appel method parent
        MyBase.InternalSerializeOwnedData(writer, context)

        ' Serialize SuiviApca owned data
        writer.WriteObject(_NumeroCheptel)
        ' Together with the herd number written just above, these writes must keep the same order
        ' and types as the reads in InternalDeserializeOwnedData, or existing serialized entries
        ' no longer read back.
        writer.WriteOptimized(_Critere)
        writer.WriteOptimized(_Libelle)
        writer.WriteOptimized(_Departement)
        writer.WriteOptimized(_Periode)
        ' The decimal uses the optimized form and is read with ReadOptimizedDecimal, so both sides
        ' must change together.
        writer.WriteOptimized(_Valeur)
    End Sub

    ''' <summary>
    ''' Lecture des données binaires sur disque
    ''' </summary>
    ''' <param name="reader">Objet de desérialisation</param>
    ''' <param name="context">Contexte d'appel</param>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, context As Object)
        If (reader Is Nothing) Then Throw New System.ArgumentNullException("reader")

        ' Deserialize base class
        MyBase.InternalDeserializeOwnedData(reader, context)

        ' Deserialize SuiviApca owned data
        With reader
            ' Reads mirror the writes one for one. DirectCast throws when the first object read is
            ' not a herd identifier.
            _NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
            _Critere = .ReadOptimizedString
            _Libelle = .ReadOptimizedString
            _Departement = .ReadOptimizedString
            _Periode = .ReadOptimizedString
            _Valeur = .ReadOptimizedDecimal
        End With
    End Sub
#End Region

#Region "Interface ICopyable"
    ''' <summary>
    ''' Copy courante
    ''' </summary>
    Public Shadows Function Copy() As SuiviApca Implements GallaTor.Objets.Core.ICopyable(Of SuiviApca).Copy
        Return DirectCast(Me.CopyCore(), SuiviApca)
    End Function
#End Region

#Region "Propriétés d'un SuiviApca"
    ''' <summary>
    ''' Retourne le cheptel, la période et le critère
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            ' Uses invariant formatting. Herd text H, period P1 and criterion C2 give "H-P1 [C2]".
            Return "{0}-{1} [{2}]".ToFormatInvariant(_NumeroCheptel.ToString(), _Periode, _Critere)
        End Get
    End Property

    ''' <summary>
    ''' Type d'entité Metier
    ''' </summary>
    ''' <value>Type d'entité Metier</value>
    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Suivi Qualité APCA"
        End Get
    End Property

    ''' <summary>
    ''' Rempli l'entité à partir du dictionnaire
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        If (dRow Is Nothing) Then Throw New ArgumentNullException("dRow")

        _NumeroCheptel = New IdentifiantCheptel(dRow.Item("CpCheptel").ToString, dRow.Item("Cheptel").ToString)
        _Critere = dRow.Item("Critere").ToString
        _Libelle = dRow.Item("Libelle").ToString
        _Departement = dRow.Item("Departement").ToString
        _Periode = dRow.Item("Periode").ToString
        ' Valeur is converted without a NULL test, so a NULL value makes CDec throw and the row
        ' does not load. The text columns turn NULL into an empty string through ToString.
        _Valeur = CDec(dRow.Item("Valeur"))
    End Sub

    ''' <summary>
    ''' Relecture du dictionnaire de données
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            ' Reload queries with the same three key fields that were stored when the entity was
            ' filled.
            Return ReadData(_NumeroCheptel, _Periode, _Critere)
        End Get
    End Property

    ''' <summary>
    ''' Numéro de cheptel 
    ''' </summary>
    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return Me._NumeroCheptel
        End Get
    End Property

    ''' <summary>
    ''' Critere 
    ''' </summary>
    Public ReadOnly Property Critere As String
        Get
            Return Me._Critere
        End Get
    End Property

    ''' <summary>
    ''' Libellé 
    ''' </summary>
    Public ReadOnly Property Libelle As String
        Get
            Return Me._Libelle
        End Get
    End Property

    ''' <summary>
    ''' Numéro de département 
    ''' </summary>
    Public ReadOnly Property Departement As String
        Get
            Return Me._Departement
        End Get
    End Property

    ''' <summary>
    ''' Periode 
    ''' </summary>
    Public ReadOnly Property Periode As String
        Get
            Return Me._Periode
        End Get
    End Property

    ''' <summary>
    ''' Valeur 
    ''' </summary>
    Public ReadOnly Property Valeur As Decimal
        Get
            Return Me._Valeur
        End Get
    End Property

    ''' <summary>
    ''' Cheptel concerné
    ''' </summary>
    ''' <value>Cheptel</value>
    Public ReadOnly Property Cheptel As Cheptel
        Get
            ' Loads the herd again on every access, because nothing is cached here.
            Return Lordaren.Elevage.Objets.Belterex.Cheptel.Load(NumeroCheptel)
        End Get
    End Property
#End Region

#Region "Chargement des données"
    ''' <summary>
    ''' Lecture de la view
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <returns>DataRow</returns>
    Private Shared Function ReadData(numeroCheptel As IdentifiantCheptel, periode As String, critere As String) As DataRow
        ' numeroCheptel is dereferenced here. Load checks it before the call, and ReloadDataRow
        ' passes the field filled from the row.
        Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                 "belterex.sp_get_V_SUIVI_APCA",
                                                 New SqlClient.SqlParameter("@CpCheptel", numeroCheptel.CodePays),
                                                 New SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero),
                                                 New SqlClient.SqlParameter("@Periode", periode),
                                                 New SqlClient.SqlParameter("@Critere", critere))
    End Function

    ''' <summary>
    ''' LOAD : suivi APCA d'un cheptel
    ''' </summary>
    ''' <param name="numeroCheptel">Numéro du cheptel</param>
    ''' <returns>SuiviApca</returns>
    Public Shared Function Load(numeroCheptel As IdentifiantCheptel, periode As String, critere As String) As SuiviApca
        ' Only the herd number is checked. periode and critere go to the procedure as given.
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")

        Dim dRow As DataRow = ReadData(numeroCheptel, periode, critere)
        ' A single loaded row is always given position 1, and no matching row gives Nothing.
        If (dRow IsNot Nothing) Then Return New SuiviApca(dRow, 1)
        Return Nothing
    End Function
#End Region

End Class
End Namespace
