Option Strict On
Option Explicit On
Option Infer Off


Namespace MajIC

    Public Enum TypePanel

        ''' <summary>
        ''' The numbers are implicit: NonDefini 0, Titre 1, Fichier 2.
        ''' </summary>
        NonDefini

        ''' <summary>
        ''' Le panel est de type Titre : Il contient d'autres panels
        ''' </summary>
        Titre

        ''' <summary>
        ''' Le panel est de type Element : Il s'agit d'un fichier
        ''' </summary>
        Fichier

    End Enum

End Namespace
