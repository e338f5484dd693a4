Option Strict On
Option Explicit On
Option Infer Off

Namespace MajIC

    ''' <summary>
    ''' Type des informations affichées dans le panel informatif d'un élément de type infocentre
    ''' </summary>
    Public Enum TypeInfoAffiche

        ''' <summary>
        ''' The numbers are implicit, 0 to 3 in declaration order. Inserting or reordering members
        ''' changes them.
        ''' </summary>
        NonDefini

        ''' <summary>
        ''' Informations sur la date de la dernière mise à jour de l'élément
        ''' </summary>
        DateMajOk

        ''' <summary>
        ''' Durée d'exécution de la dernière mise à jour de l'élément 
        ''' </summary>
        TempsExecution

        ''' <summary>
        ''' Nombre d'enregistrement de l'élément
        ''' </summary>
        NombreEnregristrement

    End Enum

End Namespace
