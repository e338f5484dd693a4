Imports System.Runtime.Serialization
Imports Lordaren.Data
Imports GallaTor
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.FastSerializer
Imports GallaTor.Extensions
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.UI
Imports GallaTor.UI.Core
Imports Lordaren.Belterex.Objets.Core
Imports Lordaren.Elevage.Objets.MajIC

Namespace MajIC
''' <summary>
''' Programme MAJIC de référence.
''' Ces données sont globales pour tous les élevages.
''' </summary>
<Serializable> _
Public NotInheritable Class RefProgramme
    Inherits NewBelterexUpdatableDataEntity
    Implements ICopyable(Of RefProgramme)

#Region "Attributes"

    Private _IDProg As String
    Private _Description As String

    Private _Loaded_Progs As Boolean
    Private WithEvents _Progs As ProgrammationCollection

#End Region 'Attributes

#Region "Constructors"

    ''' <summary>
    ''' Nouvel objet vierge
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub 'New

    ''' <summary>
    ''' Objet peuplé depuis les données
    ''' </summary>
    ''' <param name="dRow">Enregistrement de données</param>
    ''' <param name="rowPosition">Position de l'enregistrement</param>
    ''' <remarks></remarks>
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
        MyBase.New(dRow, rowPosition)
    End Sub 'New

    ''' <summary>
    ''' Objet en cours de désérialisation
    ''' </summary>
    ''' <param name="info">Sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub 'New

    ''' <summary>
    ''' Spécifie les données de sérialisation de l'objet
    ''' </summary>
    ''' <param name="info">Sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

#End Region 'Constructors

#Region "BinarySerializable"

    ''' <summary>
    ''' Écrire les propriétés de la classe dans le flux binaire
    ''' </summary>
    ''' <param name="writer">Writer de sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter,
                                                       ByVal context As Object)
        ArgumentNullException.ThrowIfNull(writer, NameOf(writer))

        MyBase.InternalSerializeOwnedData(writer, context)

        ' Fields are written in this order and read back in the same order in
        ' InternalDeserializeOwnedData, after the base data in both. Adding, removing or
        ' reordering one here needs the same change there.
        writer.WriteOptimized(Me._IDProg)
        writer.WriteOptimized(Me._Description)

        ' The lazy-load flag travels with the programmations, so a deserialized object that had
        ' already loaded them does not query the database again. A Nothing _Progs is written as
        ' such.
        writer.Write(Me._Loaded_Progs)
        writer.WriteObject(Me._Progs)
    End Sub 'InternalSerializeOwnedData

    ''' <summary>
    ''' Lire les propriétés de la classe depuis le flux binaire
    ''' </summary>
    ''' <param name="reader">Reader de sérialisation</param>
    ''' <param name="context">Contexte de sérialisation</param>
    ''' <remarks></remarks>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader,
                                                         ByVal context As Object)
        ArgumentNullException.ThrowIfNull(reader, NameOf(reader))

        MyBase.InternalDeserializeOwnedData(reader, context)

        With reader
            Me._IDProg = .ReadOptimizedString
            Me._Description = .ReadOptimizedString

            Me._Loaded_Progs = .ReadBoolean
            Me._Progs = DirectCast(.ReadObject, ProgrammationCollection)
        End With
    End Sub 'InternalDeserializeOwnedData

#End Region 'BinarySerializable

#Region "ICopyable"

    ''' <summary>
    ''' Faire une copie de l'objet
    ''' </summary>
    ''' <returns>Une copie de l'objet</returns>
    ''' <remarks></remarks>
    Public Overloads Function Copy() As RefProgramme Implements ICopyable(Of RefProgramme).Copy
        Return DirectCast(MyBase.CopyCore(), RefProgramme)
    End Function 'Copy

#End Region 'ICopyable

#Region "BaseUpdatableEntity"

    ''' <summary>
    ''' Relit les données de l'entité
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
        Get
            ' The row is reread by the current IdProgramme, so changing IdProgramme before a
            ' reload reads another programme's row.
            Return ReadData(Me.IdProgramme)
        End Get
    End Property 'ReloadDataRow

    ''' <summary>
    ''' Remplir l'objet avec les données.
    ''' </summary>
    ''' <param name="dRow">Enregistrement de données</param>
    ''' <param name="rowPosition">Position de l'enregistrement</param>
    ''' <remarks></remarks>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow,
                                                  ByVal rowPosition As Integer)
        ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))

        ' IdProg is read without a null check, so the column is expected in every row. A null
        ' Description becomes an empty string, which OnValidating then rejects.
        Me._IDProg = dRow("IdProg").ToString()
        Me._Description = If(dRow.IsNull("Description"), String.Empty, dRow("Description").ToString())

        ' Refilling from a row drops any programmations already loaded, and the next access to
        ' Programmations reads them again from the database.
        Me._Loaded_Progs = False
        Me._Progs = Nothing
    End Sub 'FillEntityFromDataRow

    ''' <summary>
    ''' Valider l'objet avant une sauvegarde
    ''' </summary>
    ''' <param name="e">TRUE si la sauvegarde peut continuer, FALSE sinon</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnValidating(ByVal e As ValidatingEventArgs)
        MyBase.OnValidating(e)
        ArgumentNullException.ThrowIfNull(e, NameOf(e))

        ' A null or empty description blocks the save: the user is warned and e.Validated is set
        ' to False. Validated is never set back to True here, so a False from the base call is
        ' kept.
        If String.IsNullOrEmpty(Me._Description) Then
            UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete,
                                       "La description du programme est obligatoire !")
            e.Validated = False
        End If
    End Sub 'OnValidating

    ''' <summary>
    ''' Suppression d'un programme
    ''' </summary>
    ''' <returns>
    ''' TRUE si la suppression a réussi.
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function Delete() As Boolean
        '### Élimination des sous-objets globaux (elim en cascade)

        'Élimination des programmations
        Programmations.DeleteAll()

        'Élimination de l'objet en cours
        Return MyBase.Delete() 'Par défaut
    End Function 'Delete

#End Region 'BaseUpdatableEntity

#Region "IBaseDataEntity"

    ''' <summary>
    ''' Récupère l'identité métier de l'entité.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
        Get
            Return Me._IDProg
        End Get
    End Property 'IdentiteEntiteMetier

    ''' <summary>
    ''' Retourne la nature de l'entité métier.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property TypeEntiteMetier() As String
        Get
            Return "Programme MAJIC"
        End Get
    End Property 'TypeEntiteMetier

#End Region 'IBaseDataEntity

#Region "Properties"

    ''' <summary>
    ''' Identifiant unique
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IdProgramme() As String
        Get
            Return Me._IDProg
        End Get
        Set(value As String)
            ' Events fire only on an actual change. Object.Equals treats two Nothing values as
            ' equal and Nothing against a value as different.
            If Not Object.Equals(Me._IDProg, value) Then
                Me.OnPropertyChanging("IdProgramme")
                Me._IDProg = value
                Me.OnPropertyChanged("IdProgramme")
            End If
        End Set
    End Property 'IdProgramme

    ''' <summary>
    ''' Description du programme
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(value As String)
            If Not Object.Equals(Me._Description, value) Then
                Me.OnPropertyChanging("Description")
                Me._Description = value
                Me.OnPropertyChanged("Description")
            End If
        End Set
    End Property 'Description

#End Region 'Properties

#Region "Collections"

    ''' <summary>
    ''' Never returns Nothing. The first access loads the programmations from the database, and
    ''' later accesses reuse them until the object is refilled from a row.
    ''' </summary>
    Public ReadOnly Property Programmations() As ProgrammationCollection
        Get
            Me.LoadRelatedProgrammations()

            Return Me._Progs
        End Get 'Get
    End Property 'Programmations

    Private Sub LoadRelatedProgrammations()
        If Me._Loaded_Progs = False Then

            'Chargement depuis la base
            Me._Progs = ProgrammationCollection.Load(Me, False)
            ' A load that yields Nothing is replaced by an empty collection, so callers can use
            ' the result without a null check.
            If Me._Progs Is Nothing Then Me._Progs = ProgrammationCollection.NewInstance()

            ' The flag is set only after the load returns, so an exception during loading leaves
            ' it False and the next access tries again.
            Me._Loaded_Progs = True
        End If
    End Sub

    ''' <summary>
    ''' Every list change is raised again as a change of Programmations on the parent, so bindings
    ''' on the RefProgramme refresh. While GetElementIsProcessingMajSync is True for the event, the
    ''' KeepDatastate variant is raised instead.
    ''' </summary>
    Private Sub _Progs_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles _Progs.ListChanged
        'Signale les changements au niveau de l'objet principal (nécessaire pour binding)
        If UpdatableDataEntity.GetElementIsProcessingMajSync(e) Then
            Me.OnPropertyChangedWithKeepDatastate("Programmations")
        Else
            Me.OnPropertyChanged("Programmations")
        End If
    End Sub '_Progs_ListChanged

#End Region 'Collections

#Region "Méthodes métier"

    Private Shared Function ReadData(ByVal sIDProg As String) As DataRow
        Return NewEdeDataWorker.NewInstance().GetDataRow(System.Data.CommandType.StoredProcedure, "progs.sp_get_MAJIC_PROG_REF",
                                                         New Microsoft.Data.SqlClient.SqlParameter("@IdProg", sIDProg))
    End Function 'ReadData

    ''' <summary>
    ''' Charger un programme de type MAJIC.
    ''' </summary>
    ''' <param name="sIdProg">Identifiant du programme</param>
    ''' <returns>Un programme MAJIC</returns>
    ''' <remarks></remarks>
    Public Shared Function Load(ByVal sIdProg As String) As RefProgramme
        Dim dRow As System.Data.DataRow = ReadData(sIDProg:=sIdProg)

        ' A Nothing row is treated as an unknown programme, and Nothing is returned instead of an
        ' object.
        If dRow IsNot Nothing Then
            Return New RefProgramme(dRow:=dRow, rowPosition:=1)
        Else
            Return Nothing
        End If
    End Function 'Load

#End Region 'Méthodes métier

End Class 'RefProgramme
End Namespace
