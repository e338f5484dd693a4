' Defines two integer codes, with NonDefini at zero as the unassigned default.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Belterex

    Public Enum ModeFichierExportCheptel As Integer

        NonDefini = 0
        BaseCA67 = 1

    End Enum

End Namespace
