Imports GallaTor.Legacy.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Lordaren.Extensions
Imports Microsoft.Data.SqlClient

Namespace Belterex
    ''' <summary>
    ''' Boucle ovine/caprine
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class BoucleOvinCaprin
        Inherits DataEntity
        Implements ICopyable(Of BoucleOvinCaprin)

        ' Champs devant être sérialisés
        Private _NumFichierFabricant As String
        ''' <summary>
        ''' These fields are written and read back in the exact order used by
        ''' InternalSerializeOwnedData and InternalDeserializeOwnedData.
        ''' </summary>
        Private _PaysRepere As String
        Private _NumRepere As String
        Private _NumeroCheptel As IdentifiantCheptel
        Private _TypeCommande As String
        Private _SousTypeCommande As String
        Private _TypeRepere As String
        Private _PaysOrigine As String
        Private _CodeCouleur As String
        Private _CodePartieMale As String
        Private _CodeProduit As String
        Private _LibProduit As String
        Private _IndicatifMarquage As String

        ''' <summary>
        ''' The constructor is private, so instances come only from the Load functions and from
        ''' deserialization.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#Region " Dé/Sérialisation "
        ''' <summary>
        ''' Constructeur de sérialisation. Ce constructeur est appelé pendant la désérialisation, reconstitue l'objet à partir des données du stream.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation.</param>
        ''' <remarks>Méthode implémentée dans la classe Class amenée à être dé/sérialisée</remarks>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Méthode utilisée pendant la sérialisation (de binary ou Soap) pour itérer la sérialisation.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation</param>
        ''' <remarks>Méthode implémentée dans la classe de base afin de permettre une surcharge lors de l'héritage.</remarks>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' Propagation à la classe de base
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Méthode de sérialisation/désérialisation des champs appartenant à l'objet courant
        ''' </summary>
        ''' <param name="writer">Objet <see cref="SerializationWriter" /> définissant le stream de sérialisation et les méthodes servant à la sérialisation</param>
        ''' <param name="context">Objet spécifiant le contexte de sérialisation. Ce paramètre peut posséder n'importe qu'elle valeur.</param>
        ''' <remarks>Cette méthode doit être surchargée par toutes les classes sérialisables possédant des champs de données.
        ''' Notez que la première instruction est presque toujours un appel à la même méthode de la classe de base, afin de sérialiser/désérialiser
        ''' les champs propres aux membres des classes de base.</remarks>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

            ' Propagation à la classe de base
            MyBase.InternalSerializeOwnedData(writer, context)

            ' Sérialisation des données appartenant aux classes dérivées
            writer.WriteOptimized(_NumFichierFabricant)
            ' The write order must match the read order in InternalDeserializeOwnedData field for
            ' field, after the base class data. A field added, removed or moved on one side only
            ' shifts every later value in the stream.
            writer.WriteOptimized(_PaysRepere)
            writer.WriteOptimized(_NumRepere)
            ' The herd identifier is an object, not a string, so it is written with WriteObject
            ' and must be read back with ReadObject and a cast.
            writer.WriteObject(_NumeroCheptel)
            writer.WriteOptimized(_TypeCommande)
            writer.WriteOptimized(_SousTypeCommande)
            writer.WriteOptimized(_TypeRepere)
            writer.WriteOptimized(_PaysOrigine)
            writer.WriteOptimized(_CodeCouleur)
            writer.WriteOptimized(_CodePartieMale)
            writer.WriteOptimized(_CodeProduit)
            writer.WriteOptimized(_LibProduit)
            writer.WriteOptimized(_IndicatifMarquage)
        End Sub

        ''' <summary>
        ''' Méthode de sérialisation/désérialisation des champs appartenant à l'objet courant
        ''' </summary>
        ''' <param name="reader">Objet <see cref="SerializationReader" /> définissant le stream de désérialisation et les méthodes servant à la désérialisation</param>
        ''' <param name="context">Objet spécifiant le contexte de sérialisation. Ce paramètre peut posséder n'importe qu'elle valeur.</param>
        ''' <remarks>Cette méthode doit être surchargée par toutes les classes sérialisables possédant des champs de données.
        ''' Notez que la première instruction est presque toujours un appel à la même méthode de la classe de base, afin de sérialiser/désérialiser
        ''' les champs propres aux membres des classes de base.</remarks>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))

            ' Propagation à la classe de base
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                ' Désérialisation des données appartenant à la classe courante
                Me._NumFichierFabricant = .ReadOptimizedString()
                ' Each field is read in the same position it was written, so this list must stay
                ' aligned with the writes.
                Me._PaysRepere = .ReadOptimizedString()
                Me._NumRepere = .ReadOptimizedString()
                Me._NumeroCheptel = CType(.ReadObject(), IdentifiantCheptel)
                Me._TypeCommande = .ReadOptimizedString()
                Me._SousTypeCommande = .ReadOptimizedString()
                Me._TypeRepere = .ReadOptimizedString()
                Me._PaysOrigine = .ReadOptimizedString()
                Me._CodeCouleur = .ReadOptimizedString()
                Me._CodePartieMale = .ReadOptimizedString()
                Me._CodeProduit = .ReadOptimizedString()
                Me._LibProduit = .ReadOptimizedString()
                Me._IndicatifMarquage = .ReadOptimizedString()
            End With
        End Sub

        ''' <summary>
        ''' Copie de l'objet par sérialisation
        ''' </summary>
        Public Shadows Function Copy() As BoucleOvinCaprin Implements ICopyable(Of BoucleOvinCaprin).Copy
            Return CType(MyBase.CopyCore(), BoucleOvinCaprin)
        End Function
#End Region

#Region " Propriétés "
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' The identity is the country code and tag number joined by a space. A Nothing
                ' part concatenates as empty, so a missing number gives the country code followed
                ' by a trailing space.
                Return _PaysRepere & " " & _NumRepere
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Boucles ovines/caprines"
            End Get
        End Property
#End Region

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException(NameOf(dRow))

            ' Columns read with plain ToString turn a DB null into an empty string rather than
            ' throwing.
            Me._NumFichierFabricant = dRow("FicFab").ToString()
            Me._PaysRepere = dRow("CpRep").ToString()
            Me._NumRepere = dRow("NumRep").ToString()
            ' The herd identifier is rebuilt from two separate columns, the herd's country code
            ' and its number.
            Me._NumeroCheptel = New IdentifiantCheptel(dRow("CpCheptel").ToString(), dRow("Cheptel").ToString())
            Me._TypeCommande = dRow("TyComm").ToString()
            Me._SousTypeCommande = dRow("SsTyCo").ToString()
            Me._TypeRepere = dRow("TypRep").ToString()
            Me._PaysOrigine = (If(Not dRow.IsNull("CpOr"), dRow("CpOr").ToString(), String.Empty))
            Me._CodeCouleur = dRow("CodCoul").ToString()
            Me._CodePartieMale = dRow("CoPaMa").ToString()
            Me._CodeProduit = dRow("CodPdt").ToString()
            Me._LibProduit = dRow("LibPdt").ToString()
            Me._IndicatifMarquage = (If(Not dRow.IsNull("IndicatifFR"), dRow("IndicatifFR").ToString(), String.Empty))
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' The reload uses all five key parts, including the manufacturer file number, so
                ' it targets the same row that the five-argument Load would.
                Return ReadData(Me._PaysRepere, Me.NumRepere, Me._TypeCommande, Me._SousTypeCommande, Me._NumFichierFabricant)
            End Get
        End Property

#Region " Propriétés "
        Public ReadOnly Property NumFichierFabriquant As String
            Get
                Return Me._NumFichierFabricant
            End Get
        End Property

        Public ReadOnly Property PaysRepere As String
            Get
                Return Me._PaysRepere
            End Get
        End Property

        Public ReadOnly Property NumRepere As String
            Get
                Return Me._NumRepere
            End Get
        End Property

        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
            Get
                Return Me._NumeroCheptel
            End Get
        End Property

        Public ReadOnly Property TypeBoucle As String
            Get
                ' The type and subtype are concatenated with no separator. For example, "I" and
                ' "1" give "I1", the value HasDeuxiemeRepere tests for.
                Return Me._TypeCommande & Me._SousTypeCommande
            End Get
        End Property

        Public ReadOnly Property TypeCommande As String
            Get
                Return Me._TypeCommande
            End Get
        End Property

        Public ReadOnly Property SousTypeCommande As String
            Get
                Return Me._SousTypeCommande
            End Get
        End Property

        Public ReadOnly Property TypeRepere As String
            Get
                Return Me._TypeRepere
            End Get
        End Property

        Public ReadOnly Property PaysOrigine As String
            Get
                Return Me._PaysOrigine
            End Get
        End Property

        Public ReadOnly Property CodeCouleur As String
            Get
                Return Me._CodeCouleur
            End Get
        End Property

        Public ReadOnly Property CodePartieMale As String
            Get
                Return Me._CodePartieMale
            End Get
        End Property

        Public ReadOnly Property CodeProduit As String
            Get
                Return Me._CodeProduit
            End Get
        End Property

        Public ReadOnly Property LibProduit As String
            Get
                Return Me._LibProduit
            End Get
        End Property

        Public ReadOnly Property IndicatifMarquage As String
            Get
                Return Me._IndicatifMarquage
            End Get
        End Property

        Public ReadOnly Property NumRepereFormatted() As String
            Get
                ' A Nothing or empty number gives an empty string before any formatting is
                ' attempted.
                If String.IsNullOrEmpty(Me._NumRepere) Then
                    Return String.Empty
                Else
                    If Me._PaysRepere = "FR" Then
                        ' Only French numbers are reformatted. The trimmed number goes through
                        ' CLng, which throws when it is not numeric, and then through a pattern of
                        ' eleven digit places split six and five. Numbers from other countries are
                        ' shown as stored.
                        Return Me._PaysRepere & " " & CLng(Me._NumRepere.Trim()).ToCustomString("000000 00000")
                    Else
                        Return Me._PaysRepere & " " & Me._NumRepere
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property NumOrdre() As String
            Get
                ' A Nothing or empty number, or any non-French number, gives an empty string.
                If String.IsNullOrEmpty(Me._NumRepere) Then
                    Return String.Empty
                Else
                    If Me._PaysRepere = "FR" Then
                        ' The first six characters of the trimmed number are dropped, matching the
                        ' six and five split used in NumRepereFormatted. For example,
                        ' "12345678901" gives "78901". A trimmed number shorter than six
                        ' characters makes Substring throw, and exactly six gives an empty string.
                        Return Me._NumRepere.Trim().Substring(6)
                    Else
                        Return String.Empty
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property Cheptel As Cheptel
            Get
                ' Cheptel.Load is called on every read, and nothing is cached here.
                Return Cheptel.Load(Me._NumeroCheptel)
            End Get
        End Property

        ''' <summary>
        ''' There are three outcomes. UseDefault means the question does not apply because the tag
        ''' is not I1. False means no matching I2 tag was found, and True means one was found. The
        ''' lookup queries the database on every read.
        ''' </summary>
        Public ReadOnly Property HasDeuxiemeRepere() As TriState
            Get
                If Not String.Equals(Me.TypeBoucle, "I1") Then
                    ' Seul les boucles de premiéres type I1 peuvent posséder un deuxiéme repere.
                    Return TriState.UseDefault
                Else
                    ' The second tag is looked up by the same country and number with type "I" and
                    ' subtype "2". This uses the lookup without a manufacturer file, and type "I"
                    ' passes that overload's type check.
                    Dim boucle As BoucleOvinCaprin = Load(Me._PaysRepere, Me._NumRepere, "I", "2")
                    If boucle Is Nothing Then
                        Return TriState.False
                    Else
                        Return TriState.True
                    End If
                End If
            End Get
        End Property
#End Region

        ''' <summary>
        ''' This read is shared by the five-argument Load and by ReloadDataRow, so both always hit
        ''' the same procedure with the same keys.
        ''' </summary>
        Private Shared Function ReadData(codePays As String, numRepere As String, typeCommande As String, sousTypeCommande As String, numFichierFabricant As String) As DataRow
            Return CType(NewEdeDataWorker.NewInstance(), SqlServerWorker).GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_REPOC",
                                                                                     New SqlParameter("@CpRep", codePays),
                                                                                     New SqlParameter("@NumRep", numRepere),
                                                                                     New SqlParameter("@TyComm", typeCommande),
                                                                                     New SqlParameter("@SsTyCo", sousTypeCommande),
                                                                                     New SqlParameter("@FicFab", numFichierFabricant))
        End Function

        Public Shared Function Load(codePays As String, numRepere As String, typeCommande As String, sousTypeCommande As String, numFichierFabricant As String) As BoucleOvinCaprin
            Dim dRow As DataRow = ReadData(codePays, numRepere, typeCommande, sousTypeCommande, numFichierFabricant)
            ' No matching row gives Nothing rather than an exception.
            If dRow Is Nothing Then
                Return Nothing
            End If
            Return New BoucleOvinCaprin(dRow, 1)
        End Function

        Public Shared Function Load(codePays As String, numRepere As String, typeCommande As String, sousTypeCommande As String) As BoucleOvinCaprin
            ' Only types "I" and "R" may be looked up without the manufacturer file. A Nothing
            ' type compares unequal to both and is rejected here too.
            If typeCommande <> "I" And typeCommande <> "R" Then Throw New ArgumentException("Ce type de recherche n'est valable que pour les repère de première identification et pour les repère provisoires.")
            ' The manufacturer file number is not part of this lookup.
            Dim dRow As DataRow = CType(NewEdeDataWorker.NewInstance(), SqlServerWorker).GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_REPOC_SansFicFab",
                                                                                                    New SqlParameter("@CpRep", codePays),
                                                                                                    New SqlParameter("@NumRep", numRepere),
                                                                                                    New SqlParameter("@TyComm", typeCommande),
                                                                                                    New SqlParameter("@SsTyCo", sousTypeCommande))
            If dRow Is Nothing Then
                Return Nothing
            End If
            Return New BoucleOvinCaprin(dRow, 1)
        End Function

    End Class
End Namespace
