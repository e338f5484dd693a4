' Represents a persistent MAJIC element row with its panel type, position, title, start and end
' stored procedures and last-run statistics, plus two child collections, Tables and
' Programmations. Instances come from Load, which runs a stored procedure and fills the fields
' from the returned DataRow; the same procedure serves ReloadDataRow. The child collections load
' lazily on first property access, guarded by per-collection flags that FillEntityFromDataRow
' resets. Save and delete hooks from the base class push dirty or newly keyed children to the
' database around the parent's own write. Binary serialization writes and reads the fields in one
' fixed order, including the loaded flags and the collections themselves.
Imports System.Runtime.Serialization
Imports System.Security
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports Lordaren.Objets.Core
Imports GallaTor.Extensions
Imports GallaTor.FastSerializer
Imports GallaTor.Objets.Core
Imports GallaTor.UI.Core
Imports Lordaren.Data

Namespace MajIC
  <Serializable()> _
  Public NotInheritable Class Element
    Inherits NewBelterexUpdatableDataEntity

    Implements ICopyable(Of Element)

    ''' <summary>
    ''' Delegates to the base CopyCore and narrows the result to Element.
    ''' </summary>
    Public Shadows Function Copy() As Element Implements ICopyable(Of Element).Copy
      Return DirectCast(Me.CopyCore(), Element)
    End Function

#Region " Champs "
#Region " Champs persistants "
    Private _TypePanel As TypePanel
    Private _Titre As String
    Private _NumColonne As Byte
    Private _NumLigne As Byte
    Private _Description As String
    Private _SpGlobaleDebut As StoredProcs
    Private _DtMajOK As DateTime
    Private _NbEnr As Integer
    ''' <summary>
    ''' Execution time held as TimeSpan ticks, surfaced both raw through TicksExecution and
    ''' formatted through DureeExecution.
    ''' </summary>
    Private _TpsExec As Long
    Private _SpGlobaleFin As StoredProcs
    Private _ModeRechargement As ModeRechargement
#End Region 'Champs persistants
#Region " Champs pour les collections liées "
    ''' <summary>
    ''' True once Tables has been fetched; the save hooks test it to avoid loading children from the
    ''' database just to save them.
    ''' </summary>
    Private _Loaded_Tables As Boolean
    ''' <summary>
    ''' WithEvents lets _Tables_ListChanged follow whichever collection instance is currently
    ''' assigned, including one assigned during deserialization or lazy loading.
    ''' </summary>
    Private WithEvents _Tables As TableCollection
    Private _Loaded_Progs As Boolean
    Private WithEvents _Progs As ProgrammationCollection
#End Region 'Champs pour les collections liées
#End Region 'Champs

#Region " Constructeurs "
    ''' <summary>
    ''' Both stored procedure holders are created empty so the FullName properties can read Id
    ''' without a null check.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me._TypePanel = TypePanel.Fichier 'Valeur par défaut conservée
      Me._ModeRechargement = ModeRechargement.Transactionnel 'Valeur par défaut conservée
      Me._SpGlobaleDebut = New StoredProcs
      Me._SpGlobaleFin = New StoredProcs
    End Sub

    ''' <summary>
    ''' Used only by Load, which passes row position 1.
    ''' </summary>
    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
      MyBase.New(dRow, rowPosition)
    End Sub

#Region " Serialisation "
    ''' <summary>
    ''' Constructor used by the runtime to deserialize the object.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    <SecurityCritical()> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' Serialise the owned internal (non property) data.
    ''' </summary>
    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter, ByVal context As Object)
      ' Every field written here must be read back in exactly the same order and with a matching
      ' reader call in InternalDeserializeOwnedData.
      If writer Is Nothing Then Throw New ArgumentNullException("writer")
      MyBase.InternalSerializeOwnedData(writer, context)

      ' When serializing nested objects, the same rule applies as though this
      ' object were being serialized directly by the SerializationWriter: call
      ' WriteObject instead of SerializeChildren.

      ' No circular references should exist in the child objects.

      'We call data fields (as opposed to child objects) "Owned Data".

      writer.WriteOptimized(CInt(Me._TypePanel))
      ' Enumerations are written as Int32 and cast back to their enum type on reading.
      writer.WriteOptimized(Me._Titre)
      writer.Write(Me._NumColonne)
      writer.Write(Me._NumLigne)
      writer.WriteOptimized(Me._Description)
      writer.WriteObject(Me._SpGlobaleDebut)
      writer.WriteOptimized(Me._DtMajOK)
      writer.WriteOptimized(Me._NbEnr)
      writer.WriteOptimized(Me._TpsExec)
      writer.WriteObject(Me._SpGlobaleFin)
      writer.WriteOptimized(CInt(Me._ModeRechargement))
      'collections
      writer.Write(Me._Loaded_Tables)
      writer.WriteObject(Me._Tables)
      writer.Write(Me._Loaded_Progs)
      writer.WriteObject(Me._Progs)
    End Sub

    ''' <summary>
    ''' Deserialize the owned internal (non property) data.
    ''' </summary>
    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader, ByVal context As Object)
      If reader Is Nothing Then Throw New ArgumentNullException("reader")
      MyBase.InternalDeserializeOwnedData(reader, context)

      'The serialization order must match the deserialization order.

      'We call data fields (as opposed to child objects) "Owned Data".

      With reader
        ' Mirror of InternalSerializeOwnedData; inserting or reordering a field in only one of the
        ' two methods corrupts every value read after it.
        Me._TypePanel = CType(.ReadOptimizedInt32, TypePanel)
        Me._Titre = .ReadOptimizedString
        Me._NumColonne = .ReadByte
        Me._NumLigne = .ReadByte
        Me._Description = .ReadOptimizedString
        Me._SpGlobaleDebut = CType(.ReadObject(), StoredProcs)
        Me._DtMajOK = .ReadOptimizedDateTime
        Me._NbEnr = .ReadOptimizedInt32
        Me._TpsExec = .ReadOptimizedInt64
        Me._SpGlobaleFin = CType(.ReadObject(), StoredProcs)
        Me._ModeRechargement = CType(.ReadOptimizedInt32, ModeRechargement)
        'collections
        Me._Loaded_Tables = .ReadBoolean
        Me._Tables = CType(.ReadObject(), TableCollection)
        Me._Loaded_Progs = .ReadBoolean
        Me._Progs = CType(.ReadObject(), ProgrammationCollection)
      End With
    End Sub
#End Region 'Serialisation
#End Region 'Constructeurs

#Region " Méthodes de UpdateableObjects "
    Protected Overrides ReadOnly Property ReloadDataRow() As System.Data.DataRow
      Get
        ' Re-runs the same stored procedure as Load, keyed on the current primary key.
        Return Element.ReadData(Me.IdElement)
      End Get
    End Property

    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As System.Data.DataRow, ByVal rowPosition As Integer)
      If (dRow Is Nothing) Then Throw New ArgumentNullException("dRow")
      ' The key is set first, so IdElement is valid while the remaining columns are read.
      Me.SetObjectDatabasePrimaryKeyValue(CInt(dRow.Item("IdElement")))
      Me._TypePanel = CType(CInt(dRow.Item("TypePanel")), TypePanel)
      ' TitreLabel takes precedence over TitreElement; when both are null the title is empty,
      ' which OnValidating will reject.
      If (Not dRow.IsNull("TitreLabel")) Then
        Me._Titre = dRow.Item("TitreLabel").ToString
      ElseIf (Not dRow.IsNull("TitreElement")) Then
        Me._Titre = dRow.Item("TitreElement").ToString
      Else
        Me._Titre = String.Empty
      End If
      Me._NumColonne = CByte(dRow.Item("NumColonne"))
      Me._NumLigne = CByte(dRow.Item("NumLigne"))
      Me._Description = If(dRow.IsNull("Description"), String.Empty, dRow.Item("Description").ToString)
      ' A null DtMaj becomes Date.MinValue; a null NbEnr or TpsExec becomes 0, which
      ' DureeExecution displays as "N/A".
      Me._DtMajOK = If(dRow.IsNull("DtMaj"), Date.MinValue, CDate(dRow.Item("DtMaj")))
      Me._NbEnr = If(dRow.IsNull("NbEnr"), 0, CInt(dRow.Item("NbEnr")))
      Me._TpsExec = If(dRow.IsNull("TpsExec"), 0, CLng(dRow.Item("TpsExec")))
      ' A null mode falls back to the enum member whose value is 0.
      Me._ModeRechargement = CType(If(dRow.IsNull("ModeRechargement"), 0, CInt(dRow.Item("ModeRechargement"))), ModeRechargement)
      Dim bdProcGlobaleDebut As String = If(dRow.IsNull("BDProcDebut"), String.Empty, dRow.Item("BDProcDebut").ToString)
      Dim procGlobaleDebut As String = If(dRow.IsNull("ProcDebut"), String.Empty, dRow.Item("ProcDebut").ToString)
      ' A procedure needs both its database and its procedure name; if either is missing or empty,
      ' an empty StoredProcs is stored, so a database name with a null procedure name gives no
      ' procedure.
      If (String.IsNullOrEmpty(bdProcGlobaleDebut) Or String.IsNullOrEmpty(procGlobaleDebut)) Then
        Me._SpGlobaleDebut = New StoredProcs
      Else
        Me._SpGlobaleDebut = New StoredProcs(bdProcGlobaleDebut, procGlobaleDebut)
      End If
      Dim bdProcGlobaleFin As String = If(dRow.IsNull("BDProcFin"), String.Empty, dRow.Item("BDProcFin").ToString)
      Dim procGlobaleFin As String = If(dRow.IsNull("ProcFin"), String.Empty, dRow.Item("ProcFin").ToString)
      If (String.IsNullOrEmpty(bdProcGlobaleFin) Or String.IsNullOrEmpty(procGlobaleFin)) Then
        Me._SpGlobaleFin = New StoredProcs
      Else
        Me._SpGlobaleFin = New StoredProcs(bdProcGlobaleFin, procGlobaleFin)
      End If

      ' Clearing the flags after a reload makes Tables and Programmations fetch fresh children on
      ' their next access.
      Me._Loaded_Tables = False
      Me._Loaded_Progs = False
    End Sub

    ''' <summary>
    ''' Checks title, then column, then line, stopping at the first failure so only one warning is
    ''' shown; a column or line of 0 counts as not entered.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As ValidatingEventArgs)
      MyBase.OnValidating(e)
      If (e Is Nothing) Then Throw New ArgumentNullException("e")

      If (String.IsNullOrEmpty(Me._Titre)) Then
        UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le titre de l'élément est obligatoire !")
        e.Validated = False
        Return
      End If

      If (Me._NumColonne = 0) Then
        UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le numéro de colonne est obligatoire !")
        e.Validated = False
        Return
      End If

      If (Me._NumLigne = 0) Then
        UserMessage.MessageWarning(Me.WarnTitleSaisieIncomplete, "Le numéro de ligne est obligatoire !")
        e.Validated = False
      End If
    End Sub

    ''' <summary>
    ''' Going through the properties loads the children first if needed, and they are deleted before
    ''' the element itself is deleted.
    ''' </summary>
    Public Overrides Function Delete() As Boolean
      'Suppression préalable des tables et des programmations relatives à cet élément
      Me.Tables.DeleteAll()
      Me.Programmations.DeleteAll()
      Return MyBase.Delete
    End Function

    ''' <summary>
    ''' After the parent's insert the new IdElement is known, so each child that is not deleted is
    ''' re-keyed to it and saved; the first save failure aborts with False.
    ''' </summary>
    Protected Overrides Function DependanceUpdateAfterAdding() As Boolean
      ' If parent object is new, you need to update the children after adding the parent (which requires niceties with
      ' pk values because of databases)
      For Each tbl As Table In Me.Tables
        If (tbl.DataState = DataState.Deleted) Then Continue For
        tbl.CodeElement = Me.IdElement
        If (tbl.SaveToDatabase() = False) Then Return False
      Next
      For Each prog As Programmation In Me.Programmations
        If (prog.DataState = DataState.Deleted) Then Continue For
        prog.CodeElement = Me.IdElement
        If (prog.SaveToDatabase() = False) Then Return False
      Next
      Return MyBase.DependanceUpdateAfterAdding()
    End Function

    ''' <summary>
    ''' Only collections already loaded are considered, so modifying the element never fetches
    ''' children just to inspect them; dirty ones are saved before the parent is updated.
    ''' </summary>
    Protected Overrides Function DependanceUpdateBeforeModifying() As Boolean
      If (Me._Loaded_Tables AndAlso (Me.Tables IsNot Nothing) AndAlso Me.Tables.IsDirty AndAlso (Not Me.Tables.SaveToDatabase())) Then Return False
      If (Me._Loaded_Progs AndAlso (Me.Programmations IsNot Nothing) AndAlso Me.Programmations.IsDirty AndAlso (Not Me.Programmations.SaveToDatabase())) Then Return False
      Return MyBase.DependanceUpdateBeforeModifying()
    End Function

    ''' <summary>
    ''' Unlike the modify hook, this reads the properties directly, which loads any collection not
    ''' yet fetched before checking whether it is dirty.
    ''' </summary>
    Protected Overrides Function DependanceUpdateBeforeDeleting() As Boolean
      If ((Me.Tables IsNot Nothing) AndAlso Me.Tables.IsDirty AndAlso (Not Me.Tables.SaveToDatabase())) Then Return False
      If ((Me.Programmations IsNot Nothing) AndAlso Me.Programmations.IsDirty AndAlso (Not Me.Programmations.SaveToDatabase())) Then Return False
      Return MyBase.DependanceUpdateBeforeDeleting()
    End Function
#End Region 'Méthodes de UpdateableObjects

#Region " Propriétés "
    ''' <summary>
    ''' The identity is the primary key written as an invariant-culture number.
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier As String
      Get
        Return Me.IdElement.ToNumberInvariantString()
      End Get
    End Property
    Public Overrides ReadOnly Property TypeEntiteMetier As String
      Get
        Return "Element MAJIC"
      End Get
    End Property
    Public ReadOnly Property IdElement() As Integer
      Get
        Return CInt(Me.DatabasePrimaryKeyValue)
      End Get
    End Property
    Public Property TypePanel() As TypePanel
      Get
        Return Me._TypePanel
      End Get
      Set(ByVal value As TypePanel)
        ' Each setter returns without notifying when the value is unchanged; otherwise it raises
        ' the changing notice, stores the value, then raises the changed notice.
        If (Object.Equals(Me._TypePanel, value)) Then Return
        Me.OnPropertyChanging("TypePanel")
        Me._TypePanel = value
        Me.OnPropertyChanged("TypePanel")
      End Set
    End Property
    Public Property Titre() As String
      Get
        Return Me._Titre
      End Get
      Set(ByVal value As String)
        If (Object.Equals(Me._Titre, value)) Then Return
        Me.OnPropertyChanging("Titre")
        Me._Titre = value
        Me.OnPropertyChanged("Titre")
      End Set
    End Property
    Public Property NumColonne() As Byte
      Get
        Return Me._NumColonne
      End Get
      Set(ByVal value As Byte)
        If (Object.Equals(Me._NumColonne, value)) Then Return
        Me.OnPropertyChanging("NumColonne")
        Me._NumColonne = value
        Me.OnPropertyChanged("NumColonne")
      End Set
    End Property
    Public Property NumLigne() As Byte
      Get
        Return Me._NumLigne
      End Get
      Set(ByVal value As Byte)
        If (Object.Equals(Me._NumLigne, value)) Then Return
        Me.OnPropertyChanging("NumLigne")
        Me._NumLigne = value
        Me.OnPropertyChanged("NumLigne")
      End Set
    End Property
    Public Property Description() As String
      Get
        Return Me._Description
      End Get
      Set(ByVal value As String)
        If (Object.Equals(Me._Description, value)) Then Return
        Me.OnPropertyChanging("Description")
        Me._Description = value
        Me.OnPropertyChanged("Description")
      End Set
    End Property
    Public Property ProcGlobaleDebutFullName() As String
      Get
        Return Me._SpGlobaleDebut.Id
      End Get
      Set(ByVal value As String)
        ' A new value builds a fresh StoredProcs from the full name, and both property names are
        ' notified because ProcGlobaleDebut exposes the replaced object.
        If (Object.Equals(Me._SpGlobaleDebut.Id, value)) Then Return
        ' Ajout de stored procedure cascading updates
        Me.OnPropertyChanging("ProcGlobaleDebutFullName", "ProcGlobaleDebut")
        Me._SpGlobaleDebut = New StoredProcs(value)
        Me.OnPropertyChanged("ProcGlobaleDebutFullName", "ProcGlobaleDebut")
      End Set
    End Property
    Public ReadOnly Property ProcGlobaleDebut() As StoredProcs
      Get
        Return Me._SpGlobaleDebut
      End Get
    End Property
    Public Property DateMajOk() As Date
      Get
        Return Me._DtMajOK
      End Get
      Set(ByVal value As Date)
        If (Object.Equals(Me._DtMajOK, value)) Then Return
        Me.OnPropertyChanging("DateMajOk")
        Me._DtMajOK = value
        Me.OnPropertyChanged("DateMajOk")
      End Set
    End Property
    Public Property NombreEnregristrements() As Integer
      Get
        Return Me._NbEnr
      End Get
      Set(ByVal value As Integer)
        If (Object.Equals(Me._NbEnr, value)) Then Return
        Me.OnPropertyChanging("NombreEnregristrements")
        Me._NbEnr = value
        Me.OnPropertyChanged("NombreEnregristrements")
      End Set
    End Property
    Public Property TicksExecution() As Long
      Get
        Return Me._TpsExec
      End Get
      Set(ByVal value As Long)
        If (Object.Equals(Me._TpsExec, value)) Then Return
        ' DureeExecution is derived from the ticks, so it is notified alongside TicksExecution.
        Me.OnPropertyChanging("TicksExecution", "DureeExecution")
        Me._TpsExec = value
        Me.OnPropertyChanged("TicksExecution", "DureeExecution")
      End Set
    End Property
    Public ReadOnly Property DureeExecution() As String
      Get
        ' Nothing for a Long is 0, so zero ticks shows "N/A"; otherwise the ticks become a
        ' TimeSpan, for instance 10,000,000 ticks is one second.
        If (Me._TpsExec = Nothing) Then Return "N/A"
        Return New TimeSpan(Me._TpsExec).ToDurationString()
      End Get
    End Property
    Public Property ProcGlobaleFinFullName() As String
      Get
        Return Me._SpGlobaleFin.Id
      End Get
      Set(ByVal value As String)
        If (Object.Equals(Me._SpGlobaleFin.Id, value)) Then Return
        ' Ajout de stored procedure cascading updates
        Me.OnPropertyChanging("ProcGlobaleFinFullName", "ProcGlobaleFin")
        Me._SpGlobaleFin = New StoredProcs(value)
        Me.OnPropertyChanged("ProcGlobaleFinFullName", "ProcGlobaleFin")
      End Set
    End Property
    Public ReadOnly Property ProcGlobaleFin() As StoredProcs
      Get
        Return Me._SpGlobaleFin
      End Get
    End Property
    ''' <summary>
    ''' Each read calls the loader, which returns immediately once the flag is set, so the database
    ''' is hit at most once per load cycle.
    ''' </summary>
    Public ReadOnly Property Tables() As TableCollection
      Get
        ' Value returned by LoadRelated should not be cached in order to
        ' avoid any memory waste. However, we should match the private member
        ' flag with a call to the internal load method.
        Me.LoadRelatedTables()
        Return Me._Tables
      End Get
    End Property
    Public ReadOnly Property Programmations() As ProgrammationCollection
      Get
        ' Value returned by LoadRelated should not be cached in order to
        ' avoid any memory waste. However, we should match the private member
        ' flag with a call to the internal load method.
        Me.LoadRelatedProgrammations()
        Return Me._Progs
      End Get
    End Property
    Public Property ModeRechargement() As ModeRechargement
      Get
        Return Me._ModeRechargement
      End Get
      Set(ByVal value As ModeRechargement)
        If (Object.Equals(Me._ModeRechargement, value)) Then Return
        Me.OnPropertyChanging("ModeRechargement")
        Me._ModeRechargement = value
        Me.OnPropertyChanged("ModeRechargement")
      End Set
    End Property

#Region " Méthodes liées aux collections "
    ''' <summary>
    ''' A null result from Load is replaced by an empty collection, so Tables never returns Nothing
    ''' after loading.
    ''' </summary>
    Private Sub LoadRelatedTables()
      If Me._Loaded_Tables Then Return
      Me._Tables = TableCollection.Load(Me)
      'If collection was empty, we get back nothing (null) and need to build a blank one
      If (Me._Tables Is Nothing) Then Me._Tables = TableCollection.NewInstance
      Me._Loaded_Tables = True
    End Sub
    Private Sub LoadRelatedProgrammations()
      If Me._Loaded_Progs Then Return
      Me._Progs = ProgrammationCollection.Load(Me)
      'If collection was empty, we get back nothing (null) and need to build a blank one
      If (Me._Progs Is Nothing) Then Me._Progs = ProgrammationCollection.NewInstance
      Me._Loaded_Progs = True
    End Sub

    ' We want to know when the TableCollection changes due to internal mechanisms. Signature of DataPortal_Update prevents
    ' direct return of such information.
    Private Sub _Tables_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles _Tables.ListChanged
      ' Changes raised during sync processing are reported with the variant that keeps the data
      ' state; any other change goes through the normal notification.
      If (UpdatableDataEntity.GetElementIsProcessingMajSync(e)) Then
        MyBase.OnPropertyChangedWithKeepDatastate("Tables")
      Else
        MyBase.OnPropertyChanged("Tables")
      End If
    End Sub
    ' We want to know when the ProgrammationCollection changes due to internal mechanisms. Signature of DataPortal_Update prevents
    ' direct return of such information.
    Private Sub _Progs_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles _Progs.ListChanged
      ' Same rule as for Tables, applied to the Programmations collection.
      If (UpdatableDataEntity.GetElementIsProcessingMajSync(e)) Then
        MyBase.OnPropertyChangedWithKeepDatastate("Programmations")
      Else
        MyBase.OnPropertyChanged("Programmations")
      End If
    End Sub
#End Region 'Méthodes liées aux collections
#End Region 'Propriétés

#Region " Méthodes privées "
    Private Shared Function ReadData(ByVal idElement As Integer) As DataRow
      Return NewEdeDataWorker.NewInstance().GetDataRow(CommandType.StoredProcedure, "progs.sp_get_MAJIC_ELEMENTS", New SqlParameter("@IdElement", idElement))
    End Function
#End Region 'Méthodes privées

#Region " Méthodes partagées "
    ''' <summary>
    ''' Returns Nothing when the procedure yields no row for the identifier, instead of throwing.
    ''' </summary>
    Public Shared Function Load(ByVal idElement As Integer) As Element
      Dim dr As DataRow = ReadData(idElement)
      If (dr Is Nothing) Then Return Nothing
      Return New Element(dr, 1)
    End Function
#End Region 'Méthodes partagées

  End Class 'Element
End Namespace 'Objets.MAJIC
