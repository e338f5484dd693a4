Option Explicit On
Option Infer Off
Option Strict On

Imports GallaTor.FastSerializer
Imports GallaTor.Extensions
Imports Lordaren.Data
Imports Microsoft.Data

Namespace Belterex
''' <summary>
''' Taux d'activité d'un agent CL
''' </summary>
<Serializable> _
Public NotInheritable Class TauxActiviteAgentCL
    Inherits GallaTor.Objets.Core.DataEntity
    Implements GallaTor.Objets.Core.ICopyable(Of TauxActiviteAgentCL)

#Region "Membres privés"
    ''' <summary>
    ''' Fields are filled from the row or from the binary stream. A new field needs matching lines
    ''' in FillEntityFromDataRow and in both serialization methods.
    ''' </summary>
    Private _TxActi As Double
    Private _NumOcl As String
    Private _DateDeb As DateOnly
    Private _DateFin As DateOnly
    Private _NAgent As String
    Private _DMAJ As Date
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

        ' Serialize TauxActiviteAgentCL owned data
        writer.Write(_TxActi)
        ' The rate just above is written with plain Write and read back with ReadDouble. These
        ' writes must keep the same order and types as the reads in InternalDeserializeOwnedData.
        writer.WriteOptimized(_NumOcl)
        ' The DateOnly values use the optimized DateOnly form and are matched by
        ' ReadOptimizedDateOnly.
        writer.WriteOptimized(_DateDeb)
        writer.WriteOptimized(_DateFin)
        writer.WriteOptimized(_NAgent)
        writer.WriteOptimized(_DMAJ)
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

        ' Deserialize TauxActiviteAgentCL owned data
        With reader
            ' Reads mirror the writes one for one, including the plain double first and the two
            ' DateOnly values.
            _TxActi = .ReadDouble
            _NumOcl = .ReadOptimizedString
            _DateDeb = .ReadOptimizedDateOnly
            _DateFin = .ReadOptimizedDateOnly
            _NAgent = .ReadOptimizedString
            _DMAJ = .ReadOptimizedDateTime
        End With
    End Sub
#End Region

#Region "Interface ICopyable"
    ''' <summary>
    ''' Copy courante
    ''' </summary>
    Public Shadows Function Copy() As TauxActiviteAgentCL Implements GallaTor.Objets.Core.ICopyable(Of TauxActiviteAgentCL).Copy
        Return DirectCast(Me.CopyCore(), TauxActiviteAgentCL)
    End Function
#End Region

#Region "Propriétés d'une séance agent/cheptel"
    ''' <summary>
    ''' Retourne l'agent et la date de début
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            ' ToShortDateString follows the current culture, so the date part of this identity can
            ' differ between machines even though the outer format is invariant.
            Return "{0}-{1}".ToFormatInvariant(_NAgent, _DateDeb.ToShortDateString)
        End Get
    End Property

    ''' <summary>
    ''' Type d'entité Metier
    ''' </summary>
    ''' <value>Type d'entité Metier</value>
    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Taux d'activité d'un agent CL"
        End Get
    End Property

    ''' <summary>
    ''' Rempli l'entité à partir du dictionnaire
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        If (dRow Is Nothing) Then Throw New ArgumentNullException("dRow")

        ' TXACTI and DMAJ are converted without a NULL test, so a NULL in either makes CDbl or
        ' CDate throw. The two dates go through DateOnlyHelper.FromDB.
        _TxActi = CDbl(dRow.Item("TXACTI"))
        _NumOcl = dRow.Item("NUMOCL").ToString
        _DateDeb = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DATEDEB")
        _DateFin = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "DATEFIN")
        _NAgent = dRow.Item("NAGENT").ToString
        _DMAJ = CDate(dRow.Item("DMAJ"))
    End Sub

    ''' <summary>
    ''' Relecture du dictionnaire de données
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            ' Reload sends the row's own agent number, which need not name a sector.
            Return ReadData(Me.NumeroOcl, Me.NumeroControleur, Me.DateDebut)
        End Get
    End Property

    ''' <summary>
    ''' Taux d'activité 
    ''' </summary>
    Public ReadOnly Property TauxActivite As Double
        Get
            ' _TxActi holds the raw TXACTI value, and this property scales it by 100: 80 gives
            ' 0.8, and 100 gives 1.0.
            Return Me._TxActi / 100.0
        End Get
    End Property

    ''' <summary>
    ''' Numéro d'oclcalisation 
    ''' </summary>
    Public ReadOnly Property NumeroOcl As String
        Get
            Return Me._NumOcl
        End Get
    End Property

    ''' <summary>
    ''' Date de début 
    ''' </summary>
    Public ReadOnly Property DateDebut As DateOnly
        Get
            Return Me._DateDeb
        End Get
    End Property

    ''' <summary>
    ''' Date de fin 
    ''' </summary>
    Public ReadOnly Property DateFin As DateOnly
        Get
            Return Me._DateFin
        End Get
    End Property

    ''' <summary>
    ''' Numéro d'agent CL 
    ''' </summary>
    Public ReadOnly Property NumeroControleur As String
        Get
            Return Me._NAgent
        End Get
    End Property

    ''' <summary>
    ''' Numéro du secteur, extrait du numéro de contrôleur.
    ''' </summary>
    ''' <value>Numéro de secteur.</value>
    Public ReadOnly Property NumeroSecteur As String
        Get
            ' Examples: "345" is returned as is, "12345" gives "345", and any other length, such
            ' as "1234", gives an empty string.
            If String.IsNullOrEmpty(_NAgent) Then Return String.Empty
            If _NAgent.Length = 3 Then Return _NAgent
            If _NAgent.Length <> 5 Then Return String.Empty
            Return _NAgent.Substring(2, 3)
        End Get
    End Property

    ''' <summary>
    ''' Secteur du contrôleur
    ''' </summary>
    ''' <value>Secteur</value>
    Public ReadOnly Property Secteur As Secteur
        Get
            Return Lordaren.Elevage.Objets.Belterex.Secteur.GetSecteur(Me.NumeroSecteur)
        End Get
    End Property

    ''' <summary>
    ''' Nom du contrôleur
    ''' </summary>
    ''' <value>Nom du contrôleur</value>
    Public ReadOnly Property NomControleur As String
        Get
            ' Secteur performs a lookup on each access, so it is read once into a local. A number
            ' with no sector gives an empty name.
            Dim sect As Secteur = Me.Secteur
            If sect Is Nothing Then Return String.Empty
            Return sect.NomControleur
        End Get
    End Property

    ''' <summary>
    ''' Nom complet du contrôleur
    ''' </summary>
    ''' <value>Nom complet du contrôleur</value>
    Public ReadOnly Property NomControleurComplet As String
        Get
            Dim sect As Secteur = Me.Secteur
            If sect Is Nothing Then Return String.Empty
            Return sect.NomControleurComplet
        End Get
    End Property

    ''' <summary>
    ''' Date de mise à jour
    ''' </summary>
    ''' <value>Date de mise à jour</value>
    Public ReadOnly Property DateMaj As Date
        Get
            Return Me._DMAJ
        End Get
    End Property
#End Region

#Region "Chargement des données"
    ''' <summary>
    ''' Lecture du taux d'activité
    ''' </summary>
    ''' <param name="numOcl">Numéro d'oclcalisation</param>
    ''' <param name="nAgent">Numéro de l'agent</param>
    ''' <param name="dtDebut">Date début de session</param>
    ''' <returns>DataRow</returns>
    Private Shared Function ReadData(numOcl As String, nAgent As String, dtDebut As DateOnly) As DataRow
        Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                 "belterex.sp_get_CL_RFTXACTI_Id",
                                                 New SqlClient.SqlParameter("@NUMOCL", numOcl),
                                                 New SqlClient.SqlParameter("@NAGENT", nAgent),
                                                 New SqlClient.SqlParameter("@DATEDEB", dtDebut))
    End Function

    ''' <summary>
    ''' LOAD : taux d'activité d'un agent CL
    ''' </summary>
    ''' <param name="numOcl">Numéro d'oclcalisation</param>
    ''' <param name="controleur">Secteur de l'agent</param>
    ''' <param name="dtDebut">Date début de session</param>
    ''' <returns>TauxActiviteAgentCL</returns>
    Public Shared Function Load(numOcl As String, controleur As Secteur, dtDebut As DateOnly) As TauxActiviteAgentCL
        ' Only the sector is checked; numOcl goes to the procedure as given.
        If controleur Is Nothing Then Throw New ArgumentNullException("controleur")

        Dim dRow As DataRow = ReadData(numOcl, controleur.NumeroControleur, dtDebut)
        ' A single loaded row is always given position 1, and no matching row gives Nothing.
        If (dRow IsNot Nothing) Then Return New TauxActiviteAgentCL(dRow, 1)
        Return Nothing
    End Function

    ''' <summary>
    ''' LOAD : taux d'activité d'un agent CL à une date
    ''' </summary>
    ''' <param name="numOcl">Numéro d'oclcalisation</param>
    ''' <param name="controleur">Secteur de l'agent</param>
    ''' <param name="dtRech">Date à rechercher</param>
    ''' <returns>TauxActiviteAgentCL</returns>
    Public Shared Function LoadDateRech(numOcl As String, controleur As Secteur, dtRech As DateOnly) As TauxActiviteAgentCL
        If controleur Is Nothing Then Throw New ArgumentNullException("controleur")

        ' Unlike Load, which passes an exact start date, this procedure receives a search date,
        ' and the procedure decides which row matches it.
        Dim dRow As DataRow = NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                 "belterex.sp_get_CL_RFTXACTI_OclAgentDtRech",
                                                 New SqlClient.SqlParameter("@NUMOCL", numOcl),
                                                 New SqlClient.SqlParameter("@NAGENT", controleur.NumeroControleur),
                                                 New SqlClient.SqlParameter("@DtRech", dtRech))
        If (dRow IsNot Nothing) Then Return New TauxActiviteAgentCL(dRow, 1)
        Return Nothing
    End Function

#End Region

End Class
End Namespace
