' Four codes from 0 to 3, with NonDefini at zero and thus the default.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Belterex.Statistiques

    Public Enum TypeTaureauPotentiel

        NonDefini = 0
        AdnConnu = 1
        Taureau = 2
        Male = 3

    End Enum

End Namespace
