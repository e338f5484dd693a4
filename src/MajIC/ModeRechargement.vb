Option Strict On
Option Explicit On
Option Infer Off

Namespace MajIC

    ''' <summary>
    ''' Définit le mode de rechargement des données
    ''' </summary>
    Public Enum ModeRechargement

        ''' <summary>
        ''' The numbers are implicit: NonDefini 0, Transactionnel 1, ParLotNonTransactionnel 2.
        ''' Inserting a member shifts every later number.
        ''' </summary>
        NonDefini

        ''' <summary>
        ''' Mode de rechargement transactionnel : Aucune mise à jour n'est effectué tant que toutes les données n'ont pas été rechargées avec succès.(Rollback en cas d'erreur)
        ''' </summary>
        Transactionnel

        ''' <summary>
        ''' Mode de rechargement par lot non transactionnel : La mise à jour des données est effectuée par le biais de différents lots sans effectuer d'opération de rollback pour le lot posant problème
        ''' </summary>
        ParLotNonTransactionnel

    End Enum

End Namespace
