' Wraps one cheptel record that a stored procedure reads as a tier row, and accepts only rows
' whose TypeTiers column is 16. Each fill sets the holder country to "FR", and the holder number
' comes from the base NumeroTiers, so every label and holder lookup is built from those two values
' and the activity dates. The current holder is cached lazily with a loaded flag, reset on each
' fill and carried through fast serialization. The label properties load the holder again on every
' read. The address, mail and info hooks push values into the base through its Set methods before
' calling the base loaders.
Imports GallaTor.Extensions

Namespace Belterex

''' <summary>
''' Implémentation de l'objet métier <see cref="Cheptel"></see> pour la coopérative <see cref="Entreprise.EnumeratedValueIdEntreprise.Vosgienne">Vosgienne</see>
''' </summary>
<Serializable()>
Public Class CheptelVosgienne
    Inherits InterServices.Objets.Tiers
    Implements GallaTor.Objets.Core.ICopyable(Of CheptelVosgienne)

    ''' <summary>
    ''' Loaded flag for _CheptConduite. Each fill resets it to False, and it is written and read
    ''' back with the other owned data so that flag and value stay consistent after deserialization.
    ''' </summary>
    Private _Loaded_CheptConduite As Boolean
    Private _CheptConduite As PeriodeConduiteCheptelVosgienneCollection

#Region " Constructeurs "

    ''' <summary>
    ''' The constructor is protected, so callers get instances through Load, which passes only a row
    ''' that ReadData has already checked.
    ''' </summary>
    Protected Sub New(dRow As DataRow, rowPosition As Integer)

        MyBase.New(dRow, rowPosition)

        'Les constructeurs doivent être obligatoirement IMP
        ' et dans l'ordre

        ' 1) Remplissage des champs
        ' 2) LoadXXXXX, procédures de chargement internes
        ' 3) NAO, initialisations automatique

    End Sub

#End Region

#Region " Contrat de sérialisation "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CheptelVosgienne"/> class with serialized data.
    ''' </summary>
    ''' <param name="info">The <see cref="SerializationInfo"/> that holds the serialized object data.</param>
    ''' <param name="context">The <see cref="StreamingContext"/> that contains contextual information about the source or destination.</param>
    ''' <filterpriority>2</filterpriority>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Gets object data for serialization.
    ''' </summary>
    ''' <param name="info">The <see cref="SerializationInfo"/> to populate with data. </param>
    ''' <param name="context">The destination (see <see cref="StreamingContext"/>) for this serialization.</param>
    ''' <filterpriority>2</filterpriority>
    ''' <remarks>
    ''' Do not override this method. Whenever possible, implement the serialization contract by using the
    ''' <see cref="InternalSerializeOwnedData">InternalSerializeOwnedData</see> and the
    ''' <see cref="InternalDeserializeOwnedData">InternalDeserializeOwnedData</see> methods.
    ''' </remarks>
    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <inheritdoc />
    Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)

        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        ' The base data is written first. InternalDeserializeOwnedData also reads the base part
        ' first, so the two methods stay aligned on the stream.
        MyBase.InternalSerializeOwnedData(writer, context)

        ' The write order must match the read order in InternalDeserializeOwnedData exactly:
        ' country, conduct flag, conduct collection, holder flag, holder. Changing a field on one
        ' side only shifts every later read.
        writer.WriteOptimized(Me._PaysDetenteurActuel)
        ' Each loaded flag is written with its cached value, so a deserialized copy does not
        ' repeat the lazy load for a value that was already fetched, even when that value was
        ' Nothing.
        writer.Write(Me._Loaded_CheptConduite)
        writer.WriteObject(Me._CheptConduite)
        writer.Write(Me._Loaded_DetenteurActuel)
        writer.WriteObject(Me._DetenteurActuel)

    End Sub

    ''' <inheritdoc />
    Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)

        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._PaysDetenteurActuel = .ReadOptimizedString
            Me._Loaded_CheptConduite = .ReadBoolean
            ' ReadObject returns Object, so this cast holds only if the writer stored a collection
            ' of this type or Nothing.
            Me._CheptConduite = CType(.ReadObject, PeriodeConduiteCheptelVosgienneCollection)
            Me._Loaded_DetenteurActuel = .ReadBoolean
            Me._DetenteurActuel = CType(.ReadObject, DetenteurVosgienne)
        End With

    End Sub

    ''' <summary>
    ''' Crée une copie exacte de l'objet (copie en profondeur).
    ''' </summary>
    ''' <returns>Une copie exacte (en profondeur) de cette instance.</returns>
    Public Shadows Function Copy() As CheptelVosgienne Implements GallaTor.Objets.Core.ICopyable(Of CheptelVosgienne).Copy
        ' DirectCast throws if CopyCore returns an object that is not a CheptelVosgienne.
        Return DirectCast(MyBase.CopyCore(), CheptelVosgienne)
    End Function

#End Region

#Region " Interface Cheptel "

    Public Overrides ReadOnly Property TypeEntiteMetier As String
        Get
            Return "Cheptel OS Vosgienne"
        End Get
    End Property

#End Region

#Region " Champs non stockés "

    Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)

        ' The base fill runs first. The code below then fixes the holder country to "FR" and
        ' clears both lazy caches, so a refill from a new row never keeps a holder or collection
        ' loaded for the previous row.
        MyBase.FillEntityFromDataRow(dRow, rowPosition)

        '// Inits

        Me._PaysDetenteurActuel = "FR"

        Me._Loaded_CheptConduite = False
        Me._CheptConduite = Nothing
        Me._Loaded_DetenteurActuel = False
        Me._DetenteurActuel = Nothing

    End Sub

    Protected Overrides ReadOnly Property ReloadDataRow As DataRow
        Get
            ' A reload goes through ReadData again, so it gets Nothing if the row no longer exists
            ' or its TypeTiers is no longer 16.
            Return ReadData(Me.NumeroCheptel)
        End Get
    End Property

#End Region

#Region " Complément des champs d'address des tiers pour le remplissage des champs d'adresse et mail des clients "

    Public Overrides ReadOnly Property LibelleTiersComplet As String
        Get
            ' The holder is loaded on every read, not taken from the DetenteurActuel cache. With no
            ' holder for the current number, its name and town are left empty.
            Dim det = DetenteurVosgienne.Load(Me._PaysDetenteurActuel, Me.NumeroDetenteurActuel)
            ' A default DateOnly end date means the activity is still open, which selects the "Pas
            ' de fin" form. For example, a start on 01/03/2020 with no end gives "... (01/03/2020-
            ' Pas de fin)", and ToShortDateString uses the current culture's short date format.
            If Me.DateFinActivite <> New DateOnly Then
                Return "{0} [FR {1}] - {2} {3} ({4}-{5})".ToFormatInvariant(Me.FormattedNumeroTiers, Me.NumeroDetenteurActuel, det?.NomComplet, det?.Commune, Me.DateDebutActivite.ToShortDateString, Me.DateFinActivite.ToShortDateString)
            Else
                Return "{0} [FR {1}] - {2} {3} ({4}- Pas de fin)".ToFormatInvariant(Me.FormattedNumeroTiers, Me.NumeroDetenteurActuel, det?.NomComplet, det?.Commune, Me.DateDebutActivite.ToShortDateString)
            End If
        End Get
    End Property

#End Region

#Region "Numéro de détenteur"

    Public Overrides ReadOnly Property LibelleNumeroDetenteurSeul As String
        Get
            ' For holder number 88123456 this yields "FR 88123456". The "FR" prefix is literal
            ' text and does not read _PaysDetenteurActuel.
            Return "FR {0}".ToFormatInvariant(NumeroDetenteurActuel)
        End Get
    End Property

    Public Overrides ReadOnly Property LibelleNumeroDetenteurDate As String
        Get
            ' Comparing a DateOnly with Nothing tests against the default date, so this is the
            ' same open-activity test as in LibelleTiersComplet.
            If Me.DateFinActivite <> Nothing Then
                Return "FR {0} ({1}-{2})".ToFormatInvariant(NumeroDetenteurActuel, Me.DateDebutActivite.ToShortDateString, Me.DateFinActivite.ToShortDateString)
            Else
                Return "FR {0} ({1}- Pas de fin)".ToFormatInvariant(NumeroDetenteurActuel, Me.DateDebutActivite.ToShortDateString)
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property LibelleNumeroDetenteurNom As String
        Get
            ' The holder is loaded on each read instead of using DetenteurActuel. With no holder,
            ' det?.NomComplet is Nothing and the label ends right after the dash.
            Dim det = DetenteurVosgienne.Load(Me._PaysDetenteurActuel, Me.NumeroDetenteurActuel)
            Return "FR {0} - {1}".ToFormatInvariant(NumeroDetenteurActuel, det?.NomComplet)
        End Get
    End Property

    Public Overrides ReadOnly Property LibelleNumeroDetenteurNomDate As String
        Get
            ' The holder is loaded on each read, as in LibelleNumeroDetenteurNom. The end-date
            ' test picks between the closed form and the "Pas de fin" form.
            Dim det = DetenteurVosgienne.Load(Me._PaysDetenteurActuel, Me.NumeroDetenteurActuel)

            If Me.DateFinActivite <> Nothing Then
                Return "FR {0} - {1} ({2}-{3})".ToFormatInvariant(NumeroDetenteurActuel, det?.NomComplet, Me.DateDebutActivite.ToShortDateString, Me.DateFinActivite.ToShortDateString)
            Else
                Return "FR {0} - {1} ({2}- Pas de fin)".ToFormatInvariant(NumeroDetenteurActuel, det?.NomComplet, Me.DateDebutActivite.ToShortDateString)
            End If
        End Get
    End Property

#End Region

#Region "Dénomination"

    Public Overrides ReadOnly Property LibelleDenominationSeul As String
        Get
            ' Unlike the other labels, this one turns a missing holder into String.Empty
            ' explicitly instead of formatting a blank argument.
            Return If(DetenteurVosgienne.Load(Me._PaysDetenteurActuel, Me.NumeroDetenteurActuel)?.NomComplet, String.Empty)
        End Get
    End Property

    Public Overrides ReadOnly Property LibelleDenominationDate As String
        Get
            Dim det = DetenteurVosgienne.Load(Me._PaysDetenteurActuel, Me.NumeroDetenteurActuel)

            If Me.DateFinActivite <> Nothing Then
                ' String.Format with a Nothing provider formats with the current culture. A
                ' missing holder leaves an empty name before the dates.
                Return String.Format(Nothing, "{0} ({1}-{2})", det?.NomComplet, Me.DateDebutActivite.ToShortDateString, Me.DateFinActivite.ToShortDateString)
            Else
                Return String.Format(Nothing, "{0} ({1}- Pas de fin)", det?.NomComplet, Me.DateDebutActivite.ToShortDateString)
            End If
        End Get
    End Property

#End Region

    Protected Overrides Function GiveNomAgentCL() As String
        Return MyBase.GiveNomAgentCL()
    End Function

    Protected Overrides Function GiveTiersActuel() As InterServices.Objets.Tiers
        ' The cheptel as of today's date is preferred, with the undated load as the fallback when
        ' no dated record is found. The result is still Nothing when neither load finds one.
        Dim c = Cheptel.Load(Me.NumeroCheptel, GallaTor.TimeDateHelpers.DateOnlyHelper.Now)

        If c Is Nothing Then
            c = Cheptel.Load(Me.NumeroCheptel)
        End If
        Return c
    End Function

    Protected Overrides Sub LoadAdresseCourrier()
        ' The mailing address is set from this instance itself before the base loader runs.
        Me.SetAdresseCourrier(Me)
        MyBase.LoadAdresseCourrier()
    End Sub

    Protected Overrides Sub LoadAdresseFacturation()

        ' Reading DetenteurActuel triggers its lazy load, which also sets the mail. With no
        ' holder, no billing address is set here before the base loader runs.
        If Me.DetenteurActuel IsNot Nothing Then
            Me.SetAdresseFacturation(Me.DetenteurActuel.ToAdresse)
        End If
        MyBase.LoadAdresseFacturation()
    End Sub

    Protected Overrides Sub LoadInfoCheptel()

        ' The info is set to Nothing before the base loader runs, so this class supplies no
        ' cheptel info of its own.
        Me.SetInfoCheptel(Nothing)

        MyBase.LoadInfoCheptel()

    End Sub

    ''' <summary>
    ''' Infos complémentaires du cheptel Detenteur actuel
    ''' </summary>
    Public Shadows ReadOnly Property InfoCheptel As InfoCheptel
        Get
            ' CType of Nothing yields Nothing, and InfoCheptelCategorie handles that case by
            ' returning an empty string.
            Return CType(MyBase.InfoCheptel, InfoCheptel)
        End Get
    End Property

    Public ReadOnly Property Mail As String '// Cheptel Vosgienne
        Get
            ' Each read pushes the current mail into the base through SetMail, or an empty string
            ' when there is no holder, so reading this property changes base state.
            If Me.DetenteurActuel Is Nothing Then
                Me.SetMail(String.Empty)
                Return String.Empty
            Else
                Me.SetMail(Me.DetenteurActuel.Mail)
                Return Me.DetenteurActuel.Mail
            End If
        End Get
    End Property

    Public Shadows ReadOnly Property NumeroCheptel As IdentifiantCheptel '// Cheptel Vosgienne
        Get
            ' A new IdentifiantCheptel is built from the base NumeroTiers on every read, so
            ' successive reads return distinct instances.
            Return New IdentifiantCheptel(MyBase.NumeroTiers)
        End Get
    End Property

    Public ReadOnly Property PaysDetenteurActuel As String
        Get
            Return Me._PaysDetenteurActuel
        End Get
    End Property
    Private _PaysDetenteurActuel As String   '// Cheptel Vosgienne
    Public ReadOnly Property NumeroDetenteurActuel As String
        Get
            ' The value is taken from the base NumeroTiers, so it changes only when the entity is
            ' refilled from a row.
            Return MyBase.NumeroTiers.NumeroDetenteur
        End Get
    End Property

    Public Shadows ReadOnly Property NumeroDetenteurActuelComplet As String '// Cheptel Vosgienne
        Get
            ' Country and number are joined with one space: "FR" and 88123456 give "FR 88123456".
            Return Me._PaysDetenteurActuel & " " & NumeroDetenteurActuel
        End Get
    End Property

    ''' <summary>
    ''' Loaded flag for the holder cache. It stays True even when the lookup returned Nothing, so a
    ''' missing holder is not queried again until the next fill.
    ''' </summary>
    Private _Loaded_DetenteurActuel As Boolean
    Private _DetenteurActuel As DetenteurVosgienne
    ''' <summary>
    ''' Détenteur actuel du cheptel à la date du jour
    ''' </summary>
    Public Shadows ReadOnly Property DetenteurActuel As DetenteurVosgienne
        Get
            ' The first read loads the holder by country and number and copies its mail into the
            ' base. Later reads return the cached value.
            If Not Me._Loaded_DetenteurActuel Then
                Me._DetenteurActuel = DetenteurVosgienne.Load(Me._PaysDetenteurActuel, NumeroDetenteurActuel)
                If Me._DetenteurActuel IsNot Nothing Then Me.SetMail(Me._DetenteurActuel.Mail)
                Me._Loaded_DetenteurActuel = True
            End If

            Return Me._DetenteurActuel
        End Get
    End Property

    Public Shadows ReadOnly Property EntrepriseBellemex As Bellemex.Objets.EntrepriseBellemex
        Get
            Return MyBase.EntrepriseBellemex
        End Get
    End Property

    Public ReadOnly Property InfoCheptelCategorie As String   '// Cheptel Vosgienne
        Get
            If Me.InfoCheptel IsNot Nothing Then
                Return Me.InfoCheptel.Categorie
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for a null number, a missing row, or a row whose TypeTiers column is not 16,
    ''' so callers cannot tell these three cases apart.
    ''' </summary>
    Private Shared Function ReadData(numeroCheptel As IdentifiantCheptel) As DataRow

        ' Lecture dans le RVG Cheptels

        If numeroCheptel Is Nothing Then Return Nothing

        Dim dRow As DataRow

        ' Only the Numero part of the identifier is sent as @NumeroTiers.
        dRow = Lordaren.Data.NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_V_RVG_CheptelAsTiers",
                          New Microsoft.Data.SqlClient.SqlParameter("@NumeroTiers", numeroCheptel.Numero))
        If dRow Is Nothing Then
            Return Nothing
        Else
            Dim TypeTiers As Integer = CInt(dRow("TypeTiers"))
            If TypeTiers = 16 Then
                Return dRow
            Else
                Return Nothing
            End If
        End If

    End Function

    ''' <summary>
    ''' A null number raises an exception here, whereas ReadData would just return Nothing. A
    ''' missing row, or a row of another tier type, still yields Nothing.
    ''' </summary>
    Public Shared Shadows Function Load(numeroCheptel As IdentifiantCheptel) As CheptelVosgienne
        ArgumentNullException.ThrowIfNull(numeroCheptel, NameOf(numeroCheptel))

        Dim dRow As DataRow = ReadData(numeroCheptel)

        If dRow IsNot Nothing Then
            Return New CheptelVosgienne(dRow, 1)
        End If

        Return Nothing

    End Function

End Class
End Namespace
