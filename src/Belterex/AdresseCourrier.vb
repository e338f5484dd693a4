' Loads a holding's mailing address through a stored procedure and exposes it through the
' ISimpleAdresse members, with a collection type for sets of such addresses. Load checks its
' argument, and ReadData runs belterex.sp_get_ADR with the country code and number of an
' IdentifiantCheptel. A non-null row becomes a new AdresseCourrier whose FillEntityFromDataRow
' copies the columns into a fresh SimpleAdresse, turning null address columns into empty strings.
' Address getters delegate to that SimpleAdresse, and the name-bearing ones strip asterisks. The
' fast-serialization overrides write and read the four owned fields in one fixed order, and
' ReloadDataRow reuses ReadData with the stored holding number.
Imports GallaTor.Domain.Entities
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Data.SqlServer
Namespace Belterex

    ''' <summary>
    ''' Mailing address of a holding, read from belterex.sp_get_ADR by country code and holding
    ''' number. It wraps a SimpleAdresse and adds the department and the specific-address flag.
    ''' Instances come only from Load or deserialization, because both constructors are private.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class AdresseCourrier
        Inherits GallaTor.Objets.Core.DataEntity
        Implements ISimpleAdresse
        Implements GallaTor.Objets.Core.ICopyable(Of AdresseCourrier)

#Region " Fields "

        ''' <summary>
        ''' Holds every address part read from the row, and all ISimpleAdresse members read through
        ''' it, so it must be set by FillEntityFromDataRow or by deserialization before any of them
        ''' is called.
        ''' </summary>
        Private _MyAdresse As GallaTor.Objets.Core.SimpleAdresse
        ''' <summary>
        ''' Built from the CpCheptel and Cheptel columns; it is both the key used by ReloadDataRow
        ''' and the source of IdentiteEntiteMetier.
        ''' </summary>
        Private _NumeroCheptel As IdentifiantCheptel
        Private _Departement As String
        Private _AdresseSpec As Boolean

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Only reached from Load, which passes row position 1 for the single row that ReadData
        ''' returns.
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#End Region

#Region " Serialization "

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' The base data is written first, then the address, holding number, department and flag.
        ''' InternalDeserializeOwnedData reads them back in exactly this order, so any field added,
        ''' removed or moved here must be changed the same way there, or every later read gets the
        ''' wrong value.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            ' Adresse
            writer.WriteObject(Me._MyAdresse)
            ' Numero de cheptel. Champs CpCheptel et Cheptel
            writer.WriteObject(Me._NumeroCheptel)
            ' Departement
            writer.WriteOptimized(Me._Departement)
            ' Adr spec ?
            writer.Write(Me._AdresseSpec)
        End Sub

        ''' <summary>
        ''' Reads the base data first, then the four owned fields in the order
        ''' InternalSerializeOwnedData wrote them; the DirectCast calls throw InvalidCastException
        ''' if the stream is out of step.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                ' Adresse
                Me._MyAdresse = DirectCast(.ReadObject(), GallaTor.Objets.Core.SimpleAdresse)
                ' Numero de cheptel. Champs CpCheptel et Cheptel
                Me._NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
                ' Departement
                Me._Departement = .ReadOptimizedString()
                ' Adr spec ?
                Me._AdresseSpec = .ReadBoolean()
            End With
        End Sub

#End Region

#Region " ICopyable Support "

        ''' <summary>
        ''' CopyCore does the copying; this only narrows its result to AdresseCourrier for the
        ''' ICopyable contract.
        ''' </summary>
        Public Function Copy() As AdresseCourrier Implements GallaTor.Objets.Core.ICopyable(Of AdresseCourrier).Copy
            Return DirectCast(MyBase.CopyCore(), AdresseCourrier)
        End Function

#End Region

#Region " IEntity Implementation "

        ''' <summary>
        ''' Returns only the holding number, without its country code, or an empty string when no
        ''' holding number is held; AdresseSite uses the identifier's full ToString instead.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                If _NumeroCheptel Is Nothing Then Return String.Empty
                Return _NumeroCheptel.Numero
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Adresse courrier d'un cheptel"
            End Get
        End Property

        ''' <summary>
        ''' Each address column is tested with IsNull and replaced by an empty string when null, so
        ''' the SimpleAdresse setters never receive DBNull; no mail value is set here.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")
            Me._MyAdresse = New GallaTor.Objets.Core.SimpleAdresse()
            ' CpCheptel and Cheptel are read without a null check; a DBNull column converts to an
            ' empty string through ToString.
            Me._NumeroCheptel = New IdentifiantCheptel(dRow.Item("CpCheptel").ToString, dRow.Item("Cheptel").ToString)
            If Not dRow.IsNull("Civil") Then
                Me._MyAdresse.SetCivil(dRow.Item("Civil").ToString)
            Else
                Me._MyAdresse.SetCivil(String.Empty)
            End If

            If Not dRow.IsNull("Nom") Then
                Me._MyAdresse.SetNom(dRow.Item("Nom").ToString)
            Else
                Me._MyAdresse.SetNom(String.Empty)
            End If

            If Not dRow.IsNull("Adresse") Then
                Me._MyAdresse.SetAdresse1(dRow.Item("Adresse").ToString)
            Else
                Me._MyAdresse.SetAdresse1(String.Empty)
            End If

            If Not dRow.IsNull("Adresse2") Then
                Me._MyAdresse.SetAdresse2(dRow.Item("Adresse2").ToString)
            Else
                Me._MyAdresse.SetAdresse2(String.Empty)
            End If

            If Not dRow.IsNull("CPostal") Then
                Me._MyAdresse.SetCPostal(dRow.Item("CPostal").ToString)
            Else
                Me._MyAdresse.SetCPostal(String.Empty)
            End If

            If Not dRow.IsNull("Commune") Then
                Me._MyAdresse.SetCommune(dRow.Item("Commune").ToString)
            Else
                Me._MyAdresse.SetCommune(String.Empty)
            End If

            If Not dRow.IsNull("Tel1") Then
                Me._MyAdresse.SetTel1(dRow.Item("Tel1").ToString)
            Else
                Me._MyAdresse.SetTel1(String.Empty)
            End If

            If Not dRow.IsNull("Tel2") Then
                Me._MyAdresse.SetTel2(dRow.Item("Tel2").ToString)
            Else
                Me._MyAdresse.SetTel2(String.Empty)
            End If

            If Not dRow.IsNull("Fax") Then
                Me._MyAdresse.SetFax(dRow.Item("Fax").ToString)
            Else
                Me._MyAdresse.SetFax(String.Empty)
            End If

            ' Departement gets no null check either and relies on the same ToString conversion.
            ' AdrSpec goes through CBool, so that column must hold a value convertible to Boolean,
            ' since CBool on DBNull throws.
            Me._Departement = dRow.Item("Departement").ToString
            Me._AdresseSpec = CBool(dRow.Item("AdrSpec"))

        End Sub

        ''' <summary>
        ''' Runs the same stored procedure again with the stored holding number; without a holding
        ''' number ReadData returns Nothing and sends no query.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(_NumeroCheptel)
            End Get
        End Property

#End Region

#Region " Members from the IAdresse Interface "

        Public ReadOnly Property Civilite() As String Implements ISimpleAdresse.Civilite
            Get
                Return _MyAdresse.Civilite
            End Get
        End Property

        Public ReadOnly Property Nom() As String Implements ISimpleAdresse.Nom
            Get
                ' Asterisks are removed from the name and full-address outputs (Nom, NomComplet,
                ' both complete-address forms, NomContact), but not from the address lines, postal
                ' code, commune or phones; for example a stored name "AB*C" comes back as "ABC".
                Return _MyAdresse.Nom.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property NomComplet() As String Implements ISimpleAdresse.NomComplet
            Get
                Return _MyAdresse.NomComplet.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property Adresse1() As String Implements ISimpleAdresse.Adresse1
            Get
                Return _MyAdresse.Adresse1
            End Get
        End Property

        Public ReadOnly Property Adresse2() As String Implements ISimpleAdresse.Adresse2
            Get
                Return _MyAdresse.Adresse2
            End Get
        End Property

        Public ReadOnly Property CodePostal() As String Implements ISimpleAdresse.CodePostal
            Get
                Return _MyAdresse.CodePostal
            End Get
        End Property

        Public ReadOnly Property Commune() As String Implements ISimpleAdresse.Commune
            Get
                Return _MyAdresse.Commune
            End Get
        End Property

        Public ReadOnly Property CodePostalCommuneComplet() As String Implements ISimpleAdresse.CodePostalCommuneComplet
            Get
                Return _MyAdresse.CodePostalCommuneComplet
            End Get
        End Property

        Public ReadOnly Property Telephone1() As String Implements ISimpleAdresse.Telephone1
            Get
                Return _MyAdresse.Telephone1
            End Get
        End Property

        Public ReadOnly Property Telephone1Formatted() As String Implements ISimpleAdresse.Telephone1Formatted
            Get
                Return _MyAdresse.Telephone1Formatted
            End Get
        End Property

        Public ReadOnly Property Telephone2() As String Implements ISimpleAdresse.Telephone2
            Get
                Return _MyAdresse.Telephone2
            End Get
        End Property

        Public ReadOnly Property Telephone2Formatted() As String Implements ISimpleAdresse.Telephone2Formatted
            Get
                Return _MyAdresse.Telephone2Formatted
            End Get
        End Property

        Public ReadOnly Property Fax() As String Implements ISimpleAdresse.Fax
            Get
                Return _MyAdresse.Fax
            End Get
        End Property

        Public ReadOnly Property FaxFormatted() As String Implements ISimpleAdresse.FaxFormatted
            Get
                Return _MyAdresse.FaxFormatted
            End Get
        End Property

        Public ReadOnly Property Mail() As String Implements ISimpleAdresse.Mail
            Get
                Return _MyAdresse.Mail
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteFormatted() As String Implements ISimpleAdresse.AdresseCompleteFormatted
            Get
                Return _MyAdresse.AdresseCompleteFormatted.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteTelFaxFormatted() As String Implements ISimpleAdresse.AdresseCompleteTelFaxFormatted
            Get
                Return _MyAdresse.AdresseCompleteTelFaxFormatted.Replace("*", "")
            End Get
        End Property

        Public ReadOnly Property NomContact() As String Implements ISimpleAdresse.NomContact
            Get
                Return _MyAdresse.NomContact.Replace("*", "")
            End Get
        End Property

        Public Function CompareAdresse(ByVal otherAdresse As ISimpleAdresse) As Boolean Implements ISimpleAdresse.CompareAdresse
            ' On this side the comparison works on the wrapped SimpleAdresse, whose values still
            ' contain any asterisks that Nom removes.
            Return _MyAdresse.CompareAdresse(otherAdresse)
        End Function

        Public Function ToAdresse() As GallaTor.Domain.Entities.IAdresse Implements ISimpleAdresse.ToAdresse
            ' Both ToAdresse overloads are built by the wrapped SimpleAdresse, not from the
            ' asterisk-stripped getters of this class.
            Return _MyAdresse.ToAdresse
        End Function

        Public Function ToAdresse(ByVal pays As String) As GallaTor.Domain.Entities.IAdresse Implements ISimpleAdresse.ToAdresse
            Return _MyAdresse.ToAdresse(pays)
        End Function

#End Region

#Region " Properties "

        Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
            Get
                Return _NumeroCheptel
            End Get
        End Property

        Public ReadOnly Property Departement() As String
            Get
                Return _Departement
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the AdrSpec column as CBool converted it at fill time.
        ''' </summary>
        Public ReadOnly Property AdresseSpecifique() As Boolean
            Get
                Return _AdresseSpec
            End Get
        End Property

#End Region

#Region " Shared methods "

        Private Shared Function ReadData(ByVal numeroCheptel As IdentifiantCheptel) As DataRow
            If numeroCheptel Is Nothing Then Return Nothing
            Return DirectCast(Data.NewEdeDataWorker.NewInstance(), SqlServerWorker).GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_ADR", _
                New SqlParameter("@CpCheptel", numeroCheptel.CodePays), _
                New SqlParameter("@Cheptel", numeroCheptel.Numero))
        End Function

        Public Shared Function Load(ByVal chept As Cheptel) As AdresseCourrier
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            ' Delegates to the identifier overload, so a Cheptel whose NumeroCheptel is Nothing
            ' makes that overload throw ArgumentNullException naming numeroCheptel.
            Return Load(chept.NumeroCheptel)
        End Function

        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As AdresseCourrier
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Dim dRow As DataRow = ReadData(numeroCheptel)
            ' A holding with no row gives Nothing rather than an exception, so callers must test
            ' the result.
            If dRow IsNot Nothing Then
                Return New AdresseCourrier(dRow, 1)
            Else : Return Nothing
            End If

        End Function

#End Region

    End Class

    <Serializable()> _
    Public NotInheritable Class AdresseCourrierCollection
        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of AdresseCourrier)

#Region " Private constructor "

        Private Sub New()
        End Sub

#End Region

#Region " Serialization "

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " Shared methods "

        ''' <summary>
        ''' Both factories go through the private constructor; the second fills the new collection
        ''' from the given sequence with InitializeCollection.
        ''' </summary>
        Public Shared Function NewInstance() As AdresseCourrierCollection
            Return New AdresseCourrierCollection
        End Function

        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of AdresseCourrier)) As AdresseCourrierCollection
            Dim col As AdresseCourrierCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

    End Class

End Namespace
