Namespace Belterex

    ''' <summary>
    ''' National identifier of an animal: country code and national number.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class IdentifiantBovin

        Private ReadOnly _CodePays As String
        Private ReadOnly _NumeroNational As String

        Public Sub New(ByVal codePays As String, ByVal numeroNational As String)
            Me._CodePays = codePays
            Me._NumeroNational = numeroNational
        End Sub

        Public ReadOnly Property CodePays As String
            Get
                Return Me._CodePays
            End Get
        End Property

        Public ReadOnly Property NumeroNational As String
            Get
                Return Me._NumeroNational
            End Get
        End Property

        ''' <summary>
        ''' Country code and national number separated by one space, for example "FR 6712345678".
        ''' </summary>
        Public ReadOnly Property IdentifiantBovinFormatted As String
            Get
                Return Me._CodePays & " " & Me._NumeroNational
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me._CodePays & Me._NumeroNational
        End Function

    End Class

End Namespace
