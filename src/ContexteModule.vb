''' <summary>
''' The context that the data workers read. The caller sets it before the first load.
''' </summary>
Public Module ContexteModule

    Public Property Contexte As ContexteExecution

End Module
