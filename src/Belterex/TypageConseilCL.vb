' Gives names to 29 codes running without gaps from 0 to 28. The numbers are explicit, so moving a
' member within the list keeps its value, but renumbering one changes the integer it converts to.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Belterex

    Public Enum TypageConseilCL

        NonDefini = 0
        Aucun11 = 1
        Elite11 = 2
        ElitePlus11 = 3
        Pro11 = 4
        Simp11 = 5
        Aucun5 = 6
        Pro5 = 7
        Simp5 = 8
        Pro9 = 9
        Simp9 = 10
        Elite9 = 11
        ElitePlus9 = 12
        Aucun9 = 13
        Mini5 = 14
        Mini9 = 15
        Mini11 = 16
        Elite = 17
        Pro = 18
        Mini = 19
        Aucun = 20
        Simp = 21
        NO = 22
        Forfait15H = 23
        Forfait20H = 24
        Forfait25H = 25
        Forfait30H = 26
        Forfait35H = 27
        Forfait40H = 28

    End Enum

End Namespace
