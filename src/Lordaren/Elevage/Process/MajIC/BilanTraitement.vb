' Collects the outcome of one update run for a program. The constructor fixes a title and a start
' time, callers add ElementTraite results to Elements, and FinTraitement records the end time.
' Counts and messages are recomputed from Elements on every read, so they reflect whatever has
' been added up to that moment. MessageFinTraitement depends on FinTraitement having been called
' first.
Option Strict On
Option Explicit On
Option Infer Off

Imports Lordaren.Elevage.Objets
Imports GallaTor.Extensions


Namespace Global.Lordaren.Elevage.Process.MajIC

    <Obsolete("A supprimer en V6")>
    Public NotInheritable Class BilanTraitement

        ''' <summary>
        ''' Stays Date.MinValue until FinTraitement sets it; MessageFinTraitement treats that value
        ''' as a run still in progress.
        ''' </summary>
        Private _DateFin As Date
        Private _Elements As Collection(Of ElementTraite)
        Private _Titre As String
        Private _DateDebut As Date

        Public Sub New(prog As Objets.MajIC.RefProgramme)
            ArgumentNullException.ThrowIfNull(prog)
            _Titre = "{0} - {1}".ToFormat(prog.IdProgramme, prog.Description)
            _Elements = New Collection(Of ElementTraite)
            ' The start is local time taken at construction, so Duree also counts any delay before
            ' the first element is processed.
            _DateDebut = Date.Now
        End Sub

        ''' <summary>
        ''' Returns the live collection, so callers fill it directly; there is no separate add
        ''' method.
        ''' </summary>
        Public ReadOnly Property Elements As Collection(Of ElementTraite)
            Get
                Return _Elements
            End Get
        End Property

        Public ReadOnly Property Titre As String
            Get
                Return _Titre
            End Get
        End Property

        Public ReadOnly Property DateDebut As Date
            Get
                Return _DateDebut
            End Get
        End Property

        Public ReadOnly Property DateFin As Date
            Get
                Return _DateFin
            End Get
        End Property

        Public ReadOnly Property Duree As TimeSpan
            Get
                ' Before FinTraitement, DateFin is Date.MinValue, so this difference is a large
                ' negative span.
                Return Me.DateFin - Me.DateDebut
            End Get
        End Property

        Public ReadOnly Property NombreTotal As Integer
            Get
                Return Elements.Count
            End Get
        End Property

        Public ReadOnly Property NombreOk As Integer
            Get
                ' NombreOk and NombreErreur split Elements on FinOk, so together they equal
                ' NombreTotal. With 10 elements of which 7 succeeded, they give 7 and 3.
                Return Elements.Where(Function(elt) elt.FinOk).Count
            End Get
        End Property

        Public ReadOnly Property NombreErreur As Integer
            Get
                Return Elements.Where(Function(elt) Not elt.FinOk).Count
            End Get
        End Property

        Public ReadOnly Property MessageListeElementsTraites As String
            Get
                Dim sb As New Text.StringBuilder
                For Each elt As ElementTraite In Elements
                    ' Each element adds one line ending in a newline, so the text also ends with a
                    ' newline and is empty when Elements is empty.
                    sb.Append(elt.ToString & Environment.NewLine)
                Next
                Return sb.ToString
            End Get
        End Property

        Public ReadOnly Property MessageTableauHtmlElementsTraites As String
            Get
                Dim sb As New Text.StringBuilder

                ' The table has no header row; each ToHtmlRow adds five cells: id, title, status,
                ' duration and record count.
                sb.Append("<table style=""border-style:solid; border-width:thin"">")

                For Each elt As ElementTraite In Elements
                    sb.Append(elt.ToHtmlRow)
                Next

                sb.Append("</table>")
                Return sb.ToString
            End Get
        End Property


        Public ReadOnly Property MessageFinTraitement As String
            Get
                Dim st As String
                ' Date.MinValue marks an unfinished run; calling FinTraitement with Date.MinValue
                ' would keep this error text.
                If _DateFin = Date.MinValue Then
                    st = "ERREUR : Le message de fin de traitement ne peut être généré car le traitement est encore en cours !"
                Else
                    st = ("La mise à jour des éléments sélectionnées s'est terminée." &
                        Environment.NewLine &
                        "Bilan :" & Environment.NewLine &
                        "Traitement démarré le {0} et terminé le {1}" & Environment.NewLine &
                        "=> Durée {2}" & Environment.NewLine &
                        "Nombre total d'élément(s) traité(s) : {3}" & Environment.NewLine &
                        "Nombre d'élément(s) correctement mise à jour : {4}" & Environment.NewLine &
                        "Nombre d'élément(s) non mis à jour suite à une erreur : {5}").ToFormatInvariant(DateDebut, DateFin, Duree.ToDurationString, NombreTotal, NombreOk, NombreErreur)
                End If
                Return st
            End Get
        End Property

        ''' <summary>
        ''' Stores the end time as given, without checking it against DateDebut; an earlier date
        ''' yields a negative Duree.
        ''' </summary>
        Public Sub FinTraitement(dtFin As Date)
            _DateFin = dtFin
        End Sub

    End Class

End Namespace
