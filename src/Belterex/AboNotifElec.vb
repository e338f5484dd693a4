' Represents one herd's subscription to a service, loaded from a single row of the
' belterex.sp_get_ABO_INTERNET stored procedure. Load calls ReadData and hands the row to the
' private row constructor, and FillEntityFromDataRow maps the columns into the fields and an inner
' SimpleAdresse. Every ISimpleAdresse member reads through that inner address. The fast serializer
' writes the owned fields in a fixed order, and deserialization must read them back in that same
' order. EstActif and EstPeriodeEssai compare the subscription dates with the current date.
Imports System.Runtime.Serialization
Imports GallaTor.Extensions, GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor

Namespace Belterex

<Serializable()>
Public NotInheritable Class AboNotifElec
    Inherits DataEntity
    Implements Domain.Entities.ISimpleAdresse, ICopyable(Of AboNotifElec)

#Region " Construction / disposition "

    ''' <summary>
    ''' Private, so instances built from data come only from Load, which always passes row position
    ''' 1.
    ''' </summary>
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    ''' <summary>
    ''' Serialization constructor required by the Serializable attribute; all restoring is left to
    ''' DataEntity.
    ''' </summary>
    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region " S�rialisation et copie "

    ''' <summary>
    ''' The base data is written first, then these nine fields. This order is the stream format, so
    ''' a new field must be appended at the same place here and in InternalDeserializeOwnedData.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(writer As FastSerializer.SerializationWriter, context As Object)
        If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))
        MyBase.InternalSerializeOwnedData(writer, context)
        With writer
            .WriteObject(_MyAdresse)
            .WriteObject(_NumeroCheptel)
            .WriteOptimized(_Service)
            .WriteOptimized(_DtDebutAbonnement)
            .WriteOptimized(_DtFinAbonnement)
            .WriteOptimized(_Departement)
            .WriteOptimized(_Pack)
            .WriteOptimized(_CodeService)
            .WriteOptimized(_CodePack)
        End With
    End Sub

    ''' <summary>
    ''' Reads the fields back in exactly the order they were written. One field out of place shifts
    ''' every later read and makes the DirectCast of the object fields fail.
    ''' </summary>
    Protected Overrides Sub InternalDeserializeOwnedData(reader As FastSerializer.SerializationReader, context As Object)
        If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))
        MyBase.InternalDeserializeOwnedData(reader, context)
        With reader
            _MyAdresse = DirectCast(.ReadObject, SimpleAdresse)
            _NumeroCheptel = DirectCast(.ReadObject, IdentifiantCheptel)
            _Service = .ReadOptimizedString
            _DtDebutAbonnement = .ReadOptimizedDateOnly
            _DtFinAbonnement = .ReadOptimizedDateOnly
            _Departement = .ReadOptimizedString
            _Pack = .ReadOptimizedString
            _CodeService = .ReadOptimizedString
            _CodePack = .ReadOptimizedString
        End With
    End Sub

    ''' <summary>
    ''' CopyCore produces the copy, and it is narrowed back to this type.
    ''' </summary>
    Public Function Copy() As AboNotifElec Implements ICopyable(Of AboNotifElec).Copy
        Return DirectCast(CopyCore(), AboNotifElec)
    End Function

#End Region

#Region " Propri�t�s "

    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
        Get
            ' Label made of the herd number, the service code and the start date in the current
            ' culture's short date form, laid out as "herd-code [date]".
            Return "{0}-{1} [{2}]".ToFormat(_NumeroCheptel.ToString, _CodeService, _DtDebutAbonnement.ToShortDateString)
        End Get
    End Property

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Abonnement notif. �lectronique"
        End Get
    End Property

#End Region

#Region " Chargement "

    ''' <summary>
    ''' Maps one result row of the stored procedure into the fields. The herd number is always given
    ''' the country prefix "FR". The Civil column fills the name of the address, not its civility.
    ''' The nullable Adresse2 and Pack columns fall back to empty strings.
    ''' </summary>
    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
        If dRow Is Nothing Then Throw New ArgumentNullException(NameOf(dRow))
        _MyAdresse = New SimpleAdresse
        _NumeroCheptel = New IdentifiantCheptel("FR", dRow("Cheptel").ToString)

        _MyAdresse.SetNom(dRow("Civil").ToString)

        _MyAdresse.SetAdresse1(dRow("Adresse").ToString)
        If Not dRow.IsNull("Adresse2") Then
            _MyAdresse.SetAdresse2(dRow("Adresse2").ToString)
        Else
            _MyAdresse.SetAdresse2(String.Empty)
        End If

        _MyAdresse.SetCPostal(dRow("CPostal").ToString)
        _MyAdresse.SetCommune(dRow("Commune").ToString)

        _Service = dRow("Service").ToString
        _DtDebutAbonnement = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDatDebAbo")
        _DtFinAbonnement = GallaTor.TimeDateHelpers.DateOnlyHelper.FromDB(dRow, "TDatFinAbo")
        _Departement = dRow("Departement").ToString
        _Pack = If(Not dRow.IsNull("Pack"), dRow("Pack").ToString, String.Empty)
        _CodeService = dRow("CodeService").ToString
        _CodePack = dRow("CodePack").ToString
    End Sub

    ''' <summary>
    ''' A reload queries again with the same herd and service that identify this subscription.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            Return ReadData(_NumeroCheptel, _Service)
        End Get
    End Property

#End Region

#Region " Implementation ISimpleAdresse "

#Region " Propri�t�s "

    ''' <summary>
    ''' Built in FillEntityFromDataRow or restored by deserialization, and used by every
    ''' ISimpleAdresse member below.
    ''' </summary>
    Private _MyAdresse As SimpleAdresse

    Public ReadOnly Property Civilite As String Implements Domain.Entities.ISimpleAdresse.Civilite
        Get
            Return _MyAdresse.Civilite
        End Get
    End Property

    ''' <summary>
    ''' Asterisks are removed from the name, full name, formatted addresses and contact name. The
    ''' address lines, postal code, commune, phone, fax and mail values are returned unchanged.
    ''' </summary>
    Public ReadOnly Property Nom As String Implements Domain.Entities.ISimpleAdresse.Nom
        Get
            Return _MyAdresse.Nom.Replace("*", "")
        End Get
    End Property

    Public ReadOnly Property NomComplet As String Implements Domain.Entities.ISimpleAdresse.NomComplet
        Get
            Return _MyAdresse.NomComplet.Replace("*", "")
        End Get
    End Property

    Public ReadOnly Property Adresse1 As String Implements Domain.Entities.ISimpleAdresse.Adresse1
        Get
            Return _MyAdresse.Adresse1
        End Get
    End Property


    Public ReadOnly Property Adresse2 As String Implements Domain.Entities.ISimpleAdresse.Adresse2
        Get
            Return _MyAdresse.Adresse2
        End Get
    End Property


    Public ReadOnly Property CodePostal As String Implements Domain.Entities.ISimpleAdresse.CodePostal
        Get
            Return _MyAdresse.CodePostal
        End Get
    End Property


    Public ReadOnly Property Commune As String Implements Domain.Entities.ISimpleAdresse.Commune
        Get
            Return _MyAdresse.Commune
        End Get
    End Property


    Public ReadOnly Property CodePostalCommuneComplet As String Implements Domain.Entities.ISimpleAdresse.CodePostalCommuneComplet
        Get
            Return _MyAdresse.CodePostalCommuneComplet
        End Get
    End Property

    Public ReadOnly Property Telephone1 As String Implements Domain.Entities.ISimpleAdresse.Telephone1
        Get
            Return _MyAdresse.Telephone1
        End Get
    End Property


    Public ReadOnly Property Telephone1Formatted As String Implements Domain.Entities.ISimpleAdresse.Telephone1Formatted
        Get
            Return _MyAdresse.Telephone1Formatted
        End Get
    End Property


    Public ReadOnly Property Telephone2 As String Implements Domain.Entities.ISimpleAdresse.Telephone2
        Get
            Return _MyAdresse.Telephone2
        End Get
    End Property


    Public ReadOnly Property Telephone2Formatted As String Implements Domain.Entities.ISimpleAdresse.Telephone2Formatted
        Get
            Return _MyAdresse.Telephone2Formatted
        End Get
    End Property


    Public ReadOnly Property Fax As String Implements Domain.Entities.ISimpleAdresse.Fax
        Get
            Return _MyAdresse.Fax
        End Get
    End Property


    Public ReadOnly Property FaxFormatted As String Implements Domain.Entities.ISimpleAdresse.FaxFormatted
        Get
            Return _MyAdresse.FaxFormatted
        End Get
    End Property


    Public ReadOnly Property Mail As String Implements Domain.Entities.ISimpleAdresse.Mail
        Get
            Return _MyAdresse.Mail
        End Get
    End Property


    Public ReadOnly Property AdresseCompleteFormatted As String Implements Domain.Entities.ISimpleAdresse.AdresseCompleteFormatted
        Get
            Return _MyAdresse.AdresseCompleteFormatted.Replace("*", "")
        End Get
    End Property


    Public ReadOnly Property AdresseCompleteTelFaxFormatted As String Implements Domain.Entities.ISimpleAdresse.AdresseCompleteTelFaxFormatted
        Get
            Return _MyAdresse.AdresseCompleteTelFaxFormatted.Replace("*", "")
        End Get
    End Property


    Public ReadOnly Property NomContact As String Implements Domain.Entities.ISimpleAdresse.NomContact
        Get
            Return _MyAdresse.NomContact.Replace("*", "")
        End Get
    End Property

#End Region

#Region " Fonctions "

    ''' <summary>
    ''' These functions pass straight to the inner SimpleAdresse, so their results do not get the
    ''' asterisk removal applied by the name properties.
    ''' </summary>
    Public Function CompareAdresse(otherAdresse As Domain.Entities.ISimpleAdresse) As Boolean Implements Domain.Entities.ISimpleAdresse.CompareAdresse
        Return _MyAdresse.CompareAdresse(otherAdresse)
    End Function

    Public Function ToAdresse() As Domain.Entities.IAdresse Implements Domain.Entities.ISimpleAdresse.ToAdresse
        Return _MyAdresse.ToAdresse()
    End Function

    Public Function ToAdresse(pays As String) As Domain.Entities.IAdresse Implements Domain.Entities.ISimpleAdresse.ToAdresse
        Return _MyAdresse.ToAdresse(pays)
    End Function

#End Region

#End Region

    Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
        Get
            Return _NumeroCheptel
        End Get
    End Property

    Public ReadOnly Property Service As String
        Get
            Return _Service
        End Get
    End Property

    Public ReadOnly Property DateDebutAbonnement As DateOnly
        Get
            Return _DtDebutAbonnement
        End Get
    End Property

    Public ReadOnly Property DateFinAbonnement As DateOnly
        Get
            Return _DtFinAbonnement
        End Get
    End Property

    ''' <summary>
    ''' With no end date (the DateOnly default), the subscription is active once the start date is
    ''' today or earlier. Otherwise it is active only while the end date is strictly after today,
    ''' and the start date is not checked. For example, if today is day 10, an end on day 11 is
    ''' active and an end on day 10 is not.
    ''' </summary>
    Public ReadOnly Property EstActif As Boolean
        Get
            Dim maintenant = GallaTor.TimeDateHelpers.DateOnlyHelper.Now
            If _DtFinAbonnement = Nothing And _DtDebutAbonnement <= maintenant Then Return True
            Return _DtFinAbonnement > maintenant
        End Get
    End Property

    ''' <summary>
    ''' Indique si le service est  en p�riode d'essai gratuite.
    ''' </summary>
    ''' <remarks>
    ''' La date de fin renseign�e dans la BDD est celle � laquelle on doit commencer � facturer le service.
    ''' L'abonnement est donc valide jusqu'� la veille de la date de fin.
    ''' </remarks>
    Public ReadOnly Property EstPeriodeEssai As Boolean
        Get
            ' The end date is the day billing starts, so the trial lasts while that date is still
            ' ahead. In that case EstActif is true as well, and with no end date there is no
            ' trial.
            If _DtFinAbonnement = Nothing Then Return False
            Return _DtFinAbonnement > GallaTor.TimeDateHelpers.DateOnlyHelper.Now
        End Get
    End Property

    Public ReadOnly Property Departement As String
        Get
            Return _Departement
        End Get
    End Property

    Public ReadOnly Property Pack As String
        Get
            Return _Pack
        End Get
    End Property

    Public ReadOnly Property CodeService As String
        Get
            Return _CodeService
        End Get
    End Property

    Public ReadOnly Property CodePack As String
        Get
            Return _CodePack
        End Get
    End Property

    ' Champs membres
    Private _NumeroCheptel As IdentifiantCheptel
    Private _Service As String
    Private _DtDebutAbonnement As DateOnly
    Private _DtFinAbonnement As DateOnly
    Private _Departement As String
    Private _Pack As String
    Private _CodeService As String
    Private _CodePack As String

#Region " Lecteurs "

    ''' <summary>
    ''' A missing herd returns Nothing rather than raising. The query receives only the herd number,
    ''' without the country prefix, together with the service as given.
    ''' </summary>
    Private Shared Function ReadData(ByVal numeroCheptel As IdentifiantCheptel, ByVal service As String) As DataRow
        If numeroCheptel Is Nothing Then Return Nothing
        Return Lordaren.Data.NewEdeDataWorker.NewInstance.GetDataRow(
            CommandType.StoredProcedure,
            "belterex.sp_get_ABO_INTERNET",
            {
                New Microsoft.Data.SqlClient.SqlParameter("@Cheptel", numeroCheptel.Numero),
                New Microsoft.Data.SqlClient.SqlParameter("@Service", service)
            })
    End Function

    ''' <summary>
    ''' Unwraps the herd's number and defers to the other overload.
    ''' </summary>
    Public Shared Function Load(ByVal chept As Elevage.Objets.Belterex.Cheptel, ByVal service As String) As AboNotifElec
        If chept Is Nothing Then Throw New ArgumentNullException(NameOf(chept))
        Return AboNotifElec.Load(chept.NumeroCheptel, service)
    End Function

    Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel, ByVal service As String) As AboNotifElec
        If numeroCheptel Is Nothing Then Throw New ArgumentNullException(NameOf(numeroCheptel))
        Dim dRow = ReadData(numeroCheptel, service)
        ' When no row matches, the result is Nothing rather than an exception, so callers must
        ' test for it.
        If dRow IsNot Nothing Then Return New AboNotifElec(dRow, 1)
        Return Nothing
    End Function

#End Region

End Class

End Namespace
