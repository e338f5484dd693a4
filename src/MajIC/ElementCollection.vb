Namespace MajIC

    ''' <summary>
    ''' Collection of all elements. The constructor is private, so instances come from NewInstance
    ''' or Load.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class ElementCollection
        Inherits NewBaseBelterexUpdatableDataEntityCollection(Of Element)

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
        Public Shared Shadows Function NewInstance() As ElementCollection

            Return New ElementCollection

        End Function

        ''' <summary>
        ''' Créé une nouvelle instance de la collection et peuple sa liste interne avec les éléments de l'énumération spécifiée.
        ''' </summary>
        ''' <param name="queryResult">The query result to add to the collection.</param>
        ''' <returns>A new instance of the strongly-typed collection.</returns>
        Public Shadows Shared Function NewInstance(ByVal queryResult As IEnumerable(Of Element)) As ElementCollection

            Dim newObj As ElementCollection = NewInstance()
            newObj.InitializeCollection(queryResult)
            Return newObj

        End Function

#End Region

#Region " Méthodes de chargement "

        Public Overloads Shared Function Load() As ElementCollection

            ' Without a handler, no progress events reach the caller during the load.
            Return InternalLoad(Nothing)

        End Function

        Public Overloads Shared Function Load(ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ElementCollection

            Return InternalLoad(handler)

        End Function

        ''' <summary>
        ''' Remplit la liste avec les enregistrements trouvés par la requête
        ''' </summary>
        ''' <param name="handler"></param>
        Private Overloads Shared Function InternalLoad(ByVal handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)) As ElementCollection

            'Begin DacFileGen Generated Code 
            Dim oDB As Lordaren.Core.Data.NewLordarenDataWorker
            oDB = Lordaren.Data.NewEdeDataWorker.NewInstance

            Dim oCol As ElementCollection = NewInstance()
            ' The handler is attached only while the query runs and is detached once the table is
            ' filled.
            ConnectDataProcessingEvents(oCol, oDB, handler)

            ' The stored procedure takes no parameters, so every element is loaded.
            Dim dTable As DataTable = oDB.GetDataTable( _
                handler, CommandType.StoredProcedure, "progs.sp_getcol_MAJIC_ELEMENTS")

            ' A missing DataTable makes Load return Nothing instead of an empty collection.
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
