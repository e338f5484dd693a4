' Builds a fixed-width 256-character text record from a set of named zones held in a dictionary,
' and describes where each zone sits in that record. Vse stores zone values by identifier, seeded
' with E6 and E5 at construction. ToString calls BuildVSE, which stamps default zones, asks
' VseDefinitionDictionary for the layout matching CodeVse, and pastes each formatted value at its
' position. VseDefinition carries one zone's start, inclusive end, format code and per-case
' prerequisite flags; Longueur is derived from the two bounds.
Imports System.Globalization
Imports System.Text
Imports GallaTor.Extensions

Namespace Belterex
  Public Class Vse
    ''' <summary>
    ''' Passed only to VseDefinitionDictionary in BuildVSE, together with CodeVse, to obtain the
    ''' zone layout.
    ''' </summary>
    Private ReadOnly _Cdc As CdcBdni
    ''' <summary>
    ''' Zone identifier to raw value; values are formatted only when the record is built, so any
    ''' type that the zone's format code can convert may be stored.
    ''' </summary>
    Private _Zones As New Dictionary(Of String, Object)

    ''' <summary>
    ''' E6 and E5 are the zones that CodeVse and TypeVse read back, so both are available before any
    ''' other zone is written.
    ''' </summary>
    Public Sub New(codeVse As String, typeVse As String, cdc As CdcBdni)
      Me._Cdc = cdc
      Me._Zones.Add("E6", codeVse)
      Me._Zones.Add("E5", typeVse)
    End Sub
    Public Overrides Function ToString() As String
      Return BuildVSE()
    End Function

    Public ReadOnly Property TypeVse As String
      Get
        If (Me._Zones IsNot Nothing AndAlso Me._Zones.ContainsKey("E5")) Then
          Return Me._Zones("E5").ToString.Trim
        End If
        Return String.Empty
      End Get
    End Property
    Public ReadOnly Property CodeVse As String
      Get
        If (Me._Zones IsNot Nothing AndAlso Me._Zones.ContainsKey("E6")) Then
          Return Me._Zones("E6").ToString.Trim
        End If
        Return String.Empty
      End Get
    End Property
    ''' <summary>
    ''' Returns 0 when zone E9 was never written; otherwise the stored object must be convertible by
    ''' CInt.
    ''' </summary>
    Public ReadOnly Property NumeroVse As Integer
      Get
        If (Me._Zones IsNot Nothing AndAlso Me._Zones.ContainsKey("E9")) Then
          Return CInt(Me._Zones("E9"))
        End If
        Return 0
      End Get
    End Property

    ''' <summary>
    ''' A missing zone yields String.Empty rather than Nothing or an exception, so callers cannot
    ''' tell an absent zone from one holding an empty string.
    ''' </summary>
    Public Function ReadZone(idZone As String) As Object
      If (Me._Zones Is Nothing) Then Me._Zones = New Dictionary(Of String, Object)
      If (Not Me._Zones.ContainsKey(idZone)) Then Return String.Empty
      Return Me._Zones(idZone)
    End Function

    ''' <summary>
    ''' Inserts or overwrites, so writing the same identifier twice keeps only the last value.
    ''' </summary>
    Public Sub WriteZone(idZone As String, value As Object)
      If (Me._Zones Is Nothing) Then Me._Zones = New Dictionary(Of String, Object)
      If (Me._Zones.ContainsKey(idZone)) Then
        Me._Zones(idZone) = value
      Else
        Me._Zones.Add(idZone, value)
      End If
    End Sub

#Region " Gestion de l'écriture du VSE "
    ''' <summary>
    ''' Has side effects: each call overwrites F1, F2, F3 and F5 in the zone dictionary, so ToString
    ''' refreshes the timestamps and replaces any values a caller put in those zones.
    ''' </summary>
    Private Function BuildVSE() As String
      'Initialisation des zones avec des valeurs par défaut
      Dim dernierStatut As Date = DateTime.Now
      ' F1 and F2 receive the same DateTime instance, so both zones describe the same instant.
      WriteZone("F1", dernierStatut)
      WriteZone("F2", dernierStatut)
      WriteZone("F3", "025")
      WriteZone("F5", "*")

      ' Only zones named by this layout are written; zones held in memory but absent from the
      ' layout are ignored.
      Dim vseDefDictionary As New DictionarySpecialized.VseDefinitionDictionary(Me.CodeVse, Me._Cdc)

      'Procédure générique pour l'écriture du VSE à partir des éléments présents en mémoire et de la caractéristique du VSE
      Dim strValue As String
      Dim vseDef As VseDefinition
      ' Starts as 256 spaces so zones that are not written stay blank and every position already
      ' exists for Remove and Insert.
      Dim toReturn As New Text.StringBuilder(New String(" "c, 256))
      For Each vseDefElement In vseDefDictionary
        ' A layout zone with no stored value is skipped and keeps its spaces.
        If (Me._Zones.ContainsKey(vseDefElement.Key)) Then
          vseDef = vseDefDictionary(vseDefElement.Key)
          strValue = ObjectToString(vseDef.Format, Me._Zones(vseDefElement.Key))
          ' The formatted text must fill the zone exactly, otherwise the following Remove/Insert
          ' pair would shift every later position in the record.
          If (Not strValue.Length = vseDef.Longueur) Then Throw New InvalidOperationException("La longueur de la chaine formatée de la zone {0} n'est pas celle attendue par la définition du VSE.".ToFormatInvariant(vseDefElement.Key))
          ' Debut is 1-based; for Debut 10 and Fin 15, six characters at indexes 9 to 14 are
          ' removed and replaced by six new ones, keeping the total at 256.
          toReturn.Remove(vseDef.Debut - 1, vseDef.Longueur)
          toReturn.Insert(vseDef.Debut - 1, strValue)
        Else
          Continue For
        End If
      Next

      ' Guards the record length after all replacements, reporting the partial record in the
      ' message.
      If (Not (toReturn.Length = 256)) Then Throw New InvalidOperationException("Le VSE ne comporte pas le longueur attendue !" + Environment.NewLine + toReturn.ToString)

      Return toReturn.ToString
    End Function

    ''' <summary>
    ''' The first character of the format code selects the conversion, and the remaining digits give
    ''' the width: for "A12" the width is 12, for "N5" the pattern is "00000", so 42 becomes
    ''' "00042". D and H carry no width and always produce 8 and 6 characters. An empty format code
    ''' fails in Substring, and an unknown letter throws.
    ''' </summary>
    Private Shared Function ObjectToString(format As String, value As Object) As String
      Dim longueurFormatee As Integer
      Dim strFormate As String

      Select Case format.Substring(0, 1)
        Case "A"
          longueurFormatee = CInt(format.Replace("A", ""))
          strFormate = value.ToString.Trim.ToLimitedString(longueurFormatee, " "c) 'Alphanumérique aligné à gauche
        Case "V"
          longueurFormatee = CInt(format.Replace("VA", ""))
          strFormate = value.ToString.Trim.ToLimitedString(longueurFormatee, " "c) 'Alphanumérique aligné à gauche
        Case "N"
          longueurFormatee = CInt(format.Replace("N", ""))
          strFormate = CLng(value).ToCustomString(New String("0"c, longueurFormatee)) 'Numérique aligné à droite complété par des 0 à gauche
        Case "D"
          strFormate = CDate(value).ToString("ddMMyyyy", CultureInfo.InvariantCulture) 'Date au format JJMMAAAA
        Case "H"
          strFormate = CDate(value).ToString("HHmmss", CultureInfo.InvariantCulture) 'Heure au format HHMMSS
        Case Else
          Throw New InvalidOperationException("Le format {0} n'est pas un format prévu dans la procédure 'ObjectToString(string, object)'.".ToFormatInvariant(format))
      End Select

      Return strFormate
    End Function
#End Region

  End Class

  ''' <summary>
  ''' Immutable description of one zone: its bounds, label, format code and eight prerequisite
  ''' flags.
  ''' </summary>
  Public NotInheritable Class VseDefinition
    Private _Debut As Integer
    Private _Fin As Integer
    Private _NomZone As String
    Private _Libelle As String
    Private _Format As String
    Private _PrerequisCre As PrerequisVse
    Private _PrerequisMod As PrerequisVse
    Private _PrerequisInv As PrerequisVse
    Private _PrerequisDem As PrerequisVse
    Private _PrerequisInf As PrerequisVse
    Private _PrerequisEcq As PrerequisVse
    Private _PrerequisEdi As PrerequisVse
    Private _PrerequisErr As PrerequisVse

    ''' <summary>
    ''' The shorter constructors chain to the full one, filling every prerequisite they do not take
    ''' with PrerequisVse.NonDefini.
    ''' </summary>
    Public Sub New(nomZone As String, debut As Integer, fin As Integer, libelle As String, format As String, prerequisCre As PrerequisVse)
      Me.New(nomZone, debut, fin, libelle, format, prerequisCre, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini)
    End Sub
    Public Sub New(nomZone As String, debut As Integer, fin As Integer, libelle As String, format As String)
      Me.New(nomZone, debut, fin, libelle, format, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini)
    End Sub
    ''' <summary>
    ''' Parameter order here is creation, then Inv, then Mod, which differs from the declaration
    ''' order of the fields.
    ''' </summary>
    Public Sub New(nomZone As String, debut As Integer, fin As Integer, libelle As String, format As String, prerequisCre As PrerequisVse, prerequisInv As PrerequisVse, prerequisMod As PrerequisVse)
      Me.New(nomZone, debut, fin, libelle, format, prerequisCre, prerequisInv, prerequisMod, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini, PrerequisVse.NonDefini)
    End Sub
    Public Sub New(nomZone As String, debut As Integer, fin As Integer, libelle As String, format As String, prerequisCre As PrerequisVse, prerequisInv As PrerequisVse, prerequisMod As PrerequisVse, prerequisDem As PrerequisVse, prerequisInf As PrerequisVse, prerequisEcq As PrerequisVse, prerequisEdi As PrerequisVse, prerequisErr As PrerequisVse)
      Me._NomZone = nomZone
      Me._Debut = debut
      Me._Fin = fin
      Me._Libelle = libelle
      Me._Format = format
      Me._PrerequisCre = prerequisCre
      Me._PrerequisInv = prerequisInv
      Me._PrerequisMod = prerequisMod
      Me._PrerequisDem = prerequisDem
      Me._PrerequisInf = prerequisInf
      Me._PrerequisEcq = prerequisEcq
      Me._PrerequisEdi = prerequisEdi
      Me._PrerequisErr = prerequisErr
    End Sub

    Public ReadOnly Property Debut As Integer
      Get
        Return Me._Debut
      End Get
    End Property
    Public ReadOnly Property Fin As Integer
      Get
        Return Me._Fin
      End Get
    End Property
    ''' <summary>
    ''' Bounds are inclusive, so Debut 1 and Fin 3 give a length of 3.
    ''' </summary>
    Public ReadOnly Property Longueur As Integer
      Get
        Return Me.Fin - Me.Debut + 1
      End Get
    End Property
    Public ReadOnly Property NomZone As String
      Get
        Return Me._NomZone
      End Get
    End Property
    Public ReadOnly Property Libelle As String
      Get
        Return Me._Libelle
      End Get
    End Property
    Public ReadOnly Property Format As String
      Get
        Return Me._Format
      End Get
    End Property
    Public ReadOnly Property PrerequisCre As PrerequisVse
      Get
        Return Me._PrerequisCre
      End Get
    End Property
    Public ReadOnly Property PrerequisMod As PrerequisVse
      Get
        Return Me._PrerequisMod
      End Get
    End Property
    Public ReadOnly Property PrerequisInv As PrerequisVse
      Get
        Return Me._PrerequisInv
      End Get
    End Property
    Public ReadOnly Property PrerequisDem As PrerequisVse
      Get
        Return Me._PrerequisDem
      End Get
    End Property
    Public ReadOnly Property PrerequisInf As PrerequisVse
      Get
        Return Me._PrerequisInf
      End Get
    End Property
    Public ReadOnly Property PrerequisEcq As PrerequisVse
      Get
        Return Me._PrerequisEcq
      End Get
    End Property
    Public ReadOnly Property PrerequisEdi As PrerequisVse
      Get
        Return Me._PrerequisEdi
      End Get
    End Property
    Public ReadOnly Property PrerequisErr As PrerequisVse
      Get
        Return Me._PrerequisErr
      End Get
    End Property
  End Class
End Namespace
