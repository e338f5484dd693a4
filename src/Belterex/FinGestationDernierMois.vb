' Reads a mother bovine's end-of-gestation record from belterex.sp_get_FG_DERNIER_MOIS, which
' takes only the mother's country code and national number. Field storage, mapping and
' serialization come from BaseFinGestation; this class supplies the procedure, a description and
' the typed copy. Load returns Nothing when the procedure gives no row. ReloadDataRow runs the
' same read for the instance's NumeroMere.
Imports GallaTor.Data
Imports GallaTor.Objets.Core.Exceptions
Imports GallaTor.FastSerializer
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports GallaTor.Objets.Core

Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports GallaTor.TimeDateHelpers

Namespace Belterex

#Region " FinGestationDernierMois "

    ''' <summary>
    ''' Créé le 02/09/2010.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class FinGestationDernierMois
        Inherits BaseFinGestation
        Implements ICopyable(Of FinGestationDernierMois)

#Region " Constructeur "

        ''' <summary>
        ''' Holds the row that belterex.sp_get_FG_DERNIER_MOIS returns for one mother. Only the
        ''' mother is a parameter, so there is no date key.
        ''' </summary>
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
        ''' No fields of its own, so only the base data is written.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer)

            MyBase.InternalSerializeOwnedData(writer, context)
        End Sub

#End Region

#Region " Fonctions génériques "

        ''' <summary>
        ''' Casts the result of CopyCore so callers receive a FinGestationDernierMois directly.
        ''' </summary>
        Public Shadows Function Copy() As FinGestationDernierMois Implements ICopyable(Of FinGestationDernierMois).Copy
            Return CType(MyBase.CopyCore(), FinGestationDernierMois)
        End Function

#End Region

#Region " Identifiant "

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Fin de gestation d'un bovin (Dernier mois)"
            End Get
        End Property

#End Region

#Region " Fonctions Privées "

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' The reread depends on NumeroMere alone. Reloading therefore returns whatever row
                ' the procedure yields for that mother at that time, which need not carry the
                ' instance's current DateFinGestation.
                Return FinGestationDernierMois.ReadData(Me.NumeroMere)
            End Get
        End Property

        ''' <summary>
        ''' Common read used by both Load and ReloadDataRow.
        ''' </summary>
        Private Overloads Shared Function ReadData(mere As IdentifiantBovin) As DataRow
            ArgumentNullException.ThrowIfNull(mere)
            '
            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Return worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_FG_DERNIER_MOIS",
                                     New SqlParameter("@CpMere", mere.CodePays),
                                     New SqlParameter("@NumMere", mere.NumeroNational))
        End Function

#End Region

#Region " Load "

        ''' <summary>
        ''' Reduces the BaseBovin to its Numero and defers to the IdentifiantBovin overload.
        ''' </summary>
        Public Overloads Shared Function Load(mere As BaseBovin) As FinGestationDernierMois
            ArgumentNullException.ThrowIfNull(mere)

            Return FinGestationDernierMois.Load(mere.Numero)
        End Function

        Public Overloads Shared Function Load(mere As IdentifiantBovin) As FinGestationDernierMois
            ArgumentNullException.ThrowIfNull(mere)

            Dim dRow As DataRow = FinGestationDernierMois.ReadData(mere)
            If dRow IsNot Nothing Then
                ' The single returned row is wrapped at position 1; with no row, the method falls
                ' through to Nothing.
                Return New FinGestationDernierMois(dRow, 1)
            End If
            Return Nothing
        End Function

#End Region

    End Class

#End Region

End Namespace
