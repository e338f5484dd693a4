' Four integer codes, 0 to 3, where NonDefini is the zero default.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Belterex

    Public Enum TypeProduction As Integer

        NonDefini = 0
        Laitier = 1
        Viande = 2
        Mixte = 3

    End Enum

End Namespace
