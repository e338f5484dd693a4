' Names three integer codes, with NonDefini at zero as the default value.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Belterex

    Public Enum CdcBdni As Integer

        NonDefini = 0
        LLBdni = 1
        LdetLL = 2

    End Enum

End Namespace
