' Five integer codes from 0 to 4, with NonDefini as the zero default.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Belterex

    Public Enum PrerequisVse

        NonDefini = 0
        Obligatoire = 1
        Facultatif = 2
        Conditionnel = 3
        Ignore = 4

    End Enum

End Namespace
