' Holds the number of cattle present on one herd and the herd's department, read as a single row
' keyed by the herd identifier. It can also give the movement-based inventory of the herd and the
' herd object itself, both on request. Load checks the identifier, calls ReadData and wraps a
' returned row through the private row constructor. FillEntityFromDataRow maps the columns and
' resets the lazy inventory state, while ReloadDataRow calls ReadData again with the stored
' identifier. The fast serializer writes the inventory flag and inventory together with the other
' fields, so a cached inventory stays with the object.
Imports GallaTor.Objets.Core
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports Lordaren.Core.Data
Imports Microsoft.Data.SqlClient

Namespace Belterex

    ''' <summary>
    ''' Count of cattle present on a herd, read from belterex.sp_get_V_MVT_ELEVEUR_BOVIN_ACTIF. The
    ''' detailed inventory is only queried on first access.
    ''' </summary>
    <Serializable()> Public Class EffectifBovinPresent
        Inherits DataEntity
        Implements ICopyable(Of EffectifBovinPresent)

#Region " Champs privés "
        ''' <summary>
        ''' Herd identifier; it is also the key used by ReloadDataRow and by the Cheptel and
        ''' inventory properties.
        ''' </summary>
        Private _NumeroCheptel As IdentifiantCheptel
        Private _NbBovins As Integer
        Private _Departement As String


        ''' <summary>
        ''' A separate flag rather than a Nothing test on _Inventaire, so a Nothing result from
        ''' LoadFromCheptel is cached as well and not queried again on every access.
        ''' </summary>
        Private _Loaded_Inventaire As Boolean
        Private _Inventaire As MvtCollection
#End Region

#Region " Constructeurs "
        ''' <summary>
        ''' Protected rather than private, so a derived class can still construct an instance; other
        ''' code goes through Load.
        ''' </summary>
        Protected Sub New()
            ' pas d'instanciation directe
        End Sub

        ''' <summary>
        ''' Constructeur à usage interne
        ''' </summary>
        Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

#Region " Method  de sérialisation binaire "
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Permet la sérialisation de l'objet dans un flux d'octets
        ''' </summary>
        Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As GallaTor.FastSerializer.SerializationWriter, ByVal context As Object)
            ' The writes below must stay in the same order, and use matching types, as the reads
            ' in InternalDeserializeOwnedData. A new field has to go at the same position in both
            ' methods.
            If writer Is Nothing Then Throw New ArgumentNullException("writer")
            MyBase.InternalSerializeOwnedData(writer, context)

            writer.WriteObject(_NumeroCheptel)
            ' WriteOptimized on an Integer and on a String pairs with ReadOptimizedInt32 and
            ' ReadOptimizedString on the reading side.
            writer.WriteOptimized(_NbBovins)
            writer.WriteOptimized(_Departement)

            writer.Write(_Loaded_Inventaire)
            writer.WriteObject(_Inventaire)
        End Sub

        ''' <summary>
        ''' Permet la désérialisation de l'objet depuis un flux d'octets
        ''' </summary>
        Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As GallaTor.FastSerializer.SerializationReader, ByVal context As Object)
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            MyBase.InternalDeserializeOwnedData(reader, context)

            With reader
                ' Reads mirror the writes one for one: identifier, count, department, inventory
                ' flag, inventory.
                _NumeroCheptel = CType(.ReadObject(), IdentifiantCheptel)
                _NbBovins = .ReadOptimizedInt32()
                _Departement = .ReadOptimizedString()

                _Loaded_Inventaire = .ReadBoolean()
                _Inventaire = CType(.ReadObject(), MvtCollection)
            End With
        End Sub
#End Region

        ''' <summary>
        ''' Get identical copy of current object
        ''' </summary>
        Public Function Copy() As EffectifBovinPresent Implements ICopyable(Of EffectifBovinPresent).Copy
            ' The copy comes from the base CopyCore and is cast back to this type.
            Return CType(MyBase.CopyCore, EffectifBovinPresent)
        End Function
#End Region

#Region " DataEntity Implementation "
        Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
            Get
                ' An entity without an identifier gives an empty identity instead of throwing.
                If _NumeroCheptel IsNot Nothing Then
                    Return _NumeroCheptel.ToString
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier() As String
            Get
                Return "Effectif bovins présent"
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
            If dRow Is Nothing Then Throw New ArgumentNullException("dRow")

            ' Both key columns go through ToString, so the identifier is rebuilt from the row
            ' rather than taken from the argument given to Load.
            _NumeroCheptel = New IdentifiantCheptel(dRow.Item("CpCheptel").ToString(), dRow.Item("Cheptel").ToString())
            ' The raw item is cast directly, so a DBNull NbBovin raises InvalidCastException.
            _NbBovins = CType(dRow.Item("NbBovin"), Int32)
            _Departement = dRow.Item("Departement").ToString()

            ' Reset on every fill, so a reload drops any inventory cached from earlier data.
            _Loaded_Inventaire = False
            _Inventaire = Nothing
        End Sub

        Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
            Get
                ' ReadData returns Nothing when the identifier is Nothing, so a reload of such an
                ' entity gets no row.
                Return EffectifBovinPresent.ReadData(_NumeroCheptel)
            End Get
        End Property
#End Region

#Region " Propriétés "
        ''' <summary>
        ''' Numéro de cheptel
        ''' </summary>
        Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
            Get
                Return _NumeroCheptel
            End Get
        End Property

        ''' <summary>
        ''' Nombre de bovins présents sur le cheptel
        ''' </summary>
        Public ReadOnly Property NombreBovins() As Integer
            Get
                Return _NbBovins
            End Get
        End Property

        ''' <summary>
        ''' Département du cheptel
        ''' </summary>
        Public ReadOnly Property Departement() As String
            Get
                Return _Departement
            End Get
        End Property

        ''' <summary>
        ''' Charge le cheptel de l'effectif
        ''' </summary>
        Public ReadOnly Property Cheptel() As Cheptel
            Get
                ' Nothing is cached here: each read of the property calls Cheptel.Load again.
                If _NumeroCheptel IsNot Nothing Then
                    Return Cheptel.Load(_NumeroCheptel)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Get la liste des bovins présent dans l'exploitation
        ''' </summary>
        Public ReadOnly Property InventaireBovinsPresents() As MvtCollection
            Get
                If Not Me._Loaded_Inventaire Then
                    ' The inventory is loaded for the date of the first access, and later reads
                    ' return that snapshot until a refill resets the flag. The flag is set only
                    ' after the call, so if LoadFromCheptel throws, the next access tries again.
                    Me._Inventaire = MvtCollection.LoadFromCheptel(Me._NumeroCheptel, GallaTor.TimeDateHelpers.DateOnlyHelper.Now)
                    Me._Loaded_Inventaire = True
                End If
                Return Me._Inventaire
            End Get
        End Property

#End Region

#Region " Méthodes d'initialisation "
        ''' <summary>
        ''' Méthode d'accès aux données
        ''' </summary>
        Private Shared Function ReadData(ByVal numeroCheptel As IdentifiantCheptel) As DataRow
            ' Returns Nothing instead of throwing, which lets ReloadDataRow cope with an entity
            ' that has no identifier; the public Load throws on Nothing before it gets here.
            If numeroCheptel Is Nothing Then Return Nothing

            Dim myDataWorker As NewLordarenDataWorker = Data.NewEdeDataWorker.NewInstance
            ' The worker is cast to SqlServerWorker to reach GetDataRow; a worker of any other
            ' type fails the cast with InvalidCastException.
            Return CType(myDataWorker, SqlServerWorker).GetDataRow(CommandType.StoredProcedure, _
                "belterex.sp_get_V_MVT_ELEVEUR_BOVIN_ACTIF", _
                    New SqlParameter("@CpCheptel", numeroCheptel.CodePays), _
                    New SqlParameter("@Cheptel", numeroCheptel.Numero))
        End Function

        ''' <summary>
        ''' Méthode de chargement de l'effectif bovin
        ''' </summary>
        Public Shared Function Load(ByVal chept As Cheptel) As EffectifBovinPresent
            If chept Is Nothing Then Throw New ArgumentNullException("chept")
            ' Only NumeroCheptel is passed on, so a herd whose number is Nothing raises
            ' ArgumentNullException from the identifier overload.
            Return EffectifBovinPresent.Load(chept.NumeroCheptel)
        End Function

        ''' <summary>
        ''' Méthode de chargement de l'effectif bovin
        ''' </summary>
        Public Shared Function Load(ByVal numeroCheptel As IdentifiantCheptel) As EffectifBovinPresent
            If numeroCheptel Is Nothing Then Throw New ArgumentNullException("numeroCheptel")

            ' lecture de la source de données
            Dim dRow As DataRow = EffectifBovinPresent.ReadData(numeroCheptel)

            ' traitement si donnée trouvée en source
            If dRow IsNot Nothing Then
                ' Row position 1, since the procedure is read as a single row; no row found gives
                ' Nothing.
                Return New EffectifBovinPresent(dRow, 1)
            Else
                Return Nothing
            End If
        End Function
#End Region
    End Class

    ''' <summary>
    ''' Sealed collection with private constructors; from outside, NewInstance is the only way to
    ''' create one.
    ''' </summary>
    <Serializable()> Public NotInheritable Class EffectifBovinPresentCollection
        Inherits BaseDataEntityCollection(Of EffectifBovinPresent)

        Private Sub New()
            ' pas d'instanciation directe
        End Sub

#Region " Method  de sérialisation binaire "
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

        ''' <summary>
        ''' Méthode de création d'une collection vierge
        ''' </summary>
        Public Shared Function NewInstance() As EffectifBovinPresentCollection
            Return New EffectifBovinPresentCollection
        End Function

        ''' <summary>
        ''' Méthode de création d'une collection alimentée
        ''' </summary>
        Public Shared Function NewInstance(ByVal queryResult As IEnumerable(Of EffectifBovinPresent)) As EffectifBovinPresentCollection
            ' InitializeCollection copies the query results into a newly created empty collection.
            Dim obj As EffectifBovinPresentCollection = NewInstance()
            obj.InitializeCollection(queryResult)
            Return obj
        End Function
    End Class
End Namespace
