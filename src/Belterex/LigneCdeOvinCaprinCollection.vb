' Collection type for sheep/goat order lines whose only database call is a count.
' GetCountProduitPeriode asks a stored procedure for the number of order lines of one product
' within a date range and department, and returns that figure as an Integer. The NewInstance
' factories give typed empty or prefilled collections without a query.
Imports GallaTor
Imports GallaTor.Data
Imports Lordaren.Data
Imports Lordaren.Core.Data
Imports System.Runtime.Serialization
Imports System.Security
Imports Microsoft.Data.SqlClient
Imports GallaTor.Objets.Core

Namespace Belterex

    <Serializable()>
    Public NotInheritable Class LigneCdeOvinCaprinCollection
        Inherits BaseDataEntityCollection(Of LigneCdeOvinCaprin)

        ''' <summary>
        ''' Private, so instances come from NewInstance.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        Private Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        <SecurityCritical()> _
        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#Region "Methodes Fabriques"
        ''' <summary>
        ''' Shadows the base factory to return this concrete type.
        ''' </summary>
        Public Shared Shadows Function NewInstance() As LigneCdeOvinCaprinCollection
            Return New LigneCdeOvinCaprinCollection
        End Function

        ''' <summary>
        ''' Wraps an existing sequence of order lines, for example a filtered subset, without a
        ''' database call.
        ''' </summary>
        Public Shared Shadows Function NewInstance(queryResult As IEnumerable(Of LigneCdeOvinCaprin)) As LigneCdeOvinCaprinCollection
            Dim col As LigneCdeOvinCaprinCollection = NewInstance()
            col.InitializeCollection(queryResult)
            Return col
        End Function
#End Region

#Region "Methodes de retour"

        Public Shared Function GetCountProduitPeriode(libProduit As String, _
                                                          dtDebutRech As DateOnly, _
                                                          dtFinRech As DateOnly, _
                                                          dept As GallaTor.Objets.References.Departement) As Integer

            Dim res As Object
            Dim DbMgr As NewLordarenDataWorker = NewEdeDataWorker.NewInstance
            ' ExecuteScalar returns the first column of the first row the procedure produces.
            res = DbMgr.ExecuteScalar(CommandType.StoredProcedure, "belterex.sp_getcount_COMOC_ProduitPeriode", _
                                      New SqlParameter("@LibPdt", libProduit), _
                                      New SqlParameter("@DtDeb", dtDebutRech), _
                                      New SqlParameter("@DtFin", dtFinRech), _
                                      New SqlParameter("@Departement", dept))
            ' A Nothing result is reported as a count of 0; any other value is converted with
            ' CInt.
            If res IsNot Nothing Then
                Return CInt(res)
            Else
                Return 0
            End If
        End Function

#End Region


    End Class
End Namespace
