' Vosges-breed counterpart of the cow lactation: one row read through a breed-specific stored
' procedure keyed by country code, national number and lactation number. The Load overloads and
' ReloadDataRow share ReadData, so a reload re-runs the same query with the instance's
' NumeroAnimal and NumLactation. Fast serialization appends a loaded flag and the observation
' collection after the base data and reads them back in the same order. FillEntityFromDataRow
' clears the flag whenever a row is applied.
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
    ''' Sealed entity with private constructors, so instances come from Load or the serialization
    ''' paths.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class LactationVosgienne
        Inherits BaseLactation
        Implements GallaTor.Objets.Core.ICopyable(Of LactationVosgienne)

        ''' <summary>
        ''' Load passes 1 as rowPosition.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#Region "Serialisation"

        ''' <summary>
        ''' The order here must match InternalDeserializeOwnedData: base data, flag, then
        ''' collection.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)

            With writer
                .Write(_Loaded_ObservationLaitiere)
                ' Written through the Observations property, which returns the field unchanged.
                .WriteObject(Observations)
            End With
        End Sub

        ''' <summary>
        ''' Restores the flag and the collection in the order they were written.
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(reader As GallaTor.FastSerializer.SerializationReader, context As Object)
            ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                _Loaded_ObservationLaitiere = .ReadBoolean()
                _Observations = DirectCast(.ReadObject(), ObservationLaitiereCollection)
            End With
        End Sub
#End Region

#Region "Overrides"
        ''' <summary>
        ''' Casts the base CopyCore result; DirectCast throws InvalidCastException if that object is
        ''' not a LactationVosgienne.
        ''' </summary>
        Public Function Copy() As LactationVosgienne Implements GallaTor.Objets.Core.ICopyable(Of LactationVosgienne).Copy
            Return DirectCast(CopyCore(), LactationVosgienne)
        End Function

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Lactation d'un bovin (Race vosgienne)"
            End Get
        End Property


#End Region

#Region "Accesseurs"

        ''' <summary>
        ''' Reload re-runs ReadData with the current animal and lactation number.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
            Get
                Return ReadData(NumeroAnimal, NumLactation)
            End Get
        End Property

        ''' <summary>
        ''' Clears the loaded flag each time a row is applied.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            MyBase.FillEntityFromDataRow(dRow, rowPosition)

            _Loaded_ObservationLaitiere = False
        End Sub

        Private _Loaded_ObservationLaitiere As Boolean
        Private _Observations As ObservationLaitiereCollection


        Public ReadOnly Property Observations() As ObservationLaitiereCollection
            Get
                Return _Observations
            End Get
        End Property

#End Region

#Region "Methodes Fabrique"

        ''' <summary>
        ''' Takes the same three parameters as the cow lactation query but calls the RVG procedure.
        ''' numLactation is a Byte, which limits it to 0 to 255.
        ''' </summary>
        Private Shared Function ReadData(bovin As IdentifiantBovin, numLactation As Byte) As DataRow
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

            Return NewEdeDataWorker.NewInstance.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_RVG_LACT ", _
                                                           New SqlParameter("@Pays", bovin.CodePays), _
                                                           New SqlParameter("@Bovin", bovin.NumeroNational), _
                                                           New SqlParameter("@NuLact", numLactation))
        End Function

        Public Shared Function Load(bov As BaseBovin, numLactation As Byte) As LactationVosgienne
            ArgumentNullException.ThrowIfNull(bov, NameOf(bov))

            Return Load(bov.Numero, numLactation)
        End Function

        ''' <summary>
        ''' Returns Nothing when no row matches the animal and lactation number.
        ''' </summary>
        Public Shared Function Load(bovin As IdentifiantBovin, numLactation As Byte) As LactationVosgienne
            ArgumentNullException.ThrowIfNull(bovin, NameOf(bovin))

            Dim dRow As DataRow
            dRow = ReadData(bovin, numLactation)

            If dRow IsNot Nothing Then
                Return New LactationVosgienne(dRow, 1)
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class

End Namespace
