' Holds one period row of an EntiteTracabilite: the EspeceElem code, start and end dates, and
' optional CodeFil and ModeElv codes, each code paired with a label looked up when the row is
' read. EntiteTracabilitePeriodeCollection.Load runs belterex.sp_getcol_ENT for the entity's
' PaysEntite and NumEntite and passes the resulting table to Fill. FillEntityFromDataRow maps one
' row's columns onto the eight fields. Those fields travel through the fast serializer after the
' base data, written and read in the same order. A single period offers no reload of its own.
Imports GallaTor.Data
Imports System.Runtime.Serialization
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Elevage.Objets.Belterex.DictionarySpecialized
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Créé le 15/02/2012.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class EntiteTracabilitePeriode
        Inherits DataEntity
        Implements ICopyable(Of EntiteTracabilitePeriode)

        ''' <summary>
        ''' Code read from the EspeceElem column and its label; "P" gets a fixed label, and any
        ''' other code is looked up in EspeceElementaireDictionary.
        ''' </summary>
        Private _EspeceElem As String
        Private _LibEspeceElem As String
        ''' <summary>
        ''' Period bounds from the TDDebPrd and TDFinPrd columns, converted by
        ''' DateOnlyHelper.FromDB.
        ''' </summary>
        Private _DebPrd As DateOnly
        Private _FinPrd As DateOnly
        ''' <summary>
        ''' Sector code and label; both are set to String.Empty together when CodeFil is null in the
        ''' row.
        ''' </summary>
        Private _CodeFiliere As String
        Private _LibCodeFiliere As String
        ''' <summary>
        ''' Rearing-mode code and label; both are set to String.Empty together when ModeElv is null.
        ''' </summary>
        Private _ModeElevage As String
        Private _LibModeElevage As String

#Region " Constructeur "

        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Serialisation "

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Writes this class's fields after the base data. InternalDeserializeOwnedData must read
        ''' them back in exactly this order and with matching types, so adding, removing or
        ''' reordering a field means changing both methods together.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer)
            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteOptimized(_EspeceElem)
            writer.WriteOptimized(_LibEspeceElem)
            ' The two dates use the DateOnly overload, matched by ReadOptimizedDateOnly on the
            ' read side.
            writer.WriteOptimized(_DebPrd)
            writer.WriteOptimized(_FinPrd)
            writer.WriteOptimized(_CodeFiliere)
            writer.WriteOptimized(_LibCodeFiliere)
            writer.WriteOptimized(_ModeElevage)
            writer.WriteOptimized(_LibModeElevage)
        End Sub

        ''' <summary>
        ''' Mirror of InternalSerializeOwnedData: base data first, then the eight fields in the
        ''' order they were written. A mismatch here would shift every later value.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader)
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _EspeceElem = .ReadOptimizedString()
                _LibEspeceElem = .ReadOptimizedString()
                _DebPrd = .ReadOptimizedDateOnly()
                _FinPrd = .ReadOptimizedDateOnly()
                _CodeFiliere = .ReadOptimizedString()
                _LibCodeFiliere = .ReadOptimizedString()
                _ModeElevage = .ReadOptimizedString()
                _LibModeElevage = .ReadOptimizedString()
            End With
        End Sub

#End Region

#Region " Fonctions génériques "

        ''' <summary>
        ''' Casts the result of CopyCore to this type so callers get an EntiteTracabilitePeriode
        ''' without casting.
        ''' </summary>
        Public Shadows Function Copy() As EntiteTracabilitePeriode Implements ICopyable(Of EntiteTracabilitePeriode).Copy
            Return CType(CopyCore(), EntiteTracabilitePeriode)
        End Function

#End Region

#Region " Identifiant "

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' Built from the species label, a hyphen and the start date in the current
                ' culture's short date format, so with the label "Porc" it reads "Porc-" followed
                ' by that date. Two periods with the same species label and start date give the
                ' same text.
                Return Me._LibEspeceElem & "-" & Me._DebPrd.ToShortDateString
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Période d'activité d'une EGET"
            End Get
        End Property

#End Region

#Region " Fonctions Privées "

        ''' <summary>
        ''' Reads the columns of one result row into the fields; dRow must not be Nothing.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            ArgumentNullException.ThrowIfNull(dRow)
            '
            Me._EspeceElem = dRow("EspeceElem").ToString()
            ' "P" is labelled "Porc" directly without consulting EspeceElementaireDictionary;
            ' every other code takes the LibRef of the dictionary entry keyed by that code.
            If Me._EspeceElem = "P" Then
                Me._LibEspeceElem = "Porc"
            Else
                ' NewInstance is called again for each row filled, and its indexer is keyed by the
                ' raw code string.
                Dim dic As EspeceElementaireDictionary = EspeceElementaireDictionary.NewInstance()
                Me._LibEspeceElem = dic.Item(Me._EspeceElem).LibRef
            End If
            '
            Me._DebPrd = DateOnlyHelper.FromDB(dRow, "TDDebPrd")
            Me._FinPrd = DateOnlyHelper.FromDB(dRow, "TDFinPrd")
            '
            If Not dRow.IsNull("CodeFil") Then
                ' Code and label are filled only when CodeFil holds a value. A database null
                ' leaves both as empty strings, with no dictionary lookup.
                Me._CodeFiliere = dRow("CodeFil").ToString()
                Dim dic As CodeFiliereDictionary = CodeFiliereDictionary.NewInstance()
                Me._LibCodeFiliere = dic.Item(Me._CodeFiliere).LibRef
            Else
                Me._CodeFiliere = String.Empty
                Me._LibCodeFiliere = String.Empty
            End If
            '
            If Not dRow.IsNull("ModeElv") Then
                ' Same pattern for ModeElv: a lookup in ModeElevageDictionary when present, empty
                ' strings when null.
                Me._ModeElevage = dRow("ModeElv").ToString()
                Dim dic As ModeElevageDictionary = ModeElevageDictionary.NewInstance()
                Me._LibModeElevage = dic.Item(Me._ModeElevage).LibRef
            Else
                Me._ModeElevage = String.Empty
                Me._LibModeElevage = String.Empty
            End If

        End Sub

        ''' <summary>
        ''' No single-row reread exists for a period. The getter hands off to
        ''' ThrowNoReloadSupportException, and the Return Nothing only completes the property's
        ''' signature.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                Me.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

#End Region

#Region " Propriétés "

        Public ReadOnly Property EspeceElementaire As String
            Get
                Return Me._EspeceElem
            End Get
        End Property

        Public ReadOnly Property LibelleEspeceElementaire As String
            Get
                Return Me._LibEspeceElem
            End Get
        End Property

        Public ReadOnly Property DateDebutPeriode As DateOnly
            Get
                Return Me._DebPrd
            End Get
        End Property

        Public ReadOnly Property DateFinPeriode As DateOnly
            Get
                Return Me._FinPrd
            End Get
        End Property

        Public ReadOnly Property CodeFiliere As String
            Get
                Return Me._CodeFiliere
            End Get
        End Property

        Public ReadOnly Property LibelleCodeFiliere As String
            Get
                Return Me._LibCodeFiliere
            End Get
        End Property

        Public ReadOnly Property ModeElevage As String
            Get
                Return Me._ModeElevage
            End Get
        End Property

        Public ReadOnly Property LibelleModeElevage As String
            Get
                Return Me._LibModeElevage
            End Get
        End Property

#End Region

    End Class

#Region " EntiteTracabilitePeriodeCollection "

    ''' <summary>
    ''' Créé le 15/02/2012.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class EntiteTracabilitePeriodeCollection
        Inherits BaseDataEntityCollection(Of EntiteTracabilitePeriode)

#Region " Constructeur "

        ''' <summary>
        ''' Private; callers obtain collections through NewInstance or Load.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Serialisation "

        <Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " NewInstance "

        Public Overloads Shared Function NewInstance() As EntiteTracabilitePeriodeCollection
            Return New EntiteTracabilitePeriodeCollection()
        End Function

        ''' <summary>
        ''' Creates an empty collection and passes the given sequence to InitializeCollection, for
        ''' wrapping the result of an in-memory query.
        ''' </summary>
        Public Overloads Shared Function NewInstance(queryResult As IEnumerable(Of EntiteTracabilitePeriode)) As EntiteTracabilitePeriodeCollection
            Dim c As EntiteTracabilitePeriodeCollection = NewInstance()
            c.InitializeCollection(queryResult)
            Return c
        End Function

#End Region

#Region " Load "

        ''' <summary>
        ''' Both Load overloads go through InternalLoad; this one passes no progress handler.
        ''' </summary>
        Public Overloads Shared Function Load(ent As EntiteTracabilite) As EntiteTracabilitePeriodeCollection
            Return InternalLoad(ent, Nothing)
        End Function

        Public Overloads Shared Function Load(ent As EntiteTracabilite, handler As EventHandler(Of DataProcessingEventArgs)) As EntiteTracabilitePeriodeCollection
            Return InternalLoad(ent, handler)
        End Function

        ''' <summary>
        ''' The steps run in this order: attach the handler to the collection and worker, run
        ''' belterex.sp_getcol_ENT with PaysEntite and NumEntite, fill from the returned table, then
        ''' detach the handler. The handler is therefore wired only for the duration of this load.
        ''' </summary>
        Private Overloads Shared Function InternalLoad(ent As EntiteTracabilite, handler As EventHandler(Of DataProcessingEventArgs)) As EntiteTracabilitePeriodeCollection
            ArgumentNullException.ThrowIfNull(ent)

            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Dim col As EntiteTracabilitePeriodeCollection = EntiteTracabilitePeriodeCollection.NewInstance()
            ConnectDataProcessingEvents(col, worker, handler)
            Dim dt As DataTable = worker.GetDataTable(handler, CommandType.StoredProcedure, "belterex.sp_getcol_ENT",
                                                      New SqlParameter("@CpEntite", ent.PaysEntite),
                                                      New SqlParameter("@Entite", ent.NumEntite))
            ' A Nothing table makes the method return Nothing rather than an empty collection, so
            ' callers must test for it.
            If dt Is Nothing Then
                col = Nothing
            Else
                col.Fill(True, dt)
            End If
            ' Runs on both branches before returning.
            DisconnectDataProcessingEvents(col, worker, handler)
            Return col
        End Function

#End Region

    End Class

#End Region

End Namespace
