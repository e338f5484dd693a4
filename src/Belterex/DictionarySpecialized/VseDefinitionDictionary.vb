Imports GallaTor.Extensions
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex.DictionarySpecialized
''' <summary>
''' Layout of one VSE message: its zones keyed by zone name ("E5", "E6", "F1", ...), each with its
''' 1-based inclusive bounds in the 256-character record, its format and its prerequisites. The
''' layout depends on the VSE code and on the BDNI specification (CdcBdni) in force.
''' </summary>
Public NotInheritable Class VseDefinitionDictionary
    Inherits Dictionary(Of String, VseDefinition)

#Region "Ctor"

    ''' <summary>
    ''' Building an instance reads the layout from the database at once (Vse builds one for each
    ''' message). A code with no layout throws InvalidOperationException, since the message could
    ''' only come out blank.
    ''' </summary>
    Public Sub New(ByVal codeVse As String, ByVal cdc As CdcBdni)
        MyBase.New()
        LoadFromDatabase(codeVse, cdc)
    End Sub

#End Region 'Ctor

#Region "Chargement"

    Private Sub LoadFromDatabase(ByVal codeVse As String, ByVal cdc As CdcBdni)
        Dim dt As DataTable = NewEdeDataWorker.NewInstance().GetDataTable(Nothing,
                                                                          CommandType.StoredProcedure,
                                                                          "belterex.sp_getcol_VSE_DEFINITION",
                                                                          New SqlParameter("@CodeVse", codeVse),
                                                                          New SqlParameter("@CdcBdni", CInt(cdc)))
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Throw New InvalidOperationException("Aucune définition de VSE pour le code {0} (cahier des charges {1}).".ToFormatInvariant(codeVse, cdc))
        End If

        For Each dRow As DataRow In dt.Rows
            ' Keyed by NomZone. Dictionary.Add throws on a duplicate, so a zone defined twice for
            ' the same code stops the load.
            Dim nomZone As String = dRow("NomZone").ToString.Trim
            MyBase.Add(nomZone, New VseDefinition(nomZone,
                                                  CInt(dRow("Debut")),
                                                  CInt(dRow("Fin")),
                                                  dRow("Libelle").ToString,
                                                  dRow("Format").ToString.Trim,
                                                  Prerequis(dRow, "PrerequisCre"),
                                                  Prerequis(dRow, "PrerequisInv"),
                                                  Prerequis(dRow, "PrerequisMod"),
                                                  Prerequis(dRow, "PrerequisDem"),
                                                  Prerequis(dRow, "PrerequisInf"),
                                                  Prerequis(dRow, "PrerequisEcq"),
                                                  Prerequis(dRow, "PrerequisEdi"),
                                                  Prerequis(dRow, "PrerequisErr")))
        Next
    End Sub

    ''' <summary>
    ''' A NULL prerequisite is NonDefini; otherwise the column's number is the PrerequisVse value.
    ''' </summary>
    Private Shared Function Prerequis(ByVal dRow As DataRow, ByVal colonne As String) As PrerequisVse
        If dRow.IsNull(colonne) Then Return PrerequisVse.NonDefini
        Return CType(CInt(dRow(colonne)), PrerequisVse)
    End Function

#End Region 'Chargement

End Class
End Namespace
