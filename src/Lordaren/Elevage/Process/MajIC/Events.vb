' Defines event argument classes that each wrap values handed over at construction and expose them
' read-only to handlers. None of the constructors checks for Nothing, so a handler may receive an
' Element, InstructionSql, RefProgramme or Table property that is Nothing.
Option Strict On
Option Explicit On
Option Infer Off


Imports Lordaren.Elevage.Objets
Namespace Global.Lordaren.Elevage.Process.MajIC

    Public NotInheritable Class ElementEventArgs
        Inherits EventArgs

        Private _Element As Lordaren.Elevage.Objets.MajIC.Element

        Public Sub New(element As Objets.MajIC.Element)
            _Element = element
        End Sub

        Public ReadOnly Property Element As Objets.MajIC.Element
            Get
                Return _Element
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Carries one SQL instruction object; the class only stores it and runs nothing.
    ''' </summary>
    Public NotInheritable Class InstructionSqlEventArgs
        Inherits EventArgs

        Private _InstructionSql As Objets.MajIC.InstructionSql

        Public Sub New(instruction As Objets.MajIC.InstructionSql)
            _InstructionSql = instruction
        End Sub

        Public ReadOnly Property InstructionSql As Objets.MajIC.InstructionSql
            Get
                Return _InstructionSql
            End Get
        End Property

    End Class

    Public NotInheritable Class LoadInfocentreFinishedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' NombreErreur is not checked against NombreTotal, so a caller may pass an error count
        ''' larger than the total.
        ''' </summary>
        Private _NombreErreur As Integer
        Private _NombreTotal As Integer

        ''' <summary>
        ''' Both parameters are Integer, so swapping the arguments at a call site compiles but
        ''' exchanges the total and error counts.
        ''' </summary>
        Public Sub New(nombreTotal As Integer, nombreErreur As Integer)
            _NombreTotal = nombreTotal
            _NombreErreur = nombreErreur
        End Sub

        Public ReadOnly Property NombreTotal() As Integer
            Get
                Return _NombreTotal
            End Get
        End Property

        Public ReadOnly Property NombreErreur() As Integer
            Get
                Return _NombreErreur
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Wraps a program reference, the same RefProgramme type that BilanTraitement uses to build its
    ''' title.
    ''' </summary>
    Public NotInheritable Class RefProgrammeEventArgs
        Inherits EventArgs

        Private _RefProgramme As Objets.MajIC.RefProgramme

        Public Sub New(refProgramme As Objets.MajIC.RefProgramme)
            _RefProgramme = refProgramme
        End Sub

        Public ReadOnly Property RefProgramme As Objets.MajIC.RefProgramme
            Get
                Return _RefProgramme
            End Get
        End Property

    End Class

    Public NotInheritable Class TableEventArgs
        Inherits EventArgs

        Private _Table As Objets.MajIC.Table

        Public Sub New(table As Objets.MajIC.Table)
            _Table = table
        End Sub

        Public ReadOnly Property Table As Objets.MajIC.Table
            Get
                Return _Table
            End Get
        End Property

    End Class

End Namespace
