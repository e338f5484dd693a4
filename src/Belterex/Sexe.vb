' Three codes; NonDefini, at zero, is what an unassigned Sexe variable holds.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Belterex

    Public Enum Sexe

        NonDefini = 0
        Male = 1
        Femelle = 2

    End Enum

End Namespace
