' Reads one lactation row through a stored procedure keyed by the animal's country code, national
' number and lactation number, and wraps it in a Lactation. The Load overloads and ReloadDataRow
' all go through ReadData, so a reload re-runs the same query with the instance's own NumeroAnimal
' and NumLactation. The milk recordings sit behind a flag: Observations fills the collection on
' its first read and sets the flag, and FillEntityFromDataRow clears it. The fast serializer
' carries both the flag and the collection, so a copy deserialized with the flag set returns its
' recordings without querying again.
Imports GallaTor
Imports Lordaren.Data
Imports Lordaren.Elevage
Imports GallaTor.Data
Imports System.Runtime.Serialization
Imports System.Security
Imports GallaTor.Extensions
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Lactation of a cow, read through the belterex CL_LACT procedures. Its milk recordings are
    ''' loaded lazily and kept with the instance, including across fast serialization.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class Lactation
        Inherits BaseLactation
        Implements GallaTor.Objets.Core.ICopyable(Of Lactation)

        ''' <summary>
        ''' Called from Load in this class, which passes 1 as rowPosition; the base class applies
        ''' the row.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' Deserialization constructor for standard serialization; all state handling is left to
        ''' the base class.
        ''' </summary>
        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#Region "Serialisation"

        ''' <summary>
        ''' Base data is written first, then the flag, then the raw field. Reading the field rather
        ''' than the Observations property keeps serialization from triggering a database query, so
        ''' an unloaded lactation is written with its flag False.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            With writer
                .Write(_Loaded_ObservationLaitiere)
                .WriteObject(_ObservationsLaitieres)
            End With
        End Sub

        ''' <summary>
        ''' Reads back in exactly the order InternalSerializeOwnedData wrote: base data, flag, then
        ''' collection. Changing one side without the other misaligns the stream.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _Loaded_ObservationLaitiere = .ReadBoolean()
                _ObservationsLaitieres = DirectCast(.ReadObject(), ObservationLaitiereCollection)
            End With
        End Sub
#End Region

#Region "Overrides"

        ''' <summary>
        ''' Casts the base CopyCore result; DirectCast throws InvalidCastException if that object is
        ''' not a Lactation.
        ''' </summary>
        Public Function Copy() As Lactation Implements GallaTor.Objets.Core.ICopyable(Of Lactation).Copy
            Return DirectCast(CopyCore(), Lactation)
        End Function

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Lactation d'un bovin"
            End Get
        End Property

        ''' <summary>
        ''' Each time a row is applied the flag is cleared, so the next Observations read queries
        ''' again and matches the refreshed lactation.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            MyBase.FillEntityFromDataRow(dRow, rowPosition)

            _Loaded_ObservationLaitiere = False
        End Sub

#End Region

#Region "Accesseurs"
        ''' <summary>
        ''' Reload uses the same query as Load, driven by the identifiers already held by this
        ''' instance.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(NumeroAnimal, NumLactation)
            End Get
        End Property

#Region "Observations"
        Private _Loaded_ObservationLaitiere As Boolean
        Private _ObservationsLaitieres As ObservationLaitiereCollection

        ''' <summary>
        ''' If ObservationLaitiereCollection.Load returns Nothing, an empty collection from
        ''' NewInstance is stored instead. The flag is set in either case, so later reads return the
        ''' cached collection without another query.
        ''' </summary>
        Public ReadOnly Property Observations() As ObservationLaitiereCollection
            Get
                If Not _Loaded_ObservationLaitiere Then
                    _ObservationsLaitieres = ObservationLaitiereCollection.Load(Me)
                    If _ObservationsLaitieres Is Nothing Then
                        _ObservationsLaitieres = ObservationLaitiereCollection.NewInstance
                    End If
                    _Loaded_ObservationLaitiere = True
                End If
                Return _ObservationsLaitieres
            End Get
        End Property
#End Region
#End Region

#Region "Methodes Fabrique"

        ''' <summary>
        ''' numLactation is a Byte, so lactation numbers range from 0 to 255. The worker returns the
        ''' matching row, and Load treats Nothing as not found.
        ''' </summary>
        Private Shared Function ReadData(bovin As IdentifiantBovin, numLactation As Byte) As DataRow
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

            Return NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_CL_LACT ", _
                                                           New SqlParameter("@Pays", bovin.CodePays), _
                                                           New SqlParameter("@Bovin", bovin.NumeroNational), _
                                                           New SqlParameter("@NuLact", numLactation))
        End Function

        ''' <summary>
        ''' Shortcut that identifies the animal by its Numero.
        ''' </summary>
        Public Shared Function Load(bov As BaseBovin, numLactation As Byte) As Lactation
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))

            Return Load(bov.Numero, numLactation)
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing when no row matches, for example an unknown
        ''' lactation number for that animal.
        ''' </summary>
        Public Shared Function Load(bovin As IdentifiantBovin, numLactation As Byte) As Lactation
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

            Dim dRow As DataRow
            dRow = ReadData(bovin, numLactation)

            If dRow IsNot Nothing Then
                Return New Lactation(dRow, 1)
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class

End Namespace
