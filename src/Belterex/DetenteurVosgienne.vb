' Holder entity for the Vosgienne data, built on BaseDetenteur with its herd-management periods
' held as a lazily loaded sub-collection. Load and ReloadDataRow both fetch the row through
' ReadData, which calls belterex.sp_get_V_RVG_Detenteur with the country and holder number.
' PeriodesConduite queries its collection on first read and caches it behind a loaded flag, which
' FillEntityFromDataRow clears so that a refilled holder fetches its periods again. The flag and
' the cached collection are serialized together, so a deserialized copy keeps whatever was already
' loaded.
Imports Lordaren.Data
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core

Namespace Belterex
''' <summary>
'''D�tenteur de RVG vosgienne SO. Ex-'Vosgienne-Detenteurs'
''' </summary>
<Serializable()> _
Public NotInheritable Class DetenteurVosgienne
    Inherits BaseDetenteur
    Implements ICopyable(Of DetenteurVosgienne)

#Region "Champs"

    ''' <summary>
    '''Indicateur de chargement de la liste des 
    ''' </summary>
    Private _Loaded_PeriodesConduite As Boolean

    ''' <summary>
    '''P�riodes de conduite d'un cheptel
    ''' </summary>
    Private _PeriodesConduite As PeriodeConduiteCheptelVosgienneCollection

#End Region 'Champs

#Region "Ctor"

    ''' <summary>
    ''' Private: instances come from Load with rowPosition 1.
    ''' </summary>
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region 'Ctor

#Region "S�rialisation"

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    '''S�rialisation des donn�es perso de l'objet
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <param name="context"></param>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
        ' Base data is written first, then the flag and the collection as a pair.
        If (writer Is Nothing) Then Throw (New ArgumentNullException(NameOf(writer)))
        MyBase.InternalSerializeOwnedData(writer, context)
        writer.Write(_Loaded_PeriodesConduite)
        ' The collection may be Nothing when the periods were never read; WriteObject stores it as
        ' such.
        writer.WriteObject(_PeriodesConduite)
    End Sub

    ''' <summary>
    '''D�s�rialisation des donn�es perso de l'objet
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <param name="context"></param>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
        ' Reads the base part first, then the flag and the collection in the order they were
        ' written.
        If (reader Is Nothing) Then Throw (New ArgumentNullException(NameOf(reader)))
        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            _Loaded_PeriodesConduite = reader.ReadBoolean
            _PeriodesConduite = DirectCast(.ReadObject, PeriodeConduiteCheptelVosgienneCollection)
        End With
    End Sub

#End Region 'S�rialisation

#Region "Interface IEntiteMetier"

    ''' <summary>
    ''' The copy comes from CopyCore and is cast back to this type.
    ''' </summary>
    Public Function Copy() As DetenteurVosgienne Implements ICopyable(Of DetenteurVosgienne).Copy
        Return DirectCast(CopyCore(), DetenteurVosgienne)
    End Function

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "D�tenteur Vosgienne"
        End Get
    End Property
#End Region 'Interface IEntiteMetier

#Region "Rechargement initial"

    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        ' Base fields are filled first; the reset below discards periods that belonged to the
        ' previous data.
        MyBase.FillEntityFromDataRow(dRow, rowPosition)

        'R.A.Z. du chargement des sous-entit�s
        Me._Loaded_PeriodesConduite = False
        Me._PeriodesConduite = Nothing
    End Sub

    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ' Reload reads the holder again by its own country and number, through the same
            ' procedure as Load.
            Return ReadData(Me.PaysDetenteur, Me.NumeroDetenteur)
        End Get
    End Property

#End Region 'Rechargement initial

#Region "Propri�t�s"

    ''' <summary>
    '''P�riodes de conduite
    ''' </summary>
    Public ReadOnly Property PeriodesConduite As PeriodeConduiteCheptelVosgienneCollection
        Get
            ' On first read only: a Nothing result from Load is replaced by an empty collection,
            ' so the flag can be set and callers never get Nothing; for example a holder without
            ' periods gets an empty collection and no second query.
            If Not _Loaded_PeriodesConduite Then
                _PeriodesConduite = PeriodeConduiteCheptelVosgienneCollection.Load(Me)
                If _PeriodesConduite Is Nothing Then _PeriodesConduite = PeriodeConduiteCheptelVosgienneCollection.NewInstance
                Me._Loaded_PeriodesConduite = True
            End If
            Return _PeriodesConduite
        End Get
    End Property

    ''' <summary>
    '''P�riodes de conduite actives
    ''' </summary>
    Public ReadOnly Property PeriodesConduiteActives As PeriodeConduiteCheptelVosgienneCollection
        Get
            ' Builds a new collection on each call from the periods whose end date equals Nothing,
            ' the default value, and triggers the lazy load if needed.
            Return PeriodeConduiteCheptelVosgienneCollection.NewInstance(Me.PeriodesConduite.Where(Function(p) p.DateFinConduite = Nothing))
        End Get
    End Property

#End Region 'Propri�t�s

#Region "Shared"

    ''' <summary>
    ''' The Vosgienne holder is looked up by country code and holder number.
    ''' </summary>
    Private Shared Function ReadData(ByVal codePays As String, ByVal numDetenteur As String) As DataRow
        Return NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_V_RVG_Detenteur",
            New Microsoft.Data.SqlClient.SqlParameter("@PaysDetenteur", codePays),
            New Microsoft.Data.SqlClient.SqlParameter("@NumDetenteur", numDetenteur))
    End Function

    ''' <summary>
    '''Charge un d�tenteur
    ''' </summary>
    Public Shared Function Load(ByVal codePays As String, ByVal numDetenteur As String) As DetenteurVosgienne
        Dim dt = ReadData(codePays, numDetenteur)
        ' No row gives Nothing; otherwise the row becomes a holder with rowPosition 1.
        If dt IsNot Nothing Then Return New DetenteurVosgienne(dt, 1)
        Return Nothing
    End Function

#End Region 'Shared

End Class
End Namespace
