Imports System.Runtime.Serialization
Imports Lordaren.Data.Belterex
Imports GallaTor.TimeDateHelpers
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports Lordaren.Elevage.Objets.Belterex.DictionarySpecialized

Namespace Belterex
    ''' <summary>
    ''' Représente une option d'abonnement de la conduite laitière
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class OptionAboCL
        Inherits BaseObjetSig
        Implements ICopyable(Of OptionAboCL)

#Region "Attributes"

        ''' <summary>
        ''' Numéro du cheptel
        ''' </summary>
        Private _NumeroCheptel As IdentifiantCheptel

        ''' <summary>
        ''' Code du service
        ''' </summary>
        Private _CodeService As String

        ''' <summary>
        ''' Libellé du service
        ''' </summary>
        Private _LibService As String

        ''' <summary>
        ''' Date de début de l'abonnement
        ''' </summary>
        Private _DtDebAbo As DateOnly

        ''' <summary>
        ''' Date de fin de l'abonnement
        ''' </summary>
        Private _DtFinAbo As DateOnly

        ''' <summary>
        ''' Indique si l'option est fermée pilote
        ''' </summary>
        Private _FermePilote As Boolean

        ''' <summary>
        ''' Code du secteur CL
        ''' </summary>
        Private _SecteurCL As String

        ''' <summary>
        ''' Libellé du nom de l'agent CL
        ''' </summary>
        Private _LibelleNomAgentCL As String

        ''' <summary>
        ''' Dictionnaires des services Cetomir
        ''' </summary>
        Private Shared _DicServices As ServiceEcelDictionary

#End Region

#Region "Constructeurs"

        ''' <summary>
        ''' Private, so callers never build an option directly; instances come from a data row while
        ''' a collection is filled, or from serialized data.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Deserialization entry point; the owned fields are restored by
        ''' InternalDeserializeOwnedData, not here.
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' The base data is written first, then the owned fields in a fixed order.
        ''' InternalDeserializeOwnedData must read them back in exactly this order and with matching
        ''' types. A field added here needs a read at the same position there, or every later field
        ''' is read wrongly.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)
            With writer
                .WriteObject(_NumeroCheptel)
                .WriteOptimized(_CodeService)
                .WriteOptimized(_LibService)
                .WriteOptimized(_DtDebAbo)
                .WriteOptimized(_DtFinAbo)
                .Write(_FermePilote)
                .WriteOptimized(_SecteurCL)
                .WriteOptimized(_LibelleNomAgentCL)
            End With
        End Sub

        ''' <summary>
        ''' Mirrors InternalSerializeOwnedData field for field. Reordering or skipping one read
        ''' shifts the stream for all the fields that follow.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                _NumeroCheptel = CType(.ReadObject, IdentifiantCheptel)
                _CodeService = .ReadOptimizedString
                _LibService = .ReadOptimizedString
                _DtDebAbo = .ReadOptimizedDateOnly
                _DtFinAbo = .ReadOptimizedDateOnly
                _FermePilote = .ReadBoolean
                _SecteurCL = .ReadOptimizedString
                _LibelleNomAgentCL = .ReadOptimizedString
            End With
        End Sub

        Public Function Copy() As OptionAboCL Implements ICopyable(Of OptionAboCL).Copy
            Return CType(MyBase.CopyCore(), OptionAboCL)
        End Function

#End Region

#Region "Members"

        ''' <summary>
        ''' Herd number, service code and start date, for example "&lt;herd&gt; [TS - &lt;start
        ''' date&gt;]". The date uses the current culture's short format, so the text differs
        ''' between cultures.
        ''' </summary>
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return "{0} [{1} - {2}]" _
                        .ToFormatInvariant(_NumeroCheptel.ToString, _CodeService, _DtDebAbo.ToShortDateString)
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Options abonnements CL"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ' Labels for the service and the field agent are resolved once, here, from the
            ' reference data current at load time. They are not refreshed afterwards, so a label
            ' changed later shows only after the options are loaded again.
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
            ' Numéro du cheptel
            _NumeroCheptel = New IdentifiantCheptel(dRow("COPACH").ToString, dRow("NUCHEP").ToString)
            ' Code du service
            _CodeService = dRow("OPTSER").ToString
            ' Libellé du service
            If ServicesDictionary.ContainsKey(_CodeService) Then
                ' The first lookup builds the shared services dictionary, so the first row loaded
                ' pays that cost.
                _LibService = ServicesDictionary.Item(_CodeService).LibRef
            Else
                ' A service code that is not in the dictionary gives "N/A" instead of an error, so
                ' a row never leaves the label empty.
                _LibService = "N/A"
            End If
            ' Date début abonnement
            _DtDebAbo = DateOnlyHelper.FromDB(dRow, "DADEAD")
            ' Date de fin de l'abonnement
            _DtFinAbo = DateOnlyHelper.FromDB(dRow, "DAFIAD")
            ' Indique si l'option est fermée pilote
            _FermePilote = Not dRow.IsNull("FERPIL") AndAlso dRow("FERPIL").ToString = "O"
            ' Code du secteur CL
            _SecteurCL = dRow("SECHCL").ToString
            ' Libellé du nom de l'agent CL
            If Secteur.SecteurExists(_SecteurCL) Then
                ' The agent name comes from the sector known at load time.
                _LibelleNomAgentCL = Secteur.GetSecteur(_SecteurCL).NomControleur
            Else
                ' An unknown or empty sector code gives "N/A", the same fallback used for the
                ' service label.
                _LibelleNomAgentCL = "N/A"
            End If
        End Sub

        ''' <summary>
        ''' No reload query is defined for a single option; reload the whole collection instead.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                MyBase.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le numéro du cheptel
        ''' </summary>
        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
            Get
                Return _NumeroCheptel
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le code du service
        ''' </summary>
        Public ReadOnly Property CodeService As String
            Get
                Return _CodeService
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le libellé du service
        ''' </summary>
        Public ReadOnly Property LibelleService As String
            Get
                Return _LibService
            End Get
        End Property

        ''' <summary>
        ''' Renvoie la date de début de l'abonnement
        ''' </summary>
        Public ReadOnly Property DateDebutAbonnement As DateOnly
            Get
                Return _DtDebAbo
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le libellé de la date de début de l'abonnement
        ''' </summary>
        Public ReadOnly Property LibelleDateDebutAbonnement As String
            Get
                ' The default DateOnly (Nothing) stands for "no start date" and is shown as an
                ' empty string rather than as the default date's text.
                If Not _DtDebAbo = Nothing Then
                    Return _DtDebAbo.ToShortDateString
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Renvoie la date de fin de l'abonnement
        ''' </summary>
        Public ReadOnly Property DateFinAbonnement As DateOnly
            Get
                Return _DtFinAbo
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le libellé de la date de fin de l'abonnement
        ''' </summary>
        Public ReadOnly Property LibelleDateFinAbonnement As String
            Get
                ' Same rule as the start date: the default value is shown as an empty string.
                If Not _DtFinAbo = Nothing Then
                    Return _DtFinAbo.ToShortDateString
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Renvoie si l'abonnement est fermé pilote
        ''' </summary>
        Public ReadOnly Property FermePilote As Boolean
            Get
                Return _FermePilote
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le code du secteur CL
        ''' </summary>
        Public ReadOnly Property SecteurCL As String
            Get
                Return _SecteurCL
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le libellé du nom de l'agent CL
        ''' </summary>
        Public ReadOnly Property LibelleNomAgentCL As String
            Get
                Return _LibelleNomAgentCL
            End Get
        End Property

        ''' <summary>
        ''' Cheptel asoocié à l'option d'abonnement de la CL
        ''' </summary>
        Public ReadOnly Property Cheptel As Cheptel
            Get
                ' The herd is not kept on this object; every read of this property calls
                ' Cheptel.Load again.
                Return Cheptel.Load(_NumeroCheptel)
            End Get
        End Property

        ''' <summary>
        ''' Est ce que ce service est de type Cetomir ?
        ''' </summary>
        Public ReadOnly Property EstCetomir As Boolean
            Get
                ' Only the exact codes "TS" and "CE" count as Cetomir services; any other code,
                ' including "N/A" cases, gives False.
                Return _CodeService = "TS" Or _CodeService = "CE"
            End Get
        End Property

        ''' <summary>
        ''' Dictionnaire avec la liste des services Cetomir
        ''' </summary>
        Public Shared ReadOnly Property ServicesDictionary As ServiceEcelDictionary
            Get
                ' Built on first access and then shared by every instance until ResetReferences
                ' clears it.
                If _DicServices Is Nothing Then
                    _DicServices = ServiceEcelDictionary.NewInstance
                End If

                Return _DicServices
            End Get
        End Property

        ''' <summary>
        ''' Drops the cached services dictionary so that the next access rebuilds it. Options
        ''' already loaded keep the labels they were given.
        ''' </summary>
        Public Shared Sub ResetReferences()
            _DicServices = Nothing
        End Sub

#End Region

    End Class

End Namespace
