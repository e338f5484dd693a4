' Lists ten named integer codes from 0 to 9; NonDefini is zero, which any unassigned variable of
' this type holds.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Belterex

    Public Enum FournisseurMvt As Integer

        NonDefini = 0
        Ipg = 1
        LZ = 2
        CL = 3
        Internet = 4
        Dsv = 5
        Cia = 6
        Bdn = 7
        Min = 8
        Pfo = 9

    End Enum

End Namespace
