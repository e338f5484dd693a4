Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.Legacy.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.Extensions
Imports GallaTor.TimeDateHelpers
Imports Lordaren.Core.Data
Imports Lordaren.Data
Imports Microsoft.Data.SqlClient
Imports Lordaren.Extensions

Namespace Belterex
    ''' <summary>
    ''' Représente une boucle de naissances de l'BELTEREX.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class BoucleNaissBovin
        Inherits BoucleBovin
        Implements ICopyable(Of BoucleNaissBovin)

        ''' <summary>
        ''' The constructor is private, so instances come only from Load and from deserialization.
        ''' The row position is passed through to the base class unchanged.
        ''' </summary>
        Private Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#Region " Dé/Sérialisation "
        ''' <summary>
        ''' Constructeur de sérialisation. Ce constructeur est appelé pendant la désérialisation, reconstitue l'objet à partir des données du stream.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation.</param>
        ''' <remarks>Méthode implémentée dans la classe Class amenée à être dé/sérialisée</remarks>
        Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Méthode utilisée pendant la sérialisation (de binary ou Soap) pour itérer la sérialisation.
        ''' </summary>
        ''' <param name="info">Objet <see cref="SerializationInfo" /> contenant les informations liées à l'objet lors de la sérialisation.</param>
        ''' <param name="context">Objet <see cref="StreamingContext" /> décrivant la source et la destination du stream de sérialisation</param>
        ''' <remarks>Méthode implémentée dans la classe de base afin de permettre une surcharge lors de l'héritage.</remarks>
        <System.Security.SecurityCritical()>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' Propagation à la classe de base
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

#Region " Copy "
        ''' <summary>
        ''' Méthode de sérialisation/désérialisation des champs appartenant à l'objet courant
        ''' </summary>
        ''' <param name="writer">Objet <see cref="SerializationWriter" /> définissant le stream de sérialisation et les méthodes servant à la sérialisation</param>
        ''' <param name="context">Objet spécifiant le contexte de sérialisation. Ce paramètre peut posséder n'importe qu'elle valeur.</param>
        ''' <remarks>Cette méthode doit être surchargée par toutes les classes sérialisables possédant des champs de données.
        ''' Notez que la première instruction est presque toujours un appel à la même méthode de la classe de base, afin de sérialiser/désérialiser
        ''' les champs propres aux membres des classes de base.</remarks>
        Protected Overrides Sub InternalSerializeOwnedData(writer As GallaTor.FastSerializer.SerializationWriter, context As Object)
            ' The class has no fields of its own, so after this guard only the base class data is
            ' written.
            If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

            MyBase.InternalSerializeOwnedData(writer, context)
        End Sub

        ''' <summary>
        ''' Copie de l'objet par sérialisation
        ''' </summary>
        Public Shadows Function Copy() As BoucleNaissBovin Implements ICopyable(Of BoucleNaissBovin).Copy
            ' CopyCore returns the base type, so the result is cast back to this class to satisfy
            ' ICopyable.
            Return CType(MyBase.CopyCore(), BoucleNaissBovin)
        End Function
#End Region

#Region " Propriétés "
        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                ' With no animal attached, the identity is an empty string rather than Nothing.
                If Bovin Is Nothing Then Return String.Empty
                Return Bovin.ToString()
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Boucle naissance bovines"
            End Get
        End Property
#End Region

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException(NameOf(dRow))

            ' Only rows whose TypeBou reads as "4" are birth tags. Any other row is rejected
            ' before the base class reads it, so a different tag kind can never be loaded as this
            ' type. The test is on the string form, so a DB null reads as "" and is also rejected.
            If (dRow("TypeBou").ToString() <> "4") Then
                Throw New ObjectDataLoadException(("L'objet '{0}' ne peut être initialisé car l'enregistrement n'est pas <TypeBou = 4>.").ToFormatInvariant(Me.GetType.ToString()))
            End If
            MyBase.FillEntityFromDataRow(dRow, rowPosition)
        End Sub

        ''' <summary>
        ''' This overload only unwraps the animal's identifier and delegates to the lookup by
        ''' identifier.
        ''' </summary>
        Public Shared Function Load(bov As BaseBovin) As BoucleNaissBovin
            If bov Is Nothing Then Throw New ArgumentNullException(NameOf(bov))
            Return Load(bov.Numero)
        End Function

        Public Shared Function Load(bovin As IdentifiantBovin) As BoucleNaissBovin
            If bovin Is Nothing Then Throw New ArgumentNullException(NameOf(bovin))
            ' The tag is looked up by the animal's country code and national number.
            Dim dRow As DataRow = CType(NewEdeDataWorker.NewInstance(), SqlServerWorker).GetDataRow(CommandType.StoredProcedure, "belterex.sp_get_SKB_Naiss",
                                                                                            New SqlParameter("@CpBovin", bovin.CodePays),
                                                                                            New SqlParameter("@Bovin", bovin.NumeroNational))
            ' No matching row gives Nothing rather than an exception.
            If dRow Is Nothing Then Return Nothing
            ' Row position 1 is used because the lookup returns a single row.
            Return New BoucleNaissBovin(dRow, 1)
        End Function

    End Class
End Namespace
