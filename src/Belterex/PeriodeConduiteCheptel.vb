' Concrete conduite period of a cheptel whose data, row filling and serialization all live in
' BasePeriodeConduiteCheptel. This class adds only its type label, a refusal to reload and a
' Detenteur lookup built from the holder fields of the base.
Imports System.Runtime.Serialization
Imports Lordaren.Core
Imports Lordaren.Data.Belterex
Imports GallaTor
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core

Namespace Belterex
    ''' <summary>
    ''' Représente une période de conduite d'un cheptel
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class PeriodeConduiteCheptel
        Inherits BasePeriodeConduiteCheptel
        Implements ICopyable(Of PeriodeConduiteCheptel)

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
        ''' Writes nothing beyond the base data. This class has no InternalDeserializeOwnedData
        ''' override, so both directions belong to the base.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
            MyBase.InternalSerializeOwnedData(writer, context)
        End Sub

        Public Function Copy() As PeriodeConduiteCheptel Implements ICopyable(Of PeriodeConduiteCheptel).Copy
            Return CType(MyBase.CopyCore(), PeriodeConduiteCheptel)
        End Function

#End Region

#Region "Members"

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Période de conduite d'un cheptel"
            End Get
        End Property

        ''' <summary>
        ''' Only delegates to the base, which sets every field, including the ones Detenteur reads.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Reloading is refused through the base helper, so instances come only from rows
                ' and serialized data.
                MyBase.ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Renvoie le détenteur associé à la position
        ''' </summary>
        Public ReadOnly Property Detenteur As Detenteur
            Get
                ' PaysDetenteur and NumDetenteur come from the base. Nothing is cached here, so
                ' each read calls Detenteur.Load again.
                Return Detenteur.Load(PaysDetenteur, NumDetenteur)
            End Get
        End Property

#End Region

    End Class

End Namespace
