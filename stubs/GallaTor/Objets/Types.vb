' Stand-in for small types of GallaTor.Objets.Core (outside framework, not available).
Namespace GallaTor.Objets.Core

    Public Interface ICopyable(Of T)
        Function Copy() As T
    End Interface

    Public Enum TriState
        UseDefault = -2
        [True] = -1
        [False] = 0
    End Enum

    Public Class ObjectDataLoadException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
