' Four codes from 0 to 3, with NonDefini at zero as the unassigned default.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Belterex

    Public Enum TypeAnimal

        NonDefini = 0
        Genisse = 1
        Vache = 2
        Male = 3

    End Enum

End Namespace
