' Loads the end-of-gestation records of a mother bovine through Belterex stored procedures. The
' data fields and their serialization belong to BaseFinGestation; this class adds only the
' procedures used to find a row. Load reads the record for one mother and end date, while
' LoadDerniere asks a separate procedure using a limit date that defaults to DateOnlyHelper.Now.
' ReloadDataRow rereads by the mother and date the instance already holds. Each loader returns
' Nothing when its procedure yields no row.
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

#Region " FinGestation "

    ''' <summary>
    ''' Créé le 16/05/2011.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class FinGestation
        Inherits BaseFinGestation
        Implements ICopyable(Of FinGestation)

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
        ''' Adds nothing to the serialized stream beyond the base data, since this class declares no
        ''' fields.
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(writer As SerializationWriter, context As Object)
            ArgumentNullException.ThrowIfNull(writer)

            MyBase.InternalSerializeOwnedData(writer, context)
        End Sub

#End Region

#Region " Fonctions génériques "

        Public Shadows Function Copy() As FinGestation Implements ICopyable(Of FinGestation).Copy
            Return CType(MyBase.CopyCore(), FinGestation)
        End Function

#End Region

#Region " Identifiant "

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Fin de gestation d'un bovin"
            End Get
        End Property

#End Region

#Region " Fonctions Privées "

        ''' <summary>
        ''' Delegates entirely to the base implementation.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ' Reloading uses sp_get_FG keyed on NumeroMere and DateFinGestation. An instance
                ' obtained through LoadDerniere is therefore later reread by its own date rather
                ' than through the DerniereFg procedure.
                Return FinGestation.ReadData(Me.NumeroMere, Me.DateFinGestation)
            End Get
        End Property

        ''' <summary>
        ''' Shared by Load and ReloadDataRow. The mother's country code and national number plus the
        ''' date form the procedure's three parameters.
        ''' </summary>
        Private Overloads Shared Function ReadData(mere As IdentifiantBovin, dtFinGestation As DateOnly) As DataRow
            ArgumentNullException.ThrowIfNull(mere)

            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()
            Return worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_FG",
                                     New SqlParameter("@CpMere", mere.CodePays),
                                     New SqlParameter("@NumMere", mere.NumeroNational),
                                     New SqlParameter("@DtFinGestation", dtFinGestation))
        End Function

#End Region

#Region " Load "

        Public Overloads Shared Function Load(mere As BaseBovin, dtFinGestation As DateOnly) As FinGestation

            ArgumentNullException.ThrowIfNull(mere)

            ' Only the mother's Numero is used; this overload adds nothing beyond the null check.
            Return FinGestation.Load(mere.Numero, dtFinGestation)
        End Function

        Public Overloads Shared Function Load(mere As IdentifiantBovin, dtFinGestation As DateOnly) As FinGestation
            ArgumentNullException.ThrowIfNull(mere)

            Dim dRow As DataRow = FinGestation.ReadData(mere, dtFinGestation)
            If dRow IsNot Nothing Then
                Return New FinGestation(dRow, 1)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The BaseBovin overloads forward Numero. Without a date, the chain continues through the
        ''' IdentifiantBovin overload, which supplies the default limit.
        ''' </summary>
        Public Overloads Shared Function LoadDerniere(mere As BaseBovin) As FinGestation
            ArgumentNullException.ThrowIfNull(mere)

            Return LoadDerniere(mere.Numero)
        End Function

        Public Overloads Shared Function LoadDerniere(mere As BaseBovin, dtLimite As DateOnly) As FinGestation
            ArgumentNullException.ThrowIfNull(mere)

            Return LoadDerniere(mere.Numero, dtLimite)

        End Function

        Public Overloads Shared Function LoadDerniere(mere As IdentifiantBovin) As FinGestation
            ArgumentNullException.ThrowIfNull(mere)

            ' The limit defaults to DateOnlyHelper.Now; which row counts as the last one is
            ' decided by sp_get_FG_DerniereFg.
            Return LoadDerniere(mere, DateOnlyHelper.Now)
        End Function

        Public Overloads Shared Function LoadDerniere(mere As IdentifiantBovin, dtLimite As DateOnly) As FinGestation
            ArgumentNullException.ThrowIfNull(mere)

            Dim worker As NewLordarenDataWorker = NewEdeDataWorker.NewInstance()

            '
            Dim dRow As DataRow = worker.GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_FG_DerniereFg",
                                                    New SqlParameter("@CpMere", mere.CodePays),
                                                    New SqlParameter("@NumMere", mere.NumeroNational),
                                                    New SqlParameter("@DtLimite", dtLimite))
            '
            If dRow IsNot Nothing Then
                ' A matched row is wrapped in a new instance at position 1; an absent row yields
                ' Nothing, not an exception.
                Return New FinGestation(dRow, 1)
            Else
                Return Nothing
            End If

        End Function
#End Region

    End Class

#End Region

End Namespace
