' Holds one activity period of a cheptel as the cheptel identifier plus a start date and an end
' date. Values come either from FillEntityFromDataRow, which reads the COPACH, NUCHEP, DACRCH and
' DACECH columns, or from InternalDeserializeOwnedData, which reads them back in the order
' InternalSerializeOwnedData wrote them. The entity refuses reloading, and the Cheptel property
' fetches the full cheptel on demand.
Imports System.Runtime.Serialization
Imports GallaTor
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports Lordaren.Core
Imports Lordaren.Data.Belterex
Imports GallaTor.TimeDateHelpers

Namespace Belterex
    ''' <summary>
    ''' Représente une période d'activité du cheptel
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class PeriodeActiviteCheptel
        Inherits DataEntity
        Implements ICopyable(Of PeriodeActiviteCheptel)

#Region "Attributes"

        ''' <summary>
        ''' Numéro Cheptel
        ''' </summary>
        Private _NumeroCheptel As IdentifiantCheptel

        ''' <summary>
        ''' Date debut
        ''' </summary>
        Private _DtDeb As DateOnly

        ''' <summary>
        ''' Date fin
        ''' </summary>
        Private _DtFin As DateOnly

#End Region

#Region "Constructeurs"

        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' The write order is identifier, start date, end date. InternalDeserializeOwnedData must
        ''' read in exactly this order after the base data, or every field after a mismatch gets the
        ''' wrong value.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)
            With writer
                .WriteObject(_NumeroCheptel)
                .WriteOptimized(_DtDeb)
                .WriteOptimized(_DtFin)
            End With
        End Sub

        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
            MyBase.InternalDeserializeOwnedData(reader, context)
            With reader
                _NumeroCheptel = CType(.ReadObject, IdentifiantCheptel)
                _DtDeb = .ReadOptimizedDateOnly
                _DtFin = .ReadOptimizedDateOnly
            End With
        End Sub

        Public Function Copy() As PeriodeActiviteCheptel Implements ICopyable(Of PeriodeActiviteCheptel).Copy
            Return CType(MyBase.CopyCore(), PeriodeActiviteCheptel)
        End Function

#End Region

#Region "Members"

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' Only the start date appears, formatted with ToShortDateString in the current
                ' culture. Two periods of the same cheptel with the same start therefore produce
                ' the same text.
                Return _NumeroCheptel.ToString & " (" & _DtDeb.ToShortDateString & ")"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Période d'activité d'un cheptel"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

            ' The identifier is built from the COPACH and NUCHEP columns as strings. DACRCH gives
            ' the start date and DACECH the end date, both read through DateOnlyHelper.FromDB.
            _NumeroCheptel = New IdentifiantCheptel(dRow("COPACH").ToString, dRow("NUCHEP").ToString)
            _DtDeb = DateOnlyHelper.FromDB(dRow, "DACRCH")
            _DtFin = DateOnlyHelper.FromDB(dRow, "DACECH")
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Reloading is refused through the base helper, so this entity is built only from
                ' rows and serialized data.
                MyBase.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Numéro du cheptel
        ''' </summary>
        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
            Get
                Return _NumeroCheptel
            End Get
        End Property

        ''' <summary>
        ''' Date de début de l'activité
        ''' </summary>
        Public ReadOnly Property DateDebutActivite As DateOnly
            Get
                Return _DtDeb
            End Get
        End Property

        ''' <summary>
        ''' Date de fin de l'activité
        ''' </summary>
        Public ReadOnly Property DateFinActivite As DateOnly
            Get
                Return _DtFin
            End Get
        End Property

        ''' <summary>
        ''' Cheptel
        ''' </summary>
        Public ReadOnly Property Cheptel As Cheptel
            Get
                ' The result is not cached: every read calls Cheptel.Load with the stored
                ' identifier, so repeated reads repeat the load.
                Return Cheptel.Load(_NumeroCheptel)
            End Get
        End Property

#End Region

    End Class

End Namespace
