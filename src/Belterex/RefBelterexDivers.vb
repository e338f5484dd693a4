Imports GallaTor.Core
Imports GallaTor.Data.SqlServer
Imports GallaTor.FastSerializer.Core
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Microsoft.Data.SqlClient

Namespace Belterex
  ''' <summary>
  ''' R�f�rences diverses (BELTEREX).
  ''' </summary>
  <Serializable()>
  Public NotInheritable Class RefBelterexDivers
    Inherits BaseRefDivers
    Implements ICopyable(Of RefBelterexDivers)

#Region " Constructeurs "

    Public Sub New()
      MyBase.New()
    End Sub 'New

    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
      MyBase.New(dRow, rowPosition)
    End Sub 'New

    ''' <summary>
    ''' Builds a reference value directly from its code, value and label, with no database row.
    ''' </summary>
    Public Sub New(ByVal codeRef As String, _
                   ByVal valRef As String, _
                   ByVal libRef As String)
      MyBase.New(codeRef, valRef, libRef)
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

#End Region 'Serialization 

#Region " ICopyable(Of RefBelterexDivers) Members "

    Public Shadows Function Copy() As RefBelterexDivers Implements ICopyable(Of RefBelterexDivers).Copy
      Return DirectCast(MyBase.CopyCore, RefBelterexDivers)
    End Function 'Copy

#End Region 'ICopyable(Of RefBelterexDivers) Members

#Region " DataRow "

    ''' <summary>
    ''' Remplit l'instance � partir d'une DataRow
    ''' </summary>
    ''' <param name="dRow">DataRow valoris�e avec les valeurs � r�cup�rer</param>
    ''' <param name="rowPosition">Position de la ligne dans le DataSet
    ''' ou le DataTable initial (commence � 0)</param>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow, _
                                                  ByVal rowPosition As Integer)
      ArgumentNullException.ThrowIfNull(dRow, "dRow")
      Me.SetCodeRef(dRow("CodeRef").ToString)
      Me.SetValeurRef(dRow("ValRef").ToString)
      Me.SetLibelleRef(dRow("LibRef").ToString)
      ' A NULL Ordre is stored as 0, so 0 covers both an explicit zero and a missing order.
      If (Not dRow.IsNull("Ordre")) Then
        Me.SetOrdre(CInt(dRow("Ordre")))
      Else
        Me.SetOrdre(0)
      End If
    End Sub 'FillEntityFromDataRow

    ''' <summary>
    ''' Reloads by CodeRef and ValRef, so the label and order are refreshed from the database while
    ''' the key stays the same.
    ''' </summary>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
      Get
        Return ReadData(Me.CodeRef, Me.ValRef)
      End Get
    End Property 'ReloadDataRow

#End Region 'DataRow

#Region " Propri�t�s  Get "

    Public Overrides ReadOnly Property TypeEntiteMetier() As String
      Get
        Return "R�f�rences diverses (BELTEREX)"
      End Get
    End Property 'TypeEntiteMetier

#End Region 'Propri�t�s

#Region " Data Access "

    ''' <summary>
    ''' Looks up one reference entry by its code and value through
    ''' belterex.sp_get_REF_BELTEREX_DIVERS.
    ''' </summary>
    Private Shared Function ReadData(ByVal codeRef As String, _
                                     ByVal valRef As String) As DataRow
      Return Lordaren.Data.NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, _
                                              "belterex.sp_get_REF_BELTEREX_DIVERS", _
                                              New SqlParameter("@CodeRef", codeRef), _
                                              New SqlParameter("@ValRef", valRef))
    End Function 'ReadData

#End Region 'Data Access

  End Class 'RefBelterexDivers
End Namespace
