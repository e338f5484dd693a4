Option Strict On
Option Explicit On
Option Infer Off

Namespace MajIC

    ''' <summary>
    ''' Type d'effacement lors du rechargement d'une table
    ''' </summary>
    Public Enum ModeEffacement As Integer

        ''' <summary>
        ''' NonDefini = 0 differs from PasEffacement = 1, so an unset mode is not the same as no
        ''' deletion.
        ''' </summary>
        NonDefini = 0

        ''' <summary>
        ''' Pas d'effacement de la table
        ''' </summary>
        PasEffacement = 1

        ''' <summary>
        ''' Effacement de la table avant lancement du rechargement
        ''' </summary>
        EffacementTotal = 2

        ''' <summary>
        ''' Effacement de la table pendant le rechargement par le biais de l'éxécution d'une instruction Sql
        ''' </summary>
        EffacementParSql = 3

    End Enum

End Namespace
