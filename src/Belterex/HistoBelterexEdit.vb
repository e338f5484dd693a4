Imports System.Runtime.Serialization

Namespace Belterex

    ''' <summary>
    ''' Classe permettant de manipuler les données des editions BELTEREX.
    ''' </summary>
    ''' <remarks>Classe non modifiable</remarks>
    <Serializable()> _
    Public NotInheritable Class HistoBelterexEdit

        Inherits GallaTor.Objets.Core.DataEntity
        Implements GallaTor.Objets.Core.ICopyable(Of HistoBelterexEdit)

#Region " Déclaration des variables "

        ''' <summary>
        ''' The herd identifier is always built with country "FR" in FillEntityFromDataRow; only the
        ''' herd number comes from the row.
        ''' </summary>
        Private _NumeroCheptel As IdentifiantCheptel  'Numéro nationale du cheptel
        Private _DtHeEdition As Date        'Date de l'édition
        Private _NbPages As Short           'Nombre de pages de l'édition
        Private _TypeDocument As String     'Type de document de l'édition
        Private _LibTypeDocument As String  'Libelle du type de document de l'édition
        Private _PremierFolio As Short      'Premier folio de l'édition
        Private _NbBovinsValide As Short    'Nombre de bovins validés (Livre) ou déclarés (Contrôle laitier)
        Private _NbBovinsAValider As Short  'Nombre de bovins à valider
        ''' <summary>
        ''' The period bounds are compared by exact equality in
        ''' HistoBelterexEditCollection.GetLastEditionLivreBovin against the first and last day of an
        ''' Annee.
        ''' </summary>
        Private _DtDebPeriode As DateOnly
        Private _DtFinPeriode As DateOnly

#End Region

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur privé, utilisé lors pour l'animation de l'objet
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre dRow est nul</exception>
        ''' <exception cref="System.ArgumentOutOfRangeException">Le paramètre rowPosition est inférieur à zéro</exception>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Constructeur privé, utilisé lors de la désérialisation de l'objet (perte de l'état de l'objet)
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation - Dé-sérialisation "

        ''' <summary>
        ''' Sérialise l'objet
        ''' </summary>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                                           ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub 'GetObjectData

        ''' <summary>
        ''' Sérialise les données propres au type métier
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre writer est nul</exception>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, _
                                                           ByVal context As Object)
            If (writer Is Nothing) Then Throw New ArgumentNullException("writer")

            ' Base data comes first, then these ten fields. Order and types here are the stream
            ' format. Each write must match the read of the same type at the same position in
            ' InternalDeserializeOwnedData, for example Short with ReadOptimizedInt16 and DateOnly
            ' with ReadOptimizedDateOnly.
            MyBase.InternalSerializeOwnedData(writer, context)

            'Ecriture de l'état de l'objet
            writer.WriteObject(Me._NumeroCheptel)
            writer.WriteOptimized(Me._DtHeEdition)
            writer.WriteOptimized(Me._NbPages)
            writer.WriteOptimized(Me._TypeDocument)
            writer.WriteOptimized(Me._LibTypeDocument)
            writer.WriteOptimized(Me._PremierFolio)
            writer.WriteOptimized(Me._NbBovinsValide)
            writer.WriteOptimized(Me._NbBovinsAValider)
            writer.WriteOptimized(Me._DtDebPeriode)
            writer.WriteOptimized(Me._DtFinPeriode)
        End Sub

        ''' <summary>
        ''' Désérialise les données propres au type métier
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">Le paramètre reader est nul</exception>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, _
                                                             ByVal context As Object)
            If (reader Is Nothing) Then Throw New ArgumentNullException("reader")

            ' Reads in the write order. Changing either side alone misaligns every field after the
            ' change.
            MyBase.InternalDeserializeOwnedData(reader, context)

            'Lecture de l'état de l'objet
            With reader
                Me._NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
                Me._DtHeEdition = .ReadOptimizedDateTime
                Me._NbPages = .ReadOptimizedInt16
                Me._TypeDocument = .ReadOptimizedString
                Me._LibTypeDocument = .ReadOptimizedString
                Me._PremierFolio = .ReadOptimizedInt16
                Me._NbBovinsValide = .ReadOptimizedInt16
                Me._NbBovinsAValider = .ReadOptimizedInt16
                Me._DtDebPeriode = .ReadOptimizedDateOnly
                Me._DtFinPeriode = .ReadOptimizedDateOnly
            End With
        End Sub

#End Region

#Region " Méthodes de copie "

        ''' <summary>
        ''' Retourne une copie de l'édition
        ''' </summary>
        ''' <returns>Copie de l'edition</returns>
        Public Shadows Function Copy() As HistoBelterexEdit Implements GallaTor.Objets.Core.ICopyable(Of HistoBelterexEdit).Copy
            Return DirectCast(MyBase.CopyCore, HistoBelterexEdit)
        End Function

#End Region

#Region " Propriétés liées à l'entité métier "

        ''' <summary>
        ''' Retourne l'identité de l'entité métier
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' Formats as herd number, a dash, the document label, then the edition date in
                ' parentheses, in the current culture's short date form.
                Return Me._NumeroCheptel.Numero & "-" & Me._LibTypeDocument & " (" & Me._DtHeEdition.ToShortDateString & ")"
            End Get
        End Property

        ''' <summary>
        ''' Retourne le type d'EntiteMetier
        ''' </summary>
        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Editions BELTEREX d'un cheptel"
            End Get
        End Property

#End Region

#Region " Méthodes implémentées liées à l'entité métier "

        ''' <summary>
        ''' Rempli l'entité métier à partir d'une ligne de données
        ''' </summary>
        ''' <param name="dRow">Ligne de données contenant les données à utiliser pour l'entité métier</param>
        ''' <exception cref="System.ArgumentException">Le paramètre dRow ne contient pas de données</exception>        
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, _
                                                      ByVal rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")
            ' TDaEdit, NbPages and TypDoc have no null guard, so a DBNull in TDaEdit or NbPages
            ' makes CType throw InvalidCastException. Short fields hold at most 32767, and a
            ' larger page or animal count throws OverflowException. Null optional counts become 0.
            Dim dico As DictionarySpecialized.TypeDocumentDictionary

            'Récupération du numéro de cheptel
            Me._NumeroCheptel = New IdentifiantCheptel("FR", dRow("Cheptel").ToString)

            'Récupération de la date d'édition
            Me._DtHeEdition = CType(dRow("TDaEdit"), Date)

            'Récupération du nombre de pages
            Me._NbPages = CType(dRow("NbPages"), Short)

            'Récupération du type de document
            Me._TypeDocument = dRow("TypDoc").ToString
            dico = DictionarySpecialized.TypeDocumentDictionary.NewInstance
            ' The label is resolved once here, then stored and serialized with the object; the
            ' dictionary is not consulted again.
            Me._LibTypeDocument = dico.Item(Me._TypeDocument).LibRef

            'Récupération du premier folio
            Me._PremierFolio = If(dRow.IsNull("PremFolio"), CType(0, Short), CType(dRow("PremFolio"), Short))

            'Récupération du nombre de bovins validés
            Me._NbBovinsValide = If(dRow.IsNull("NbBovValid"), CType(0, Short), CType(dRow("NbBovValid"), Short))

            'Récupération du nombre de bovins à valider
            Me._NbBovinsAValider = If(dRow.IsNull("NbBovAValid"), CType(0, Short), CType(dRow("NbBovAValid"), Short))

            'Récupération de la date de début de période
            Me._DtDebPeriode = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDaDebPer")

            'Récupération de la date de fin de période
            Me._DtFinPeriode = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDaFinPer")
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                ' This entity is not reloaded from its own row. The Return only completes the
                ' getter.
                MyBase.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

#End Region

#Region " Propriétés ajoutées "

        ''' <summary>
        ''' Retourne le numéro de cheptel de l'édition
        ''' </summary>
        ''' <value>Identifiant métier du cheptel</value>
        Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
            Get
                Return Me._NumeroCheptel
            End Get
        End Property

        ''' <summary>
        ''' Retourne la date et heure de l'édition
        ''' </summary>
        ''' <value>DateTime</value>
        Public ReadOnly Property DateHeureEdition() As Date
            Get
                Return Me._DtHeEdition
            End Get
        End Property

        ''' <summary>
        ''' Retourne le nombre de pages de l'édition
        ''' </summary>
        ''' <value>Short</value>
        Public ReadOnly Property NombrePages() As Short
            Get
                Return Me._NbPages
            End Get
        End Property

        ''' <summary>
        ''' Retourne le type de document imprimé de l'édition
        ''' </summary>
        ''' <value>String</value>
        Public ReadOnly Property TypeDocument() As String
            Get
                Return Me._TypeDocument
            End Get
        End Property

        ''' <summary>
        ''' Retourne le libellé du type de document imprimé de l'édition
        ''' </summary>
        ''' <value>String</value>
        Public ReadOnly Property LibelleTypeDocument() As String
            Get
                Return Me._LibTypeDocument
            End Get
        End Property

        ''' <summary>
        ''' Retourne le premier folio de l'édition
        ''' </summary>
        ''' <value>Short</value>
        Public ReadOnly Property PremierFolio() As Short
            Get
                Return Me._PremierFolio
            End Get
        End Property

        ''' <summary>
        ''' Retourne le nombre de bovins validés de l'édition
        ''' </summary>
        ''' <value>Short</value>
        Public ReadOnly Property NombreBovinsValide() As Short
            Get
                Return Me._NbBovinsValide
            End Get
        End Property

        ''' <summary>
        ''' Retourne le nombre de bovins à valider
        ''' </summary>
        ''' <value>Short</value>
        Public ReadOnly Property NombreBovinsAValider() As Short
            Get
                Return Me._NbBovinsAValider
            End Get
        End Property

        ''' <summary>
        ''' Retourne la date de début de période
        ''' </summary>
        ''' <value>Date</value>
        Public ReadOnly Property DateDebutPeriode() As DateOnly
            Get
                Return Me._DtDebPeriode
            End Get
        End Property

        ''' <summary>
        ''' Retourne la date de fin de période
        ''' </summary>
        ''' <value>Date</value>
        Public ReadOnly Property DateFinPeriode() As DateOnly
            Get
                Return Me._DtFinPeriode
            End Get
        End Property

        ''' <summary>
        ''' Retourne le cheptel concerné par l'édition, null s'il n'existe plus
        ''' </summary>
        ''' <value>Cheptel</value>
        Public ReadOnly Property CheptelEdition() As Cheptel
            Get
                ' Loads from the database on every access; nothing is cached in this object.
                Return Cheptel.Load(Me._NumeroCheptel)
            End Get
        End Property

#End Region

    End Class

End Namespace
