Namespace Belterex.DictionarySpecialized
''' <summary>
''' Labels of the milk-recording weighing protocols (TypageProtocolePeseeCL), with the conversion
''' from the fields of a contract. Every member of the enumeration has a label; nothing is read
''' from the database.
''' </summary>
<Serializable()>
Public NotInheritable Class TypeProtocolePeseeCLDictionary
    Inherits Dictionary(Of TypageProtocolePeseeCL, String)

    Private Const _SUFFIXE_COMPTEUR As String = "Compteur"
    Private Const _SUFFIXE_LACTO As String = "Lacto"

#Region "Ctor"

    ''' <summary>
    ''' Cheap to build: the callers build a new one for each label they look up.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Add(TypageProtocolePeseeCL.NonDefini, "Non défini")
        Me.Add(TypageProtocolePeseeCL.A11, "A11")
        Me.Add(TypageProtocolePeseeCL.A12, "A12")
        Me.Add(TypageProtocolePeseeCL.A9, "A9")
        Me.Add(TypageProtocolePeseeCL.AR11, "AR11")
        Me.Add(TypageProtocolePeseeCL.AR12, "AR12")
        Me.Add(TypageProtocolePeseeCL.AT11, "AT11")
        Me.Add(TypageProtocolePeseeCL.AT12, "AT12")
        Me.Add(TypageProtocolePeseeCL.BR11, "BR11")
        Me.Add(TypageProtocolePeseeCL.BR12, "BR12")
        Me.Add(TypageProtocolePeseeCL.B11, "B11")
        Me.Add(TypageProtocolePeseeCL.B12, "B12")
        Me.Add(TypageProtocolePeseeCL.CZ11Lacto, "CZ11 Lactocorder")
        Me.Add(TypageProtocolePeseeCL.CZ12Lacto, "CZ12 Lactocorder")
        Me.Add(TypageProtocolePeseeCL.CZ11Compteur, "CZ11 Compteur")
        Me.Add(TypageProtocolePeseeCL.CZ12Compteur, "CZ12 Compteur")
        Me.Add(TypageProtocolePeseeCL.AR9, "AR9")
        Me.Add(TypageProtocolePeseeCL.AZ11Lacto, "AZ11 Lactocorder")
        Me.Add(TypageProtocolePeseeCL.AZ12Lacto, "AZ12 Lactocorder")
        Me.Add(TypageProtocolePeseeCL.BZ11Lacto, "BZ11 Lactocorder")
        Me.Add(TypageProtocolePeseeCL.BR9, "BR9")
        Me.Add(TypageProtocolePeseeCL.BZ9Lacto, "BZ9 Lactocorder")
        Me.Add(TypageProtocolePeseeCL.AZ9, "AZ9")
        Me.Add(TypageProtocolePeseeCL.AT5, "AT5")
        Me.Add(TypageProtocolePeseeCL.BR8, "BR8")
        Me.Add(TypageProtocolePeseeCL.BR6, "BR6")
        Me.Add(TypageProtocolePeseeCL.BR5, "BR5")
        Me.Add(TypageProtocolePeseeCL.CZ9Lacto, "CZ9 Lactocorder")
        Me.Add(TypageProtocolePeseeCL.CZ9Compteur, "CZ9 Compteur")
        Me.Add(TypageProtocolePeseeCL.BZ11Compteur, "BZ11 Compteur")
        Me.Add(TypageProtocolePeseeCL.BZ9Compteur, "BZ9 Compteur")
        Me.Add(TypageProtocolePeseeCL.A11Compteur, "A11 Compteur")
        Me.Add(TypageProtocolePeseeCL.A6TruTest, "A6 Tru-Test")
        Me.Add(TypageProtocolePeseeCL.CZ6, "CZ6")
        Me.Add(TypageProtocolePeseeCL.CZ8, "CZ8")
        Me.Add(TypageProtocolePeseeCL.AT6, "AT6")
        Me.Add(TypageProtocolePeseeCL.AT9, "AT9")
        Me.Add(TypageProtocolePeseeCL.B6, "B6")
        Me.Add(TypageProtocolePeseeCL.B8, "B8")
        Me.Add(TypageProtocolePeseeCL.BZ6, "BZ6")
        Me.Add(TypageProtocolePeseeCL.AR6, "AR6")
        Me.Add(TypageProtocolePeseeCL.AR8, "AR8")
        Me.Add(TypageProtocolePeseeCL.A11Monotraite, "A11 Monotraite")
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
    ''' The protocol is named by its three parts put end to end: who measures (REMESU: "A", "B",
    ''' "C"), the type of recording (TROBCL: "", "R", "T", "Z") and the visits per year (FRPACL:
    ''' "11", "9", ...). Where the protocol exists in a meter form and a Lactocorder form, a "clef"
    ''' unit takes the meter form (…Compteur) and any other unit the Lactocorder form (…Lacto);
    ''' otherwise the plain name is used. For example "C", "Z", "11" gives CZ11Compteur for a clef
    ''' unit and CZ11Lacto otherwise, and "A", "R", "9" gives AR9. Parts are compared without case
    ''' or padding. A combination that names no protocol gives NonDefini.
    ''' </summary>
    Public Shared Function GetTypeContratCL(ByVal responsableMesure As String,
                                            ByVal codeNombreTraite As String,
                                            ByVal frequencePassage As String,
                                            ByVal isClef As Boolean) As TypageProtocolePeseeCL
        Dim nom As String = If(responsableMesure, String.Empty).Trim &
                            If(codeNombreTraite, String.Empty).Trim &
                            If(frequencePassage, String.Empty).Trim
        If nom.Length = 0 Then Return TypageProtocolePeseeCL.NonDefini

        Dim type As TypageProtocolePeseeCL
        If TryGetType(nom & If(isClef, _SUFFIXE_COMPTEUR, _SUFFIXE_LACTO), type) Then Return type
        If TryGetType(nom, type) Then Return type
        Return TypageProtocolePeseeCL.NonDefini
    End Function

    ''' <summary>
    ''' Names only: Enum.TryParse would also take a number such as "3" for a member.
    ''' </summary>
    Private Shared Function TryGetType(ByVal nom As String, ByRef type As TypageProtocolePeseeCL) As Boolean
        For Each n As String In [Enum].GetNames(GetType(TypageProtocolePeseeCL))
            If String.Equals(n, nom, StringComparison.OrdinalIgnoreCase) Then
                type = CType([Enum].Parse(GetType(TypageProtocolePeseeCL), n), TypageProtocolePeseeCL)
                Return True
            End If
        Next
        Return False
    End Function

#End Region 'Méthodes statiques

End Class
End Namespace
