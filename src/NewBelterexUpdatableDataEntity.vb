' Base for the program's updatable SQL Server entities, such as Table. Its constructors only
' forward to SqlServerUpdatableDataEntity, and it fixes UpdateDataWorker to the instance returned
' by NewEdeDataWorker.NewInstance, which derived entities cannot override.
Imports System.Runtime.Serialization
Imports GallaTor.Data
Imports GallaTor.Objets.Core.SqlServer
<Serializable>
Public MustInherit Class NewBelterexUpdatableDataEntity
    Inherits SqlServerUpdatableDataEntity

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(dRow As DataRow, rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub

    Protected Sub New(dRow As DataRow, rowPosition As Integer, bNoDatastateChangeToPersistant As Boolean)
        MyBase.New(dRow, rowPosition, bNoDatastateChangeToPersistant)
    End Sub

#Region "Persistable"
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Gestion de la connexion � la base de donn�es"
    Protected NotOverridable Overrides ReadOnly Property UpdateDataWorker As DBWorker
        Get
            Return Lordaren.Data.NewEdeDataWorker.NewInstance
        End Get
    End Property
#End Region

End Class
