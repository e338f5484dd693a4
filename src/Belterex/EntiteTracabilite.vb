' Represents one traceability entity, identified by a country code and a number and read from
' belterex.sp_get_ENT. It carries the entity's species and species label, its capacity, INSEE
' commune code, address and management periods. Load calls ReadData and wraps a found row through
' the private constructor. FillEntityFromDataRow maps the columns, looks up the species label in
' the species dictionary, builds the SimpleAdresse and, as its last step, loads the periods for
' this entity. The ISimpleAdresse members forward to that address, and several of them strip
' asterisks from the text; the fast serializer writes and reads every field, address and periods
' included, in one fixed order.
Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports Lordaren.Core.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' There is no parameterless constructor, so instances come only from Load, from
    ''' deserialization or from Copy.
    ''' </summary>
    <Serializable()> Public Class EntiteTracabilite
        Inherits DataEntity
        Implements GallaTor.Domain.Entities.ISimpleAdresse
        Implements ICopyable(Of EntiteTracabilite)

#Region " Champs privés "
        ''' <summary>
        ''' Holds every name and address value; all ISimpleAdresse members of this class read from
        ''' it.
        ''' </summary>
        Private _MyAdresse As SimpleAdresse

        ''' <summary>
        ''' Country code and number together are the key for ReadData and ReloadDataRow. The number
        ''' is stored as read and is trimmed only where it is exposed.
        ''' </summary>
        Private _CpEntite As String
        Private _NumEntite As String
        Private _Espece As String
        Private _LibEspece As String
        ''' <summary>
        ''' Int64 to match the cast in FillEntityFromDataRow; a null Capacite column is stored as 0.
        ''' </summary>
        Private _Capacite As Int64
        ''' <summary>
        ''' Set to Nothing when the Commune column is null, unlike the code and species fields,
        ''' which always come from ToString.
        ''' </summary>
        Private _CommuneINSEE As String
        ''' <summary>
        ''' Loaded at the end of each fill; the Periodes property swaps a Nothing value for an empty
        ''' collection.
        ''' </summary>
        Private _Periodes As EntiteTracabilitePeriodeCollection
#End Region

#Region " Constructeurs "
        ''' <summary>
        ''' Constructeur à usage interne
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            ' Called only from Load, with a row returned by ReadData.
            MyBase.New(dRow, rowPosition)
        End Sub

#Region " Method  de sérialisation binaire "
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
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
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ' Write order is: address object, six optimized values, then periods.
            ' InternalDeserializeOwnedData must read in exactly this order and with the same
            ' types.
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteObject(_MyAdresse)

            writer.WriteOptimized(_CpEntite)
            writer.WriteOptimized(_NumEntite)
            writer.WriteOptimized(_Espece)
            writer.WriteOptimized(_LibEspece)
            ' _Capacite is Int64, so the matching read is ReadOptimizedInt64, not the Int32
            ' variant.
            writer.WriteOptimized(_Capacite)
            writer.WriteOptimized(_CommuneINSEE)

            writer.WriteObject(_Periodes)
        End Sub

        ''' <summary>
        ''' Permet la désérialisation de l'objet depuis un flux d'octets
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                ' Each read mirrors the write at the same position in InternalSerializeOwnedData.
                _MyAdresse = CType(.ReadObject(), SimpleAdresse)

                _CpEntite = .ReadOptimizedString()
                _NumEntite = .ReadOptimizedString()
                _Espece = .ReadOptimizedString()
                _LibEspece = .ReadOptimizedString()
                _Capacite = .ReadOptimizedInt64()
                _CommuneINSEE = .ReadOptimizedString()

                _Periodes = CType(.ReadObject(), EntiteTracabilitePeriodeCollection)
            End With
        End Sub
#End Region

        ''' <summary>
        ''' Get identical copy of current object
        ''' </summary>
        Public Function Copy() As EntiteTracabilite Implements ICopyable(Of EntiteTracabilite).Copy
            ' The copy is produced by the base CopyCore and cast back to this type.
            Return CType(MyBase.CopyCore, EntiteTracabilite)
        End Function
#End Region

#Region " DataEntity Implementation "
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' Joins the country code, a space and the trimmed number; for example "FR" and
                ' "123 " give "FR 123".
                Return _CpEntite & " " & _NumEntite.Trim()
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Entité de gestion élémentaire de tracabilité"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            ' Every fill creates a new address object, replacing the one from any earlier fill.
            _MyAdresse = New SimpleAdresse
            ' The code, number and species columns go through ToString without a null test, so a
            ' null column there does not throw.
            _CpEntite = dRow.Item("CpEntite").ToString
            _NumEntite = dRow.Item("Entite").ToString
            _Espece = dRow.Item("Espece").ToString

            ' The label is read from the dictionary entry for the species code; what an unknown
            ' code yields depends on the dictionary's Item.
            Dim dico As DictionarySpecialized.EspeceDictionary = DictionarySpecialized.EspeceDictionary.NewInstance
            _LibEspece = dico.Item(_Espece).LibParam

            If Not dRow.IsNull("NomEntite") Then
                _MyAdresse.SetNom(dRow.Item("NomEntite").ToString())
            Else
                _MyAdresse.SetNom(String.Empty)
            End If

            ' A null capacity becomes 0, so Capacite cannot tell a missing value from a capacity
            ' of zero.
            If Not dRow.IsNull("Capacite") Then
                _Capacite = CType(dRow.Item("Capacite"), Int64)
            Else
                _Capacite = 0
            End If

            ' Nom and Adresse2 are set to empty when null. Adresse1, CPostal and NomCommune are
            ' set only when present, otherwise the new SimpleAdresse keeps its own values. A null
            ' Commune clears _CommuneINSEE.
            If Not dRow.IsNull("Adresse1") Then _MyAdresse.SetAdresse1(dRow.Item("Adresse1").ToString())
            If Not dRow.IsNull("Adresse2") Then
                _MyAdresse.SetAdresse2(dRow.Item("Adresse2").ToString())
            Else
                _MyAdresse.SetAdresse2(String.Empty)
            End If
            If Not dRow.IsNull("CPostal") Then _MyAdresse.SetCPostal(dRow.Item("CPostal").ToString())
            ' The INSEE code is kept apart from the address; the address gets the commune name
            ' from NomCommune instead.
            _CommuneINSEE = If(dRow.IsNull("Commune"), Nothing, dRow.Item("Commune").ToString())
            If Not dRow.IsNull("NomCommune") Then _MyAdresse.SetCommune(dRow.Item("NomCommune").ToString())
            ' Runs last, once code and number are set, because the period loader receives this
            ' entity itself.
            _Periodes = EntiteTracabilitePeriodeCollection.Load(Me)
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
            Get
                ' Uses the stored, untrimmed number, the same value that was passed to ReadData at
                ' load time.
                Return EntiteTracabilite.ReadData(_CpEntite, _NumEntite)
            End Get
        End Property
#End Region

#Region " ISimpleAdresse implémentation "
        Public ReadOnly Property Civilite() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Civilite
            Get
                ' Civilite and the members below that do not call Replace return the wrapped
                ' address values exactly as stored.
                Return _MyAdresse.Civilite
            End Get
        End Property

        Public ReadOnly Property Nom() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Nom
            Get
                ' Name-like outputs have every asterisk removed; a stored name "ABC*" is returned
                ' as "ABC".
                Return _MyAdresse.Nom.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property NomComplet() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.NomComplet
            Get
                Return _MyAdresse.NomComplet.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property Adresse1() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Adresse1
            Get
                ' Address lines, postal code, commune, phones, fax and mail are passed through
                ' without removing asterisks.
                Return _MyAdresse.Adresse1
            End Get
        End Property

        Public ReadOnly Property Adresse2() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Adresse2
            Get
                Return _MyAdresse.Adresse2
            End Get
        End Property

        Public ReadOnly Property CodePostal() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.CodePostal
            Get
                Return _MyAdresse.CodePostal
            End Get
        End Property

        Public ReadOnly Property Commune() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Commune
            Get
                Return _MyAdresse.Commune
            End Get
        End Property

        Public ReadOnly Property CodePostalCommuneComplet() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.CodePostalCommuneComplet
            Get
                Return _MyAdresse.CodePostalCommuneComplet
            End Get
        End Property

        Public ReadOnly Property Telephone1() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Telephone1
            Get
                Return _MyAdresse.Telephone1
            End Get
        End Property

        Public ReadOnly Property Telephone1Formatted() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Telephone1Formatted
            Get
                Return _MyAdresse.Telephone1Formatted
            End Get
        End Property

        Public ReadOnly Property Telephone2() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Telephone2
            Get
                Return _MyAdresse.Telephone2
            End Get
        End Property

        Public ReadOnly Property Telephone2Formatted() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Telephone2Formatted
            Get
                Return _MyAdresse.Telephone2Formatted
            End Get
        End Property

        Public ReadOnly Property Fax() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Fax
            Get
                Return _MyAdresse.Fax
            End Get
        End Property

        Public ReadOnly Property FaxFormatted() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.FaxFormatted
            Get
                Return _MyAdresse.FaxFormatted
            End Get
        End Property

        Public ReadOnly Property Mail() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.Mail
            Get
                Return _MyAdresse.Mail
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteFormatted() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.AdresseCompleteFormatted
            Get
                ' The asterisks are stripped after formatting, so any that the name or address
                ' lines carry into the formatted text are removed as well.
                Return _MyAdresse.AdresseCompleteFormatted.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteTelFaxFormatted() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.AdresseCompleteTelFaxFormatted
            Get
                Return _MyAdresse.AdresseCompleteTelFaxFormatted.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property NomContact() As String Implements GallaTor.Domain.Entities.ISimpleAdresse.NomContact
            Get
                ' The contact name has its asterisks stripped too, like Nom and NomComplet.
                Return _MyAdresse.NomContact.Replace("*", "")
            End Get
        End Property

        Public Function CompareAdresse(ByVal otherAdresse As GallaTor.Domain.Entities.ISimpleAdresse) As Boolean Implements GallaTor.Domain.Entities.ISimpleAdresse.CompareAdresse
            ' The comparison is delegated to the wrapped address, not built from the
            ' asterisk-stripped properties of this class.
            Return _MyAdresse.CompareAdresse(otherAdresse)
        End Function

        Public Function ToAdresse() As GallaTor.Domain.Entities.IAdresse Implements GallaTor.Domain.Entities.ISimpleAdresse.ToAdresse
            ' Both conversions call the wrapped address directly, so they do not pass through the
            ' asterisk stripping done above.
            Return _MyAdresse.ToAdresse
        End Function

        Public Function ToAdresse(ByVal pays As String) As GallaTor.Domain.Entities.IAdresse Implements GallaTor.Domain.Entities.ISimpleAdresse.ToAdresse
            Return _MyAdresse.ToAdresse(pays)
        End Function
#End Region

#Region " Propriétés "
        ''' <summary>
        ''' Pays de l'entité
        ''' </summary>
        Public ReadOnly Property PaysEntite() As String
            Get
                Return _CpEntite
            End Get
        End Property

        ''' <summary>
        ''' Numéro de l'entité
        ''' </summary>
        Public ReadOnly Property NumEntite() As String
            Get
                ' Trimmed on every read, the same way as in IdentiteEntiteMetier.
                Return _NumEntite.Trim()
            End Get
        End Property

        ''' <summary>
        ''' Code d'espèce de l'entité
        ''' </summary>
        Public ReadOnly Property Espece() As String
            Get
                Return _Espece
            End Get
        End Property

        ''' <summary>
        ''' Libellé d'espèce de l'entité
        ''' </summary>
        Public ReadOnly Property LibelleEspece() As String
            Get
                Return _LibEspece
            End Get
        End Property

        ''' <summary>
        ''' Capacité de l'entité 
        ''' </summary>
        Public ReadOnly Property Capacite() As Int64
            Get
                Return _Capacite
            End Get
        End Property

        ''' <summary>
        ''' Code de la commune de l'entité
        ''' </summary>
        Public ReadOnly Property CommuneInsee() As String
            Get
                Return _CommuneINSEE
            End Get
        End Property

        ''' <summary>
        ''' Périodes de gestion de l'entité
        ''' </summary>
        Public ReadOnly Property Periodes() As EntiteTracabilitePeriodeCollection
            Get
                ' Guarantees a non-Nothing result. The empty collection is stored in the field, so
                ' later reads return that same instance.
                If _Periodes Is Nothing Then _Periodes = EntiteTracabilitePeriodeCollection.NewInstance()
                Return _Periodes
            End Get
        End Property

        Public ReadOnly Property DernierePeriode() As EntiteTracabilitePeriode
            Get
                ' Reading through Periodes first ensures _Periodes is not Nothing before it is
                ' indexed.
                If Periodes.Count <> 0 Then
                    ' Returns the last item in collection order; with three periods, that is index
                    ' 2. Whether it is also the latest in time depends on the order produced by
                    ' EntiteTracabilitePeriodeCollection.Load.
                    Return _Periodes.Item(_Periodes.Count - 1)
                End If

                ' An empty period collection yields Nothing.
                Return Nothing
            End Get
        End Property
#End Region

#Region " Méthodes d'initialisation "
        ''' <summary>
        ''' Méthode d'accès aux données
        ''' </summary>
        Private Shared Function ReadData(ByVal cpEntite As String, ByVal numEntite As String) As DataRow
            ' The two codes go unchanged into @CpEntite and @Entite; nothing here checks them for
            ' Nothing.
            Dim myDataWorker As NewLordarenDataWorker = Data.NewEdeDataWorker.NewInstance

            ' The worker is cast to SqlServerWorker to reach GetDataRow; a worker of any other
            ' type fails the cast with InvalidCastException.
            Return CType(myDataWorker, SqlServerWorker).GetDataRow(CommandType.StoredProcedure, _
                "belterex.sp_get_ENT", _
                    New SqlParameter("@CpEntite", cpEntite), _
                    New SqlParameter("@Entite", numEntite))
        End Function

        ''' <summary>
        ''' Méthode de chargement de l'entite
        ''' </summary>
        Public Shared Function Load(ByVal cpEntite As String, ByVal numEntite As String) As EntiteTracabilite
            ' lecture de la source de données
            Dim dRow As DataRow = EntiteTracabilite.ReadData(cpEntite, numEntite)

            ' traitement si donnée trouvée en source
            If dRow IsNot Nothing Then
                ' Row position 1 for the single row read; when no row is found, Load returns
                ' Nothing.
                Return New EntiteTracabilite(dRow, 1)
            Else
                Return Nothing
            End If
        End Function
#End Region
    End Class

    ''' <summary>
    ''' Sealed collection with private constructors; from outside, instances come only from
    ''' NewInstance.
    ''' </summary>
    <Serializable()> Public NotInheritable Class EntiteTracabiliteCollection
        Inherits BaseDataEntityCollection(Of EntiteTracabilite)

        Private Sub New()
            ' pas d'instanciation directe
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
#End Region

        ''' <summary>
        ''' Méthode de création d'une collection vierge
        ''' </summary>
        Public Shared Function NewInstance() As EntiteTracabiliteCollection
            Return New EntiteTracabiliteCollection
        End Function

        ''' <summary>
        ''' Méthode de création d'une collection alimentée
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of EntiteTracabilite)) As EntiteTracabiliteCollection
            ' Creates an empty collection through the parameterless factory, then copies the query
            ' results in with InitializeCollection.
            Dim obj As EntiteTracabiliteCollection = NewInstance()
            obj.InitializeCollection(queryResult)
            Return obj
        End Function
    End Class

End Namespace
