' Records the result of processing one element. It starts as a failure with zero duration and zero
' records, and only ProcessTraitementOk turns it into a success. ToString and ToHtmlRow render the
' same data as a text line and as a five-cell table row for the summary built by BilanTraitement.
Option Strict On
Option Explicit On
Option Infer Off

Imports Lordaren.Elevage.Objets
Imports GallaTor.Extensions

Namespace Global.Lordaren.Elevage.Process.MajIC

    <Obsolete("A supprimer en V6")>
    Public NotInheritable Class ElementTraite

        ''' <summary>
        ''' False until ProcessTraitementOk runs; nothing resets it, so once set the element stays
        ''' OK.
        ''' </summary>
        Private _FinOk As Boolean
        Private _Duree As TimeSpan
        Private _NbEnr As Integer
        Private _TitreElement As String
        Private _IdElement As Integer

        Public Sub New(elt As Objets.MajIC.Element)
            ArgumentNullException.ThrowIfNull(elt)
            _TitreElement = elt.Titre
            _IdElement = elt.IdElement
            ' These assignments match the language defaults; they make explicit that a new element
            ' counts as an error until it is reported otherwise.
            _FinOk = False
            _Duree = TimeSpan.Zero
            _NbEnr = 0
        End Sub

        Public ReadOnly Property NomElement As String
            Get
                Return "{0} (ID:{1})".ToFormat(TitreElement, IdElement)
            End Get
        End Property

        Public ReadOnly Property TitreElement As String
            Get
                Return _TitreElement
            End Get
        End Property

        Public ReadOnly Property IdElement As Integer
            Get
                Return _IdElement
            End Get
        End Property

        Public ReadOnly Property FinOk As Boolean
            Get
                Return _FinOk
            End Get
        End Property

        Public ReadOnly Property NombreEnregistrements As Integer
            Get
                Return _NbEnr
            End Get
        End Property

        Public ReadOnly Property Duree As TimeSpan
            Get
                Return _Duree
            End Get
        End Property

        ''' <summary>
        ''' Can be called more than once, and the last call's duration and record count win. Neither
        ''' value is checked, so a negative count is kept as given.
        ''' </summary>
        Public Sub ProcessTraitementOk(duree As TimeSpan, nbEnr As Integer)
            _FinOk = True
            _Duree = duree
            _NbEnr = nbEnr
        End Sub

        Public Function ToHtmlRow() As String
            ' Both branches build the same five cells and differ only in the status text, OK or
            ' ERREUR.
            If _FinOk Then
                Return "<tr><td style=""border-style:solid; border-width:thin""> {0} </td><td style=""border-style:solid; border-width:thin""> {1} </td><td style=""border-style:solid; border-width:thin""> {2} </td><td style=""border-style:solid; border-width:thin""> {3} </td><td style=""border-style:solid; border-width:thin""> {4} </td></tr>".ToFormat(Me.IdElement, Me.TitreElement, "OK", Duree.ToDurationString, Me.NombreEnregistrements)
            Else
                Return "<tr><td style=""border-style:solid; border-width:thin""> {0} </td><td style=""border-style:solid; border-width:thin""> {1} </td><td style=""border-style:solid; border-width:thin""> {2} </td><td style=""border-style:solid; border-width:thin""> {3} </td><td style=""border-style:solid; border-width:thin""> {4} </td></tr>".ToFormat(Me.IdElement, Me.TitreElement, "ERREUR", Duree.ToDurationString, Me.NombreEnregistrements)
            End If
        End Function

        Public Overrides Function ToString() As String
            If _FinOk Then
                ' Produces a line such as "Vaches (ID:5) - OK [Tps: ... / Enr: 120]", with the id
                ' coming from NomElement.
                Return "{0} - OK [Tps: {1} / Enr: {2}]".ToFormat(NomElement, Duree.ToDurationString, Me.NombreEnregistrements)
            Else
                Return "{0} - ERREUR [Tps: {1} / Enr: {2}]".ToFormat(NomElement, Duree.ToDurationString, Me.NombreEnregistrements)
            End If
        End Function
    End Class

End Namespace
