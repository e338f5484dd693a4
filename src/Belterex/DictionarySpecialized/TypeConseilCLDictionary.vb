Namespace Belterex.DictionarySpecialized
''' <summary>
''' Labels of the CL advice adhesion types (TypageConseilCL), with the conversions from the
''' adhesion code of a ContratConseilCL and to the simplified type. Every member of the enumeration
''' has a label; nothing is read from the database.
''' </summary>
<Serializable()>
Public NotInheritable Class TypeConseilCLDictionary
    Inherits Dictionary(Of TypageConseilCL, String)

#Region "Ctor"

    ''' <summary>
    ''' Cheap to build: the callers build a new one for each label they look up.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Add(TypageConseilCL.NonDefini, "Non défini")
        Me.Add(TypageConseilCL.Aucun11, "Aucun 11")
        Me.Add(TypageConseilCL.Elite11, "Élite 11")
        Me.Add(TypageConseilCL.ElitePlus11, "Élite Plus 11")
        Me.Add(TypageConseilCL.Pro11, "Pro 11")
        Me.Add(TypageConseilCL.Simp11, "Simplifié 11")
        Me.Add(TypageConseilCL.Aucun5, "Aucun 5")
        Me.Add(TypageConseilCL.Pro5, "Pro 5")
        Me.Add(TypageConseilCL.Simp5, "Simplifié 5")
        Me.Add(TypageConseilCL.Pro9, "Pro 9")
        Me.Add(TypageConseilCL.Simp9, "Simplifié 9")
        Me.Add(TypageConseilCL.Elite9, "Élite 9")
        Me.Add(TypageConseilCL.ElitePlus9, "Élite Plus 9")
        Me.Add(TypageConseilCL.Aucun9, "Aucun 9")
        Me.Add(TypageConseilCL.Mini5, "Mini 5")
        Me.Add(TypageConseilCL.Mini9, "Mini 9")
        Me.Add(TypageConseilCL.Mini11, "Mini 11")
        Me.Add(TypageConseilCL.Elite, "Élite")
        Me.Add(TypageConseilCL.Pro, "Pro")
        Me.Add(TypageConseilCL.Mini, "Mini")
        Me.Add(TypageConseilCL.Aucun, "Aucun")
        Me.Add(TypageConseilCL.Simp, "Simplifié")
        Me.Add(TypageConseilCL.NO, "NO")
        Me.Add(TypageConseilCL.Forfait15H, "Forfait 15 h")
        Me.Add(TypageConseilCL.Forfait20H, "Forfait 20 h")
        Me.Add(TypageConseilCL.Forfait25H, "Forfait 25 h")
        Me.Add(TypageConseilCL.Forfait30H, "Forfait 30 h")
        Me.Add(TypageConseilCL.Forfait35H, "Forfait 35 h")
        Me.Add(TypageConseilCL.Forfait40H, "Forfait 40 h")
    End Sub

    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region 'Ctor

#Region "Sérialisation"

    <Security.SecurityCritical>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region 'Sérialisation

#Region "Méthodes statiques"

    ''' <summary>
    ''' The type whose name is the adhesion code (CodTypAdh), compared without case, spaces,
    ''' hyphens or underscores, with "+" read as "Plus" and "É" as "E": "ELITE+11" gives
    ''' ElitePlus11, "pro 9" gives Pro9. An empty or unknown code gives NonDefini, so the label
    ''' lookups show "Non défini" rather than "## ERROR ##".
    ''' </summary>
    Public Shared Function GetTypeContratCL(ByVal codeTypeAdhesion As String) As TypageConseilCL
        If String.IsNullOrWhiteSpace(codeTypeAdhesion) Then Return TypageConseilCL.NonDefini

        Dim code As String = codeTypeAdhesion.Trim.ToUpperInvariant.
                             Replace("+", "PLUS").Replace("É", "E").
                             Replace(" ", String.Empty).Replace("-", String.Empty).Replace("_", String.Empty)

        ' Names only: Enum.TryParse would also take a number such as "3" for a member.
        For Each nom As String In [Enum].GetNames(GetType(TypageConseilCL))
            If String.Equals(nom, code, StringComparison.OrdinalIgnoreCase) Then
                Return CType([Enum].Parse(GetType(TypageConseilCL), nom), TypageConseilCL)
            End If
        Next
        Return TypageConseilCL.NonDefini
    End Function

    ''' <summary>
    ''' The type without its number of visits: Aucun, Elite, Pro, Mini or Simp. Elite Plus
    ''' simplifies to Elite, which has no Plus form. NonDefini, NO and the Forfait types, which
    ''' have no number, come back unchanged.
    ''' </summary>
    Public Shared Function GiveTypeAdhesionSimplifiee(ByVal type As TypageConseilCL) As TypageConseilCL
        Select Case type
            Case TypageConseilCL.Aucun5, TypageConseilCL.Aucun9, TypageConseilCL.Aucun11, TypageConseilCL.Aucun
                Return TypageConseilCL.Aucun
            Case TypageConseilCL.Elite9, TypageConseilCL.Elite11, TypageConseilCL.ElitePlus9, TypageConseilCL.ElitePlus11, TypageConseilCL.Elite
                Return TypageConseilCL.Elite
            Case TypageConseilCL.Pro5, TypageConseilCL.Pro9, TypageConseilCL.Pro11, TypageConseilCL.Pro
                Return TypageConseilCL.Pro
            Case TypageConseilCL.Mini5, TypageConseilCL.Mini9, TypageConseilCL.Mini11, TypageConseilCL.Mini
                Return TypageConseilCL.Mini
            Case TypageConseilCL.Simp5, TypageConseilCL.Simp9, TypageConseilCL.Simp11, TypageConseilCL.Simp
                Return TypageConseilCL.Simp
            Case Else
                Return type
        End Select
    End Function

#End Region 'Méthodes statiques

End Class
End Namespace
