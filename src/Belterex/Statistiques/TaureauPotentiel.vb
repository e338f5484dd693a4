Option Explicit On
Option Infer Off
Option Strict On

Imports GallaTor.FastSerializer
Imports GallaTor.Extensions
Imports Lordaren.Data
Imports Microsoft.Data

Namespace Belterex.Statistiques
''' <summary>
''' Objet TaureauPotentiel
''' </summary>
<Serializable> _
Public NotInheritable Class TaureauPotentiel
    Inherits GallaTor.Objets.Core.DataEntity
    Implements GallaTor.Objets.Core.ICopyable(Of TaureauPotentiel)

#Region "Membres privés"
    ''' <summary>
    ''' Every field is filled either from a data row by FillEntityFromDataRow or from the binary
    ''' stream by InternalDeserializeOwnedData. A new field needs matching lines in both of them and
    ''' in InternalSerializeOwnedData.
    ''' </summary>
    Private _NumBovin As IdentifiantBovin
    Private _NumeroCheptelPresence As IdentifiantCheptel
    Private _Nom As String
    Private _DtNaissance As Date
    Private _TypeRacialPere As String
    Private _TypeRacialMere As String
    Private _TypeRacialSujet As String
    Private _TypeGenealogie As String
    Private _IndicateurGenCertifiee As String
    Private _NbDescendantsCpb As Integer
    Private _NbDescendantsIpg As Integer
    Private _DernRefGenetique As String
    Private _DtDernRefGenetique As Date
#End Region

#Region "Constructeurs"
    ''' <summary>
    ''' New
    ''' </summary>
    Private Sub New(dRow As DataRow, rowPosition As Integer)
        ' The row is handed to the base class. The column mapping for this type is in
        ' FillEntityFromDataRow.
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

        ' Serialize TaureauPotentiel owned data
        writer.WriteObject(_NumBovin)
        ' The stream carries no field names, so the order and type of these writes must stay
        ' identical to the reads in InternalDeserializeOwnedData. Inserting, removing or
        ' reordering a field makes every already serialized entry unreadable.
        writer.WriteObject(_NumeroCheptelPresence)
        writer.WriteOptimized(_Nom)
        writer.WriteOptimized(_DtNaissance)
        writer.WriteOptimized(_TypeRacialPere)
        writer.WriteOptimized(_TypeRacialMere)
        writer.WriteOptimized(_TypeRacialSujet)
        writer.WriteOptimized(_TypeGenealogie)
        writer.WriteOptimized(_IndicateurGenCertifiee)
        ' The counts use the optimized Int32 form and are read back with ReadOptimizedInt32.
        ' Changing the form on one side only shifts every later field.
        writer.WriteOptimized(_NbDescendantsCpb)
        writer.WriteOptimized(_NbDescendantsIpg)
        writer.WriteOptimized(_DernRefGenetique)
        writer.WriteOptimized(_DtDernRefGenetique)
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

        ' Deserialize TaureauPotentiel owned data
        With reader
            ' Reads mirror the writes one for one, starting with the two identifiers. DirectCast
            ' throws InvalidCastException when the object read is not of the expected type, which
            ' is what a shifted field layout produces.
            _NumBovin = DirectCast(.ReadObject(), IdentifiantBovin)
            _NumeroCheptelPresence = DirectCast(.ReadObject(), IdentifiantCheptel)
            _Nom = .ReadOptimizedString
            _DtNaissance = .ReadOptimizedDateTime
            _TypeRacialPere = .ReadOptimizedString
            _TypeRacialMere = .ReadOptimizedString
            _TypeRacialSujet = .ReadOptimizedString
            _TypeGenealogie = .ReadOptimizedString
            _IndicateurGenCertifiee = .ReadOptimizedString
            _NbDescendantsCpb = .ReadOptimizedInt32
            _NbDescendantsIpg = .ReadOptimizedInt32
            _DernRefGenetique = .ReadOptimizedString
            _DtDernRefGenetique = .ReadOptimizedDateTime
        End With
    End Sub
#End Region

#Region "Interface ICopyable"
    ''' <summary>
    ''' Copy courante
    ''' </summary>
    Public Shadows Function Copy() As TaureauPotentiel Implements GallaTor.Objets.Core.ICopyable(Of TaureauPotentiel).Copy
        Return DirectCast(Me.CopyCore(), TaureauPotentiel)
    End Function
#End Region

#Region "Propriétés d'un TaureauPotentiel"
    ''' <summary>
    ''' Retourne le numéro du bovin et le cheptel de présence
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            ' Empty when the bovine identifier is absent, so an entity without a key gives an
            ' empty identity rather than a partial one.
            If (_NumBovin IsNot Nothing) Then Return (_NumBovin.ToString + " - " + _NumeroCheptelPresence.ToString)
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Type d'entité Metier
    ''' </summary>
    ''' <value>Type d'entité Metier</value>
    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Taureau potentiel"
        End Get
    End Property

    ''' <summary>
    ''' Rempli l'entité à partir du dictionnaire
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        If (dRow Is Nothing) Then Throw New ArgumentNullException("dRow")

        ' The identifiers are always built, because ReloadDataRow and IdentiteEntiteMetier depend
        ' on them. A NULL key column becomes an empty string through ToString.
        _NumBovin = New IdentifiantBovin(dRow.Item("CpBovin").ToString, dRow.Item("NumBovin").ToString)
        _NumeroCheptelPresence = New IdentifiantCheptel(dRow.Item("CpCheptelPresence").ToString, dRow.Item("NumCheptelPresence").ToString)
        ' Optional text columns map NULL to an empty string, so these properties return an empty
        ' string rather than Nothing for a NULL column.
        _Nom = If(Not dRow.IsNull("Nom"), dRow.Item("Nom").ToString, String.Empty)
        ' DtNaissance, NbDescendantsCPB and NbDescendantsIPG are converted without a NULL test, so
        ' the procedure must return non-NULL values for them or CDate and CInt throw and the row
        ' does not load.
        _DtNaissance = CDate(dRow.Item("DtNaissance"))
        _TypeRacialPere = If(Not dRow.IsNull("TyRaPere"), dRow.Item("TyRaPere").ToString, String.Empty)
        _TypeRacialMere = If(Not dRow.IsNull("TyRaMere"), dRow.Item("TyRaMere").ToString, String.Empty)
        _TypeRacialSujet = dRow.Item("TyRaSujet").ToString
        _TypeGenealogie = If(Not dRow.IsNull("TypeGenealogie"), dRow.Item("TypeGenealogie").ToString, String.Empty)
        _IndicateurGenCertifiee = If(Not dRow.IsNull("IndicateurGenCertifie"), dRow.Item("IndicateurGenCertifie").ToString, String.Empty)
        _NbDescendantsCpb = CInt(dRow.Item("NbDescendantsCPB"))
        _NbDescendantsIpg = CInt(dRow.Item("NbDescendantsIPG"))
        _DernRefGenetique = If(Not dRow.IsNull("DernRefGen"), dRow.Item("DernRefGen").ToString, String.Empty)
        ' A missing date is stored as Date.MinValue. Use HasReferenceGenetique, which tests the
        ' reference text, to know whether a reference exists.
        _DtDernRefGenetique = If(Not dRow.IsNull("DernDateRefGen"), CDate(dRow.Item("DernDateRefGen")), Date.MinValue)
    End Sub

    ''' <summary>
    ''' Relecture du dictionnaire de données
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            ' Reloads the single row for the same bovine and herd pair. ReadData throws
            ' ArgumentNullException if either key is Nothing.
            Return ReadData(_NumBovin, _NumeroCheptelPresence)
        End Get
    End Property

    ''' <summary>
    ''' Numéro de bovin 
    ''' </summary>
    Public ReadOnly Property NumeroBovin As IdentifiantBovin
        Get
            Return Me._NumBovin
        End Get
    End Property

    ''' <summary>
    ''' Numéro de bovin formaté
    ''' </summary>
    Public ReadOnly Property NumBovinFormatted As String
        Get
            Return If(_NumBovin IsNot Nothing, Me._NumBovin.IdentifiantBovinFormatted, String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' Numéro du cheptel de présence
    ''' </summary>
    Public ReadOnly Property NumeroCheptelPresence As IdentifiantCheptel
        Get
            Return Me._NumeroCheptelPresence
        End Get
    End Property

    ''' <summary>
    ''' Cheptel de présence
    ''' </summary>
    ''' <value>Cheptel</value>
    Public ReadOnly Property CheptelPresence As Cheptel
        Get
            ' Loads the herd again on every access, because nothing is cached here. Keep the
            ' result in a local when it is read several times.
            Return Lordaren.Elevage.Objets.Belterex.Cheptel.Load(Me._NumeroCheptelPresence)
        End Get
    End Property

    ''' <summary>
    ''' Nom 
    ''' </summary>
    Public ReadOnly Property Nom As String
        Get
            Return Me._Nom
        End Get
    End Property

    ''' <summary>
    ''' Date de naissance 
    ''' </summary>
    Public ReadOnly Property DateNaissance As Date
        Get
            Return Me._DtNaissance
        End Get
    End Property

    ''' <summary>
    ''' Type racial du père 
    ''' </summary>
    Public ReadOnly Property TypeRacialPere As String
        Get
            Return Me._TypeRacialPere
        End Get
    End Property

    ''' <summary>
    ''' Type racial de la mère 
    ''' </summary>
    Public ReadOnly Property TypeRacialMere As String
        Get
            Return Me._TypeRacialMere
        End Get
    End Property

    ''' <summary>
    ''' Type racial 
    ''' </summary>
    Public ReadOnly Property TypeRacialSujet As String
        Get
            Return Me._TypeRacialSujet
        End Get
    End Property

    ''' <summary>
    ''' Type de généalogie 
    ''' </summary>
    Public ReadOnly Property TypeGenealogie As String
        Get
            Return Me._TypeGenealogie
        End Get
    End Property

    ''' <summary>
    ''' Indicateur de généalogie certifiée 
    ''' </summary>
    Public ReadOnly Property IndicateurGenealogieCertifiee As String
        Get
            Return Me._IndicateurGenCertifiee
        End Get
    End Property

    ''' <summary>
    ''' Nombre de descendants au CPB 
    ''' </summary>
    Public ReadOnly Property NombreDescendantsCpb As Integer
        Get
            Return Me._NbDescendantsCpb
        End Get
    End Property

    ''' <summary>
    ''' Nombre de descendants à l'IPG 
    ''' </summary>
    Public ReadOnly Property NombreDescendantsIpg As Integer
        Get
            Return Me._NbDescendantsIpg
        End Get
    End Property

    ''' <summary>
    ''' Date de la dernière référence génétique 
    ''' </summary>
    Public ReadOnly Property DateDerniereReferenceGenetique As Date
        Get
            Return Me._DtDernRefGenetique
        End Get
    End Property

    ''' <summary>
    ''' Dernière référence génétique 
    ''' </summary>
    Public ReadOnly Property DerniereReferenceGenetique As String
        Get
            Return Me._DernRefGenetique
        End Get
    End Property

    ''' <summary>
    ''' Indique si le bovin possède une référence génétique.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> si une référence génétique existe; sinon, <c>false</c>.
    ''' </value>
    Public ReadOnly Property HasReferenceGenetique As Boolean
        Get
            Return Not String.IsNullOrEmpty(Me._DernRefGenetique)
        End Get
    End Property

    ''' <summary>
    ''' Indique si le bovin possède des descendants.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> si le bovin a des descendants; sinon, <c>false</c>.
    ''' </value>
    Public ReadOnly Property HasDescendants As Boolean
        Get
            ' Sum of both descendant counts: 0 and 3 gives True, 0 and 0 gives False.
            Return _NbDescendantsCpb + _NbDescendantsIpg > 0
        End Get
    End Property

    ''' <summary>
    ''' Catégorie du taureau potentiel.
    ''' </summary>
    ''' <value>
    ''' La catégorie
    ''' </value>
    Public ReadOnly Property Categorie As TypeTaureauPotentiel
        Get
            ' Order matters: a known genetic reference wins over descendants, so a bull with both
            ' is AdnConnu, and Male is returned only when it has neither a reference nor any
            ' descendant.
            If HasReferenceGenetique Then
                Return TypeTaureauPotentiel.AdnConnu
            ElseIf HasDescendants Then
                Return TypeTaureauPotentiel.Taureau
            Else
                Return TypeTaureauPotentiel.Male
            End If
        End Get
    End Property
#End Region

#Region "Chargement des données"
    ''' <summary>
    ''' Lecture de la view
    ''' </summary>
    ''' <param name="bovin">Identifiant</param>
    ''' <param name="numeroCheptel">Cheptel de présence</param>
    ''' <returns>DataRow</returns>
    Private Shared Function ReadData(bovin As IdentifiantBovin, numeroCheptel As IdentifiantCheptel) As DataRow
        If (bovin Is Nothing) Then Throw New ArgumentNullException("bovin")
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")

        ' Returns the row from stats.sp_get_TAUREAUX_POTENTIELS matching the country code and
        ' number of both the bovine and the herd.
        Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure,
                                                 "stats.sp_get_TAUREAUX_POTENTIELS",
                                                 New SqlClient.SqlParameter("@CpBovin", bovin.CodePays),
                                                 New SqlClient.SqlParameter("@NumBovin", bovin.NumeroNational),
                                                 New SqlClient.SqlParameter("@CpCheptelDet", numeroCheptel.CodePays),
                                                 New SqlClient.SqlParameter("@NumCheptelDet", numeroCheptel.Numero))
    End Function

    ''' <summary>
    ''' LOAD : lecture depuis la BD
    ''' </summary>
    Public Shared Function Load(bov As Bovin, cheptPresence As Cheptel) As TaureauPotentiel
        If (bov Is Nothing) Then Throw New ArgumentNullException("bov")
        If (cheptPresence Is Nothing) Then Throw New ArgumentNullException("cheptPresence")

        ' Delegates to the identifier overload, which checks the extracted numbers again.
        Return Load(bov.Numero, cheptPresence.NumeroCheptel)
    End Function

    ''' <summary>
    ''' LOAD : lecture depuis la BD
    ''' </summary>
    Public Shared Function Load(bovin As IdentifiantBovin, numeroCheptel As IdentifiantCheptel) As TaureauPotentiel
        If (bovin Is Nothing) Then Throw New ArgumentNullException("bovin")
        If (numeroCheptel Is Nothing) Then Throw New ArgumentNullException("numeroCheptel")

        Dim dRow As DataRow = ReadData(bovin, numeroCheptel)
        ' A single loaded row is always given position 1. When no row matches, the result is
        ' Nothing rather than an exception.
        If (dRow IsNot Nothing) Then Return New TaureauPotentiel(dRow, 1)
        Return Nothing
    End Function
#End Region

End Class
End Namespace
