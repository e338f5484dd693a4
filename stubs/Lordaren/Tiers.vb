' Stand-in for Lordaren.InterServices.Objets.Tiers (outside framework, not available): a third party
' (herd, holder, ...) filled from a TIERS row: its number, its period of activity, its own name and
' address, its mail and the companies it belongs to. The mailing address, the billing address and
' the herd information are loaded by the derived class the first time they are read.
Imports System.Runtime.Serialization
Imports GallaTor.Domain.Entities
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers

Namespace Lordaren.InterServices.Objets

    ''' <summary>
    ''' A third party. As an <see cref="IAdresse"/> it answers with its mailing address.
    ''' </summary>
    <Serializable>
    Public MustInherit Class Tiers
        Inherits DataEntity
        Implements IAdresse

#Region "Champs"
        Private _NumeroTiers As IdentifiantTiers
        Private _DateDebutActivite As DateOnly
        Private _DateFinActivite As DateOnly
        Private _AdresseTiers As IAdresse
        Private _Mail As String
        Private _EntrepriseOctagri As Global.Octagri.Objets.EntrepriseOctagri
        Private _EntrepriseBellemex As Global.Bellemex.Objets.EntrepriseBellemex
        Private _Loaded_AdresseCourrier As Boolean
        Private _AdresseCourrier As IAdresse
        Private _Loaded_AdresseFacturation As Boolean
        Private _AdresseFacturation As IAdresse
        Private _Loaded_InfoCheptel As Boolean
        Private _InfoCheptel As ICheptelInfo
#End Region

#Region "Constructeurs"
        ''' <summary>
        ''' An empty tiers; the derived class sets its number (SetNumeroTiers) and reloads it.
        ''' </summary>
        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region "Sérialisation"
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)
            writer.WriteObject(_NumeroTiers)
            writer.WriteOptimized(_DateDebutActivite)
            writer.WriteOptimized(_DateFinActivite)
            writer.WriteObject(_AdresseTiers)
            writer.WriteOptimized(_Mail)
            writer.WriteObject(_EntrepriseOctagri)
            writer.WriteObject(_EntrepriseBellemex)
            ' A tiers that is its own mailing address is written as a flag, not as a copy of itself.
            writer.Write(_Loaded_AdresseCourrier)
            writer.Write(_AdresseCourrier Is Me)
            writer.WriteObject(If(_AdresseCourrier Is Me, Nothing, _AdresseCourrier))
            writer.Write(_Loaded_AdresseFacturation)
            writer.WriteObject(_AdresseFacturation)
            writer.Write(_Loaded_InfoCheptel)
            writer.WriteObject(_InfoCheptel)
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)
            _NumeroTiers = DirectCast(reader.ReadObject(), IdentifiantTiers)
            _DateDebutActivite = reader.ReadOptimizedDateOnly()
            _DateFinActivite = reader.ReadOptimizedDateOnly()
            _AdresseTiers = DirectCast(reader.ReadObject(), IAdresse)
            _Mail = reader.ReadOptimizedString()
            _EntrepriseOctagri = DirectCast(reader.ReadObject(), Global.Octagri.Objets.EntrepriseOctagri)
            _EntrepriseBellemex = DirectCast(reader.ReadObject(), Global.Bellemex.Objets.EntrepriseBellemex)
            _Loaded_AdresseCourrier = reader.ReadBoolean()
            Dim courrierEstLeTiers = reader.ReadBoolean()
            _AdresseCourrier = DirectCast(reader.ReadObject(), IAdresse)
            If courrierEstLeTiers Then _AdresseCourrier = Me
            _Loaded_AdresseFacturation = reader.ReadBoolean()
            _AdresseFacturation = DirectCast(reader.ReadObject(), IAdresse)
            _Loaded_InfoCheptel = reader.ReadBoolean()
            _InfoCheptel = DirectCast(reader.ReadObject(), ICheptelInfo)
        End Sub
#End Region

#Region "Remplissage"
        ''' <summary>
        ''' Reads the TIERS row: TypeTiers, CpTiers, NumeroTiers, NumDetenteur, DateDebutActivite,
        ''' DateFinActivite, the tiers' own address (Civil, Nom, Adresse, Adresse2, CPostal, Commune,
        ''' Tel1, Tel2, Fax), Mail, IdEntrepriseOctagri and IdEntrepriseBellemex (null when the tiers
        ''' belongs to no such company). What was loaded lazily is dropped: the row may be another
        ''' tiers.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
            Dim codePays = dRow("CpTiers").ToString()
            _NumeroTiers = New IdentifiantTiers(CInt(dRow("TypeTiers")), codePays, dRow("NumeroTiers").ToString(), dRow("NumDetenteur").ToString())
            _DateDebutActivite = dRow.FromDB("DateDebutActivite")
            _DateFinActivite = dRow.FromDB("DateFinActivite")

            Dim adr As New SimpleAdresse
            adr.SetCivil(dRow("Civil").ToString())
            adr.SetNom(dRow("Nom").ToString())
            adr.SetAdresse1(dRow("Adresse").ToString())
            adr.SetAdresse2(dRow("Adresse2").ToString())
            adr.SetCPostal(dRow("CPostal").ToString())
            adr.SetCommune(dRow("Commune").ToString())
            adr.SetTel1(dRow("Tel1").ToString())
            adr.SetTel2(dRow("Tel2").ToString())
            adr.SetFax(dRow("Fax").ToString())
            adr.SetMail(dRow("Mail").ToString())
            _AdresseTiers = adr.ToAdresse(codePays)
            _Mail = adr.Mail

            _EntrepriseOctagri = If(dRow.IsNull("IdEntrepriseOctagri"), Nothing, New Global.Octagri.Objets.EntrepriseOctagri(CInt(dRow("IdEntrepriseOctagri"))))
            _EntrepriseBellemex = If(dRow.IsNull("IdEntrepriseBellemex"), Nothing, New Global.Bellemex.Objets.EntrepriseBellemex(CInt(dRow("IdEntrepriseBellemex"))))

            _Loaded_AdresseCourrier = False
            _AdresseCourrier = Nothing
            _Loaded_AdresseFacturation = False
            _AdresseFacturation = Nothing
            _Loaded_InfoCheptel = False
            _InfoCheptel = Nothing
        End Sub

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return FormattedNumeroTiers
            End Get
        End Property
#End Region

#Region "Numéro et activité"
        Public ReadOnly Property NumeroTiers As IdentifiantTiers
            Get
                Return _NumeroTiers
            End Get
        End Property

        Protected Sub SetNumeroTiers(value As IdentifiantTiers)
            _NumeroTiers = value
        End Sub

        ''' <summary>
        ''' Country code and number, separated by a space ("FR 68123456"); empty without a number.
        ''' </summary>
        Public ReadOnly Property FormattedNumeroTiers As String
            Get
                If _NumeroTiers Is Nothing Then Return String.Empty
                Return _NumeroTiers.CodePays & " " & _NumeroTiers.Numero
            End Get
        End Property

        Public ReadOnly Property DateDebutActivite As DateOnly
            Get
                Return _DateDebutActivite
            End Get
        End Property

        ''' <summary>
        ''' The default date while the activity goes on.
        ''' </summary>
        Public ReadOnly Property DateFinActivite As DateOnly
            Get
                Return _DateFinActivite
            End Get
        End Property

        Public ReadOnly Property EntrepriseOctagri As Global.Octagri.Objets.EntrepriseOctagri
            Get
                Return _EntrepriseOctagri
            End Get
        End Property

        Public ReadOnly Property EntrepriseBellemex As Global.Bellemex.Objets.EntrepriseBellemex
            Get
                Return _EntrepriseBellemex
            End Get
        End Property
#End Region

#Region "Libellés d'édition"
        Public MustOverride ReadOnly Property LibelleTiersComplet As String
        Public MustOverride ReadOnly Property LibelleNumeroDetenteurSeul As String
        Public MustOverride ReadOnly Property LibelleNumeroDetenteurDate As String
        Public MustOverride ReadOnly Property LibelleNumeroDetenteurNom As String
        Public MustOverride ReadOnly Property LibelleNumeroDetenteurNomDate As String
        Public MustOverride ReadOnly Property LibelleDenominationSeul As String
        Public MustOverride ReadOnly Property LibelleDenominationDate As String
#End Region

#Region "Agent et tiers actuel"
        ''' <summary>
        ''' The milk-recording agent of the tiers (see GiveNomAgentCL).
        ''' </summary>
        Public ReadOnly Property NomAgentCL As String
            Get
                Return GiveNomAgentCL()
            End Get
        End Property

        ''' <summary>
        ''' The code of the herd's usual agent, empty when the tiers has no herd information.
        ''' </summary>
        Protected Overridable Function GiveNomAgentCL() As String
            Return If(InfoCheptel?.CodeAgentHabituel, String.Empty)
        End Function

        ''' <summary>
        ''' The record of this tiers that applies today (see GiveTiersActuel).
        ''' </summary>
        Public ReadOnly Property TiersActuel As Tiers
            Get
                Return GiveTiersActuel()
            End Get
        End Property

        Protected MustOverride Function GiveTiersActuel() As Tiers
#End Region

#Region "Adresses, mail et informations cheptel"
        ''' <summary>
        ''' Loaded by LoadAdresseCourrier on first read.
        ''' </summary>
        Private ReadOnly Property AdresseCourrier As IAdresse
            Get
                If Not _Loaded_AdresseCourrier Then LoadAdresseCourrier()
                Return _AdresseCourrier
            End Get
        End Property

        ''' <summary>
        ''' Loaded by LoadAdresseFacturation on first read.
        ''' </summary>
        Public ReadOnly Property AdresseFacturation As IAdresse
            Get
                If Not _Loaded_AdresseFacturation Then LoadAdresseFacturation()
                Return _AdresseFacturation
            End Get
        End Property

        ''' <summary>
        ''' Loaded by LoadInfoCheptel on first read; Nothing when the tiers has none.
        ''' </summary>
        Public ReadOnly Property InfoCheptel As ICheptelInfo
            Get
                If Not _Loaded_InfoCheptel Then LoadInfoCheptel()
                Return _InfoCheptel
            End Get
        End Property

        Protected Sub SetAdresseCourrier(value As IAdresse)
            _AdresseCourrier = value
        End Sub

        Protected Sub SetAdresseFacturation(value As IAdresse)
            _AdresseFacturation = value
        End Sub

        Protected Sub SetInfoCheptel(value As ICheptelInfo)
            _InfoCheptel = value
        End Sub

        Protected Sub SetMail(value As String)
            _Mail = If(value, String.Empty)
        End Sub

        ''' <summary>
        ''' A derived class sets the mailing address, then calls this: without one, the tiers' own
        ''' address from its row is used.
        ''' </summary>
        Protected Overridable Sub LoadAdresseCourrier()
            If _AdresseCourrier Is Nothing Then _AdresseCourrier = _AdresseTiers
            _Loaded_AdresseCourrier = True
        End Sub

        ''' <summary>
        ''' A derived class sets the billing address, then calls this: without one, the tiers is
        ''' billed at its mailing address.
        ''' </summary>
        Protected Overridable Sub LoadAdresseFacturation()
            If _AdresseFacturation Is Nothing Then _AdresseFacturation = Coordonnees
            _Loaded_AdresseFacturation = True
        End Sub

        ''' <summary>
        ''' A derived class sets the herd information, then calls this.
        ''' </summary>
        Protected Overridable Sub LoadInfoCheptel()
            _Loaded_InfoCheptel = True
        End Sub

        ''' <summary>
        ''' The mailing address, or the tiers' own address when the mailing address is the tiers
        ''' itself.
        ''' </summary>
        Private ReadOnly Property Coordonnees As IAdresse
            Get
                Dim adr = AdresseCourrier
                Return If(adr Is Nothing OrElse adr Is Me, _AdresseTiers, adr)
            End Get
        End Property
#End Region

#Region "IAdresse"
        ''' <summary>
        ''' The tiers' mail: the one of its row until a derived class sets another (SetMail).
        ''' </summary>
        Private ReadOnly Property Mail As String Implements ISimpleAdresse.Mail
            Get
                Return _Mail
            End Get
        End Property
        Private ReadOnly Property Civilite As String Implements ISimpleAdresse.Civilite
            Get
                Return Coordonnees.Civilite
            End Get
        End Property
        Private ReadOnly Property Nom As String Implements ISimpleAdresse.Nom
            Get
                Return Coordonnees.Nom
            End Get
        End Property
        Private ReadOnly Property NomComplet As String Implements ISimpleAdresse.NomComplet
            Get
                Return Coordonnees.NomComplet
            End Get
        End Property
        Private ReadOnly Property NomContact As String Implements ISimpleAdresse.NomContact
            Get
                Return Coordonnees.NomContact
            End Get
        End Property
        Private ReadOnly Property Adresse1 As String Implements ISimpleAdresse.Adresse1
            Get
                Return Coordonnees.Adresse1
            End Get
        End Property
        Private ReadOnly Property Adresse2 As String Implements ISimpleAdresse.Adresse2
            Get
                Return Coordonnees.Adresse2
            End Get
        End Property
        Private ReadOnly Property CodePostal As String Implements ISimpleAdresse.CodePostal
            Get
                Return Coordonnees.CodePostal
            End Get
        End Property
        Private ReadOnly Property Commune As String Implements ISimpleAdresse.Commune
            Get
                Return Coordonnees.Commune
            End Get
        End Property
        Private ReadOnly Property CodePostalCommuneComplet As String Implements ISimpleAdresse.CodePostalCommuneComplet
            Get
                Return Coordonnees.CodePostalCommuneComplet
            End Get
        End Property
        Private ReadOnly Property Telephone1 As String Implements ISimpleAdresse.Telephone1
            Get
                Return Coordonnees.Telephone1
            End Get
        End Property
        Private ReadOnly Property Telephone1Formatted As String Implements ISimpleAdresse.Telephone1Formatted
            Get
                Return Coordonnees.Telephone1Formatted
            End Get
        End Property
        Private ReadOnly Property Telephone2 As String Implements ISimpleAdresse.Telephone2
            Get
                Return Coordonnees.Telephone2
            End Get
        End Property
        Private ReadOnly Property Telephone2Formatted As String Implements ISimpleAdresse.Telephone2Formatted
            Get
                Return Coordonnees.Telephone2Formatted
            End Get
        End Property
        Private ReadOnly Property Fax As String Implements ISimpleAdresse.Fax
            Get
                Return Coordonnees.Fax
            End Get
        End Property
        Private ReadOnly Property FaxFormatted As String Implements ISimpleAdresse.FaxFormatted
            Get
                Return Coordonnees.FaxFormatted
            End Get
        End Property
        Private ReadOnly Property AdresseCompleteFormatted As String Implements ISimpleAdresse.AdresseCompleteFormatted
            Get
                Return Coordonnees.AdresseCompleteFormatted
            End Get
        End Property
        Private ReadOnly Property AdresseCompleteTelFaxFormatted As String Implements ISimpleAdresse.AdresseCompleteTelFaxFormatted
            Get
                Return Coordonnees.AdresseCompleteTelFaxFormatted
            End Get
        End Property
        Private ReadOnly Property Pays As String Implements IAdresse.Pays
            Get
                Return Coordonnees.Pays
            End Get
        End Property
        Private Function CompareAdresse(otherAdresse As ISimpleAdresse) As Boolean Implements ISimpleAdresse.CompareAdresse
            Return Coordonnees.CompareAdresse(otherAdresse)
        End Function
        Private Function ToAdresse() As IAdresse Implements ISimpleAdresse.ToAdresse
            Return Coordonnees.ToAdresse()
        End Function
        Private Function ToAdresse(pays As String) As IAdresse Implements ISimpleAdresse.ToAdresse
            Return Coordonnees.ToAdresse(pays)
        End Function
#End Region

    End Class

End Namespace
