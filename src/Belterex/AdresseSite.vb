' Loads a holding's site address through belterex.sp_get_CHEPID and exposes it through the
' ISimpleAdresse members, with a collection type for such addresses. Load rejects a null
' identifier, and ReadData passes its country code and number as @COPACH and @NUCHEP. A returned
' row becomes an AdresseSite whose FillEntityFromDataRow fills a new SimpleAdresse and the three
' extra code fields. Getters delegate to that SimpleAdresse and remove asterisks from the name and
' full-address forms. Serialization writes and reads the five owned fields in matching order, and
' ReloadDataRow queries again with the stored holding number.
Imports GallaTor.Domain.Entities
Imports System.Runtime.Serialization

Imports Microsoft.Data.SqlClient
Imports GallaTor.Data.SqlServer
Namespace Belterex

    ''' <summary>
    ''' Site address of a holding, read from belterex.sp_get_CHEPID by COPACH and NUCHEP. Only the
    ''' address lines, postal code and commune are filled. Civility, name, phones, fax and mail are
    ''' never set from the row. The class also carries the department number, commune number and
    ''' COTYEI code.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class AdresseSite
        Inherits GallaTor.Objets.Core.DataEntity
        Implements ISimpleAdresse
        Implements GallaTor.Objets.Core.ICopyable(Of AdresseSite)

#Region "Fields"

        ''' <summary>
        ''' Every ISimpleAdresse getter reads through this object, so it must exist, from a row fill
        ''' or from deserialization, before any of them is called.
        ''' </summary>
        Private _MyAdresse As GallaTor.Objets.Core.SimpleAdresse
        Private _NumeroCheptel As IdentifiantCheptel
        ''' <summary>
        ''' Department and commune numbers are kept as strings and set to an empty string when their
        ''' columns are null.
        ''' </summary>
        Private _NUDEPA As String
        Private _NUCOMM As String
        ''' <summary>
        ''' Read from COTYEI without a null check, so a DBNull value becomes an empty string through
        ''' ToString; exposed as TypeExploitationBdni.
        ''' </summary>
        Private _COTYEI As String

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Only Load calls this, and it always passes row position 1.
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
        ''' The order is base data, address, holding number, then NUDEPA, NUCOMM and COTYEI, and
        ''' InternalDeserializeOwnedData reads in the same sequence. The three strings cannot be
        ''' told apart in the stream, so swapping two writes would silently swap their values on
        ''' read.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteObject(Me._MyAdresse)
            writer.WriteObject(Me._NumeroCheptel)
            writer.WriteOptimized(Me._NUDEPA)
            writer.WriteOptimized(Me._NUCOMM)
            writer.WriteOptimized(Me._COTYEI)
        End Sub

        ''' <summary>
        ''' Must stay the exact mirror of InternalSerializeOwnedData; the base part is consumed
        ''' first, so the reader is positioned at the address object before the owned reads.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                Me._MyAdresse = DirectCast(.ReadObject(), GallaTor.Objets.Core.SimpleAdresse)
                Me._NumeroCheptel = DirectCast(.ReadObject(), IdentifiantCheptel)
                Me._NUDEPA = .ReadOptimizedString()
                Me._NUCOMM = .ReadOptimizedString()
                Me._COTYEI = .ReadOptimizedString()
            End With
        End Sub

#End Region

#Region " ICopyable Support "

        ''' <summary>
        ''' Narrows the copy made by CopyCore to AdresseSite for the ICopyable contract.
        ''' </summary>
        Public Function Copy() As AdresseSite Implements GallaTor.Objets.Core.ICopyable(Of AdresseSite).Copy
            Return DirectCast(MyBase.CopyCore(), AdresseSite)
        End Function

#End Region

#Region "IEntity Implementation"

        ''' <summary>
        ''' Unlike AdresseCourrier, this uses the identifier's ToString, so the text is whatever
        ''' IdentifiantCheptel.ToString produces rather than Numero alone.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                If _NumeroCheptel Is Nothing Then Return String.Empty
                Return _NumeroCheptel.ToString
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Adresse site d'un cheptel"
            End Get
        End Property

        ''' <summary>
        ''' Column names differ from the mailing-address procedure (COPACH, NUCHEP, ADRES1, ADRES2,
        ''' COPOST). Each nullable address column becomes an empty string when null, so the
        ''' SimpleAdresse setters never get DBNull.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            Me._MyAdresse = New GallaTor.Objets.Core.SimpleAdresse()
            ' COPACH and NUCHEP build the holding identifier that ReloadDataRow later reuses; they
            ' are read without a null check.
            Me._NumeroCheptel = New IdentifiantCheptel(dRow.Item("COPACH").ToString, dRow.Item("NUCHEP").ToString)

            If Not dRow.IsNull("ADRES1") Then
                Me._MyAdresse.SetAdresse1(dRow.Item("ADRES1").ToString)
            Else
                Me._MyAdresse.SetAdresse1(String.Empty)
            End If

            If Not dRow.IsNull("ADRES2") Then
                Me._MyAdresse.SetAdresse2(dRow.Item("ADRES2").ToString)
            Else
                Me._MyAdresse.SetAdresse2(String.Empty)
            End If

            If Not dRow.IsNull("COPOST") Then
                Me._MyAdresse.SetCPostal(dRow.Item("COPOST").ToString)
            Else
                Me._MyAdresse.SetCPostal(String.Empty)
            End If

            ' The three-operand If evaluates only the branch it picks, so ToString is called only
            ' on a non-null value; a null NUDEPA or NUCOMM gives String.Empty.
            Me._NUDEPA = If(Not dRow.IsNull("NUDEPA"), dRow.Item("NUDEPA").ToString, String.Empty)
            Me._NUCOMM = If(Not dRow.IsNull("NUCOMM"), dRow.Item("NUCOMM").ToString, String.Empty)

            If Not dRow.IsNull("Commune") Then
                Me._MyAdresse.SetCommune(dRow.Item("Commune").ToString)
            Else
                Me._MyAdresse.SetCommune(String.Empty)
            End If

            Me._COTYEI = dRow.Item("COTYEI").ToString

        End Sub

        ''' <summary>
        ''' Reloads through the same procedure; an instance with no holding identifier gets Nothing
        ''' from ReadData without any query.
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
                ' Names and full-address strings drop every asterisk, so "A*B" becomes "AB"; the
                ' result depends only on what the wrapped SimpleAdresse holds, since this class
                ' sets no name from the row.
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
            ' The comparison runs on the wrapped SimpleAdresse, whose values still hold any
            ' asterisks that Nom strips.
            Return _MyAdresse.CompareAdresse(otherAdresse)
        End Function

        Public Function ToAdresse() As GallaTor.Domain.Entities.IAdresse Implements ISimpleAdresse.ToAdresse
            ' Both ToAdresse overloads are produced by the wrapped SimpleAdresse, not from this
            ' class's asterisk-stripped getters.
            Return _MyAdresse.ToAdresse
        End Function

        Public Function ToAdresse(ByVal pays As String) As GallaTor.Domain.Entities.IAdresse Implements ISimpleAdresse.ToAdresse
            Return _MyAdresse.ToAdresse(pays)
        End Function

#End Region

#Region "Properties"

        Public ReadOnly Property NumDepartement() As String
            Get
                Return _NUDEPA
            End Get
        End Property

        Public ReadOnly Property NumCommune() As String
            Get
                Return _NUCOMM
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw COTYEI code as read; no lookup or check is done on it.
        ''' </summary>
        Public ReadOnly Property TypeExploitationBdni() As String
            Get
                Return _COTYEI
            End Get
        End Property

#End Region

#Region "Shared methods"

        Private Shared Function ReadData(ByVal numeroCheptel As IdentifiantCheptel) As DataRow
            If numeroCheptel Is Nothing Then Return Nothing
            Return DirectCast(Data.NewEdeDataWorker.NewInstance(), SqlServerWorker).GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_CHEPID", _
                New SqlParameter("@COPACH", numeroCheptel.CodePays), _
                New SqlParameter("@NUCHEP", numeroCheptel.Numero))
        End Function

        Public Shared Function Load(ByVal chept As Cheptel) As AdresseSite
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            ' Goes through the identifier overload, so a Cheptel without a NumeroCheptel raises
            ' ArgumentNullException from there.
            Return Load(chept.NumeroCheptel)
        End Function

        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As AdresseSite
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")
            Dim dRow As DataRow = ReadData(numeroCheptel)
            ' No row for the holding gives Nothing, not an exception.
            If dRow IsNot Nothing Then
                Return New AdresseSite(dRow, 1)
            Else : Return Nothing
            End If
        End Function

#End Region

    End Class

    <Serializable()> _
    Public NotInheritable Class AdresseSiteCollection
        Inherits GallaTor.Objets.Core.BaseDataEntityCollection(Of AdresseSite)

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

        Public Shared Function NewInstance() As AdresseSiteCollection
            Return New AdresseSiteCollection
        End Function

        ''' <summary>
        ''' Creates an empty collection through the parameterless factory, then fills it from the
        ''' sequence with InitializeCollection.
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of AdresseSite)) As AdresseSiteCollection
            Dim col As AdresseSiteCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function

#End Region

    End Class

End Namespace
