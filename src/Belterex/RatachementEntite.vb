' Represents one link between a herd and a traceability entity for a species, including the start
' and end dates of that link. FillEntityFromDataRow builds the state from named columns and takes
' the species label from EspeceDictionary rather than from the row. The two fast-serializer
' overrides write and read the same seven fields in the same order. The entity offers no reload.
' The Cheptel and EntiteTracabilite properties load the related objects on every read instead of
' keeping them.
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports GallaTor.FastSerializer
Imports GallaTor.Objets
Imports GallaTor.Objets.Core
Imports GallaTor.TimeDateHelpers

Namespace Belterex
  ''' <summary>
  ''' Rattachement entit�/cheptel.
  ''' </summary>
  <Serializable()>
  Public NotInheritable Class RatachementEntite
    Inherits DataEntity
    Implements ICopyable(Of RatachementEntite)

#Region " Champs "

    ''' <summary>
    ''' Herd identifier built from the CpCheptel and Cheptel columns; its Numero opens
    ''' IdentiteEntiteMetier.
    ''' </summary>
    Private _NumeroCheptel As IdentifiantCheptel
    Private _CpEntite As String
    Private _NumEntite As String
    Private _Espece As String
    Private _LibEspece As String
    ''' <summary>
    ''' Start and end of the link, read from the TDDebRa and TDFinRa columns through
    ''' DateOnlyHelper.FromDB.
    ''' </summary>
    Private _DtDebRat As DateOnly
    Private _DtFinRat As DateOnly

#End Region 'Champs

#Region " Constructeurs "

    Private Sub New(ByVal dRow As DataRow, ByVal rowPosition As Integer)
      MyBase.New(dRow, rowPosition)
    End Sub 'New

    Private Sub New(ByVal info As Runtime.Serialization.SerializationInfo,
                    ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub 'New

#End Region 'Constructeurs

#Region " Serialization "

    <System.Security.SecurityCritical()>
    Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo,
                                       ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.GetObjectData(info, context)
    End Sub 'GetObjectData

    Protected Overrides Sub InternalSerializeOwnedData(ByVal writer As SerializationWriter,
                                                       ByVal context As Object)
      ArgumentNullException.ThrowIfNull(writer, NameOf(writer))
      ' The base data goes first, then the seven fields. InternalDeserializeOwnedData must read
      ' them back in exactly this order with matching read methods, or every later field is
      ' misread.
      MyBase.InternalSerializeOwnedData(writer, context)

      writer.WriteObject(_NumeroCheptel)
      writer.WriteOptimized(_CpEntite)
      writer.WriteOptimized(_NumEntite)
      writer.WriteOptimized(_Espece)
      writer.WriteOptimized(_LibEspece)
      writer.WriteOptimized(_DtDebRat)
      writer.WriteOptimized(_DtFinRat)
    End Sub 'InternalSerializeOwnedData

    Protected Overrides Sub InternalDeserializeOwnedData(ByVal reader As SerializationReader,
                                                         ByVal context As Object)
      ArgumentNullException.ThrowIfNull(reader, NameOf(reader))
      MyBase.InternalDeserializeOwnedData(reader, context)

      With reader
        ' Mirrors the write order: one object, four optimized strings, then two optimized dates.
        _NumeroCheptel = DirectCast(.ReadObject, IdentifiantCheptel)
        _CpEntite = .ReadOptimizedString
        _NumEntite = .ReadOptimizedString
        _Espece = .ReadOptimizedString
        _LibEspece = .ReadOptimizedString
        _DtDebRat = .ReadOptimizedDateOnly
        _DtFinRat = .ReadOptimizedDateOnly
      End With 'reader
    End Sub 'InternalDeserializeOwnedData

#End Region 'Serialization

#Region " ICopyable(Of RatachementEntite) Members "

    Public Shadows Function Copy() As RatachementEntite Implements ICopyable(Of RatachementEntite).Copy
      Return DirectCast(MyBase.CopyCore, RatachementEntite)
    End Function 'Copy

#End Region 'ICopyable(Of RatachementEntite) Members

#Region " Propri�t�s  Get "

    ''' <summary>
    ''' Identit� de l'entit� m�tier
    ''' </summary>
    Public Overrides ReadOnly Property IdentiteEntiteMetier() As String
      Get
        ' Only NumEntite is trimmed. For Numero "12345678", CpEntite "FR" and NumEntite "0042  ",
        ' the result is "12345678 (FR 0042 - " followed by the start date in the current culture's
        ' short format and ")".
        Return _NumeroCheptel.Numero & " (" & _CpEntite & " " & _NumEntite.Trim & " - " & _
               _DtDebRat.ToShortDateString & ")"
      End Get
    End Property 'IdentiteEntiteMetier

    ''' <summary>
    ''' Type de l'entit� m�tier
    ''' </summary>
    Public Overrides ReadOnly Property TypeEntiteMetier() As String
      Get
        Return "Rattachement Entite/Cheptel"
      End Get
    End Property 'TypeEntiteMetier

#End Region 'Propri�t�s

#Region " DataRow "

    ''' <summary>
    ''' Remplit l'instance � partir d'une DataRow
    ''' </summary>
    ''' <param name="dRow">DataRow valoris�e avec les valeurs � r�cup�rer</param>
    ''' <param name="rowPosition">Position de la ligne dans le DataSet
    ''' ou le DataTable initial (commence � 0)</param>
    Protected Overrides Sub FillEntityFromDataRow(ByVal dRow As DataRow,
                                                  ByVal rowPosition As Integer)
      ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
      _NumeroCheptel = New IdentifiantCheptel(dRow("CpCheptel").ToString,
                                              dRow("Cheptel").ToString)
      _CpEntite = dRow("CpEntite").ToString
      _NumEntite = dRow("Entite").ToString

      'Pour acc�l�rer le chargement (et �viter d'ex�cuter une proc�dure stock�e suppl�mentaire)
      'le libell� de l'esp�ce est r�cup�r� via le dictionnaire des esp�ces
      _Espece = dRow("Espece").ToString
      Dim dict As DictionarySpecialized.EspeceDictionary = DictionarySpecialized.EspeceDictionary.NewInstance()
      ' The Espece code is used as the key exactly as read from the row, without trimming, so it
      ' must match the dictionary key character for character.
      _LibEspece = dict.Item(_Espece).LibParam

      _DtDebRat = DateOnlyHelper.FromDB(dRow, "TDDebRa")
      _DtFinRat = DateOnlyHelper.FromDB(dRow, "TDFinRa")
    End Sub 'FillEntityFromDataRow

    Protected Overrides ReadOnly Property ReloadDataRow() As DataRow
      Get
        ' The entity has no single-row query to reload from, so the getter hands off to
        ' ThrowNoReloadSupportException instead of reading data.
        MyBase.ThrowNoReloadSupportException()
        Return Nothing
      End Get
    End Property 'ReloadDataRow

#End Region 'DataRow

#Region " Public Properties "

    Public ReadOnly Property NumeroCheptel() As IdentifiantCheptel
      Get
        Return _NumeroCheptel
      End Get
    End Property 'NumeroCheptel

    ''' <summary>
    ''' Exposes the value of the CpEntite column under the name PaysEntite.
    ''' </summary>
    Public ReadOnly Property PaysEntite() As String
      Get
        Return _CpEntite
      End Get
    End Property 'PaysEntite

    Public ReadOnly Property NumEntite() As String
      Get
        Return _NumEntite
      End Get
    End Property 'NumEntite

    Public ReadOnly Property Espece() As String
      Get
        Return _Espece
      End Get
    End Property 'Espece

    Public ReadOnly Property LibelleEspece() As String
      Get
        Return _LibEspece
      End Get
    End Property 'LibelleEspece

    Public ReadOnly Property DateDebutRattachement() As DateOnly
      Get
        Return _DtDebRat
      End Get
    End Property 'Get DateDebutRattachement

    Public ReadOnly Property DateFinRattachement() As DateOnly
      Get
        Return _DtFinRat
      End Get
    End Property 'Get DateFinRattachement

#End Region 'Public Properties

#Region " Public read Only Properties "

    Public ReadOnly Property Cheptel() As Cheptel
      Get
        ' Each read calls Cheptel.Load with the stored identifier; nothing is cached, so repeated
        ' reads repeat the load.
        Return Cheptel.Load(_NumeroCheptel)
      End Get
    End Property 'Cheptel

    Public ReadOnly Property EntiteTracabilite() As EntiteTracabilite
      Get
        ' Loads on every read, like Cheptel, using the untrimmed CpEntite and NumEntite pair.
        Return EntiteTracabilite.Load(_CpEntite, _NumEntite)
      End Get
    End Property 'EntiteTracabilite

    Public Shared Function EstRattachementPorc(ByVal rattachement As RatachementEntite) As Boolean
      ' Nothing gives False instead of throwing; otherwise the result depends only on Espece being
      ' equal to "P".
      Return rattachement IsNot Nothing AndAlso rattachement.Espece = "P"
    End Function 'EstRattachementPorc

    Public Shared Function EstRattachementVolaille(ByVal rattachement As RatachementEntite) As Boolean
      ' Same test as EstRattachementPorc, with the code "V".
      Return rattachement IsNot Nothing AndAlso rattachement.Espece = "V"
    End Function 'EstRattachementVolaille

#End Region 'Public read Only Properties

  End Class 'RatachementEntite
End Namespace
