''' <summary>
''' The context that the data workers read. The caller sets it before the first load.
''' </summary>
Public Module ContexteModule

    Public Property Contexte As ContexteExecution

    ''' <summary>
    ''' Throws InvalidOperationException when the caller has not set Contexte; the workers call it
    ''' before reading the server.
    ''' </summary>
    Friend Sub VerifierContexte()
        If Contexte Is Nothing Then Throw New InvalidOperationException("Contexte n'est pas défini : l'appelant indique le serveur avant le premier chargement.")
    End Sub

End Module
