Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.Core.SqlServer

''' <summary>
''' Collection counterpart of NewBelterexUpdatableDataEntity. Items are limited to that type and
''' are saved through the same NewEdeDataWorker.NewInstance.
''' </summary>
<Serializable()>
<DebuggerStepThrough()>
Public MustInherit Class NewBaseBelterexUpdatableDataEntityCollection(Of T As NewBelterexUpdatableDataEntity)
    Inherits BaseUpdatableDataEntityCollection(Of T)

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#Region "Gestion de la connexion � la base de donn�es"
    Protected NotOverridable Overrides ReadOnly Property UpdateDataWorker As DBWorker
        Get
            Return Lordaren.Data.NewEdeDataWorker.NewInstance
        End Get
    End Property
#End Region

End Class
