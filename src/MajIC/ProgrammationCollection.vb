Imports Microsoft.Data.SqlClient

Namespace MajIC

    ''' <summary>
    ''' Collection of programme lines, loaded either for one element or for one programme code. The
    ''' constructor is private, so instances come from NewInstance or Load.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class ProgrammationCollection
        Inherits NewBaseBelterexUpdatableDataEntityCollection(Of Programmation)

#Region " Constructeurs "

        ''' <summary>
        ''' Constructeur par défaut privé .
        ''' </summary>
        ''' <remarks>Rendre ce constructeur public pour instancier un objet à la main.</remarks>
        Private Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Constructeur de désérialisation "

        '''' <summary>
        '''' Constructeur utilisé pour la désérialisation d'une instance de l'objet.
        '''' </summary>
        '''' <param name="info">Information de sérialisation.</param>
        '''' <param name="context">Contexte de sérialisation.</param>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Sérialisation "

        '''  <summary>
        '''  Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo"/> with the data needed to serialize the target object.
        '''  </summary>
        ''' <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> to populate with data.</param>
        ''' <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"/>) for this serialization.</param>
        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Pas de données supplémentaire à sérialiser
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region " Conteneur Sécurisé "

        ''' <summary>
        ''' Créé une nouvelle instance de la collection
        ''' </summary>
        Public Shared Shadows Function NewInstance() As ProgrammationCollection

            Return New ProgrammationCollection

        End Function

        ''' <summary>
        ''' Créé une nouvelle instance de la collection et peuple sa liste interne avec les éléments de l'énumération spécifiée.
        ''' </summary>
        ''' <param name="queryResult">The query result to add to the collection.</param>
        ''' <returns>A new instance of the strongly-typed collection.</returns>
        Public Shadows Shared Function NewInstance(ByVal queryResult As IEnumerable(Of Programmation)) As ProgrammationCollection

            Dim newObj As ProgrammationCollection = NewInstance()
            newObj.InitializeCollection(queryResult)
            Return newObj

        End Function

#End Region

#Region " Méthodes de chargement "

        Public Overloads Shared Function Load(ByVal elem As Element) As ProgrammationCollection

            Return InternalLoad(elem, Nothing)

        End Function

        Public Overloads Shared Function Load(ByVal elem As Element, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProgrammationCollection

            Return InternalLoad(elem, handler)

        End Function

        Public Overloads Shared Function Load(ByVal refProg As RefProgramme, ByVal bWithNX As Boolean) As ProgrammationCollection

            ' Nothing is rejected here, while the string overloads pass sIdProg on without any
            ' check.
            If refProg Is Nothing Then Throw New ArgumentNullException("refProg")
            ' Only the programme's IdProgramme is used for the query.
            Return InternalLoad(refProg.IdProgramme, bWithNX, Nothing)

        End Function

        Public Overloads Shared Function Load(ByVal refProg As RefProgramme, ByVal bWithNX As Boolean, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProgrammationCollection

            If refProg Is Nothing Then Throw New ArgumentNullException("refProg")
            Return InternalLoad(refProg.IdProgramme, bWithNX, handler)

        End Function

        Public Overloads Shared Function Load(ByVal sIdProg As String, ByVal bWithNX As Boolean) As ProgrammationCollection

            Return InternalLoad(sIdProg, bWithNX, Nothing)

        End Function

        Public Overloads Shared Function Load(ByVal sIdProg As String, ByVal bWithNX As Boolean, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProgrammationCollection

            Return InternalLoad(sIdProg, bWithNX, handler)

        End Function

        ''' <summary>
        ''' Remplit la liste avec les enregistrements trouvés par la requête
        ''' </summary>
        ''' <param name="handler"></param>
        Private Overloads Shared Function InternalLoad(ByVal elem As Element, ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProgrammationCollection

            ' A missing element is rejected before any database access.
            If elem Is Nothing Then Throw New ArgumentNullException("elem")

            'Begin DacFileGen Generated Code 
            Dim oDB As Lordaren.Core.Data.NewLordarenDataWorker
            oDB = Lordaren.Data.NewEdeDataWorker.NewInstance

            Dim oCol As ProgrammationCollection = NewInstance()
            ConnectDataProcessingEvents(oCol, oDB, handler)

            Dim dTable As DataTable = oDB.GetDataTable( _
                handler, CommandType.StoredProcedure, "progs.sp_getcol_MAJIC_PROG_Element", _
                New SqlParameter("@CdElement", elem.IdElement))

            ' No DataTable means Load returns Nothing, not an empty collection.
            If dTable Is Nothing Then
                oCol = Nothing
            Else
                oCol.Fill(True, dTable)
            End If

            DisconnectDataProcessingEvents(oCol, oDB, handler)

            Return oCol
            'End DacFileGen Generated Code 

        End Function

        ''' <summary>
        ''' Remplit la liste avec les enregistrements trouvés par la requête
        ''' </summary>
        ''' <param name="handler"></param>
        Private Overloads Shared Function InternalLoad(ByVal sIdProg As String, ByVal bWithNX As Boolean, _
                                                            ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ProgrammationCollection

            'Begin DacFileGen Generated Code 
            Dim oDB As Lordaren.Core.Data.NewLordarenDataWorker
            oDB = Lordaren.Data.NewEdeDataWorker.NewInstance

            Dim oCol As ProgrammationCollection = NewInstance()
            ' The handler is attached only while this query runs.
            ConnectDataProcessingEvents(oCol, oDB, handler)

            ' bWithNX is passed unchanged as @WithNX, and the stored procedure decides its effect.
            Dim dTable As DataTable = oDB.GetDataTable( _
                handler, CommandType.StoredProcedure, "progs.sp_getcol_MAJIC_PROG_Programme", _
                New SqlParameter("@CdProg", sIdProg), _
                New SqlParameter("@WithNX", bWithNX))

            ' As with the element query, a missing DataTable gives Nothing rather than an empty
            ' collection.
            If dTable Is Nothing Then
                oCol = Nothing
            Else
                oCol.Fill(True, dTable)
            End If

            DisconnectDataProcessingEvents(oCol, oDB, handler)

            Return oCol
            'End DacFileGen Generated Code 

        End Function

#End Region

    End Class

End Namespace
