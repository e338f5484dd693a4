' Integer codes where zero is NonDefini and the named values run from 3 to 10; 1 and 2 have no
' name.
Option Strict On
Option Explicit On
Option Infer Off


Namespace MajIC

    ''' <summary>
    ''' A supprimer en V6
    ''' </summary>
    Public Enum ConnexionRechargement As Integer

        NonDefini = 0
        Gds68 = 3
        Ede67 = 4
        Ede68 = 5
        OSVosgienne = 6
        ICMirroir = 7
        Gds67 = 8
        Ede52 = 9
        Info3CE = 10

    End Enum

End Namespace
