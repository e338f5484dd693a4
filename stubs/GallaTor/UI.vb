' Stand-in for GallaTor.UI.Core (outside framework, not available): items for drop-down lists and
' the warning shown to the user, written to the error output since a library has no screen.
Namespace GallaTor.UI.Core

    Public Class ComboItem(Of TKey, TValue)
        Public Sub New(id As TKey, description As TValue)
            Me.New(id, description, Nothing)
        End Sub
        Public Sub New(id As TKey, description As TValue, tag As Object)
            Me.Id = id
            Me.Description = description
            Me.Tag = tag
        End Sub
        Public ReadOnly Property Id As TKey
        Public ReadOnly Property Description As TValue
        Public ReadOnly Property Tag As Object
        Public Overrides Function ToString() As String
            Return If(Description Is Nothing, String.Empty, Description.ToString())
        End Function
    End Class

    ''' <summary>
    ''' The items of a drop-down list, sorted by description when sorted is True.
    ''' </summary>
    Public Class ComboItemCollection(Of TKey, TValue, TItem As ComboItem(Of TKey, TValue))
        Inherits System.Collections.ObjectModel.Collection(Of TItem)
        Private ReadOnly _Sorted As Boolean
        Public Sub New(sorted As Boolean)
            _Sorted = sorted
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, newItem As TItem)
            If _Sorted Then
                index = 0
                While index < Count AndAlso Comparer(Of String).Default.Compare(Me(index).ToString(), newItem.ToString()) <= 0
                    index += 1
                End While
            End If
            MyBase.InsertItem(index, newItem)
        End Sub
    End Class

    Public NotInheritable Class UserMessage
        Private Sub New()
        End Sub
        Public Shared Sub MessageWarning(title As String, message As String)
            Console.Error.WriteLine(title & " : " & message)
        End Sub
    End Class

End Namespace
