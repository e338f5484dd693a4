' Zero is Disponible, not an undefined marker, so an unassigned value reads as Disponible.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Belterex

    Public Enum UtilisationBoucleBovin As Integer

        Disponible = 0
        Utilise = 1
        Perdue = 2
        Detruite = 3
        Reprise = 4
        Transferee = 5
        Autre = 9

    End Enum

End Namespace
