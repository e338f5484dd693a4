Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex
  ''' <summary>
  ''' Paramètres divers (SIG) : one value of a SIG parameter list, such as the species of list
  ''' "COESPE".
  ''' </summary>
  <Serializable()>
  Public NotInheritable Class RefSigDivers
    Inherits DataEntity
    Implements ICopyable(Of RefSigDivers)

    Private _CodeParam As String
    Private _ValParam As String
    Private _LibParam As String

#Region " Constructeurs "

    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
      MyBase.New(dRow, rowPosition)
    End Sub 'New

    Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo, _
                    ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub 'New

#End Region 'Constructeurs

#Region " Serialization "

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
      ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

      ' The write order must match InternalDeserializeOwnedData: list code, value, label.
      MyBase.InternalSerializeOwnedData(writer, context)
      With writer
        .WriteOptimized(Me._CodeParam)
        .WriteOptimized(Me._ValParam)
        .WriteOptimized(Me._LibParam)
      End With
    End Sub 'InternalSerializeOwnedData

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
      ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

      MyBase.InternalDeserializeOwnedData(reader, context)
      With reader
        Me._CodeParam = .ReadOptimizedString
        Me._ValParam = .ReadOptimizedString
        Me._LibParam = .ReadOptimizedString
      End With
    End Sub 'InternalDeserializeOwnedData

#End Region 'Serialization

#Region " ICopyable(Of RefSigDivers) Members "

    Public Shadows Function Copy() As RefSigDivers Implements ICopyable(Of RefSigDivers).Copy
      Return DirectCast(MyBase.CopyCore, RefSigDivers)
    End Function 'Copy

#End Region 'ICopyable(Of RefSigDivers) Members

#Region " DataRow "

    ''' <summary>
    ''' Remplit l'instance à partir d'une DataRow
    ''' </summary>
    ''' <param name="dRow">DataRow valorisée avec les valeurs à récupérer</param>
    ''' <param name="rowPosition">Position de la ligne dans le DataSet
    ''' ou le DataTable initial (commence à 0)</param>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, _
                                                  ByVal rowPosition As Integer)
      ArgumentNullException.ThrowIfNull(dRow, "dRow")
      ' ToString turns a NULL column into an empty string, so none of the three is ever Nothing
      ' after a load.
      Me._CodeParam = dRow("CodeParam").ToString
      Me._ValParam = dRow("ValParam").ToString
      Me._LibParam = dRow("LibParam").ToString
    End Sub 'FillEntityFromDataRow

    ''' <summary>
    ''' Reloads by CodeParam and ValParam, so the label is refreshed from the database while the
    ''' key stays the same.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
      Get
        Return ReadData(Me._CodeParam, Me._ValParam)
      End Get
    End Property 'ReloadDataRow

#End Region 'DataRow

#Region " Propriétés  Get "

    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
      Get
        Return Me._CodeParam & "/" & Me._ValParam & " (" & Me._LibParam & ")"
      End Get
    End Property 'IdentiteEntiteMetier

    Public Overrides ReadOnly Property TypeEntiteMetier() As String
      Get
        Return "Paramètres divers (SIG)"
      End Get
    End Property 'TypeEntiteMetier

    ''' <summary>
    ''' Code of the list the value belongs to.
    ''' </summary>
    Public ReadOnly Property CodeParam() As String
      Get
        Return Me._CodeParam
      End Get
    End Property 'CodeParam

    Public ReadOnly Property ValParam() As String
      Get
        Return Me._ValParam
      End Get
    End Property 'ValParam

    Public ReadOnly Property LibParam() As String
      Get
        Return Me._LibParam
      End Get
    End Property 'LibParam

#End Region 'Propriétés

#Region " Data Access "

    ''' <summary>
    ''' Looks up one parameter value by its list code and value through
    ''' belterex.sp_get_REF_SIG_DIVERS.
    ''' </summary>
    Private Shared Function ReadData(ByVal codeParam As String, _
                                     ByVal valParam As String) As DataRow
      Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, _
                                              "belterex.sp_get_REF_SIG_DIVERS", _
                                              New SqlParameter("@CodeParam", codeParam), _
                                              New SqlParameter("@ValParam", valParam))
    End Function 'ReadData

#End Region 'Data Access

  End Class 'RefSigDivers
End Namespace
