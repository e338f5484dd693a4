' Stand-in for GallaTor.Extensions and GallaTor.TimeDateHelpers (outside framework, not
' available): string formatting and database date conversions.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GallaTor.Extensions

    Public Module StringExtensions

        <Extension>
        Public Function ToFormat(format As String, ParamArray args As Object()) As String
            Return String.Format(CultureInfo.CurrentCulture, format, args)
        End Function

        <Extension>
        Public Function ToFormatInvariant(format As String, ParamArray args As Object()) As String
            Return String.Format(CultureInfo.InvariantCulture, format, args)
        End Function

        ''' <summary>
        ''' A duration as hours:minutes:seconds, with the days in front when there are any.
        ''' </summary>
        <Extension>
        Public Function ToDurationString(value As TimeSpan) As String
            Return If(value.Days > 0, value.ToString("d\.hh\:mm\:ss", CultureInfo.InvariantCulture), value.ToString("hh\:mm\:ss", CultureInfo.InvariantCulture))
        End Function

        <Extension>
        Public Function ToNumberInvariantString(value As Integer) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        <Extension>
        Public Function ToNumberString(value As Integer) As String
            Return value.ToString("N0", CultureInfo.CurrentCulture)
        End Function

        <Extension>
        Public Function ToNumberString(value As Byte) As String
            Return value.ToString("N0", CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' The text cut or padded on the right to exactly length characters.
        ''' </summary>
        <Extension>
        Public Function ToLimitedString(value As String, length As Integer, padding As Char) As String
            Return If(value.Length > length, value.Substring(0, length), value.PadRight(length, padding))
        End Function

        <Extension>
        Public Function ToCustomString(value As Long, format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace

Namespace GallaTor.TimeDateHelpers

    Public Module DateOnlyHelper

        ''' <summary>
        ''' The column's date, or the default date when it is null.
        ''' </summary>
        <Extension>
        Public Function FromDB(dRow As DataRow, columnName As String) As DateOnly
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
            Return If(dRow.IsNull(columnName), Nothing, DateOnly.FromDateTime(CDate(dRow(columnName))))
        End Function

        Public Function Now() As DateOnly
            Return DateOnly.FromDateTime(DateTime.Now)
        End Function

    End Module

    Public NotInheritable Class TimeOnlyHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The column's time of day, or midnight when it is null.
        ''' </summary>
        Public Shared Function FromDB(dRow As DataRow, columnName As String) As TimeOnly
            ArgumentNullException.ThrowIfNull(dRow, NameOf(dRow))
            If dRow.IsNull(columnName) Then Return Nothing
            Dim value = dRow(columnName)
            If TypeOf value Is TimeSpan Then Return TimeOnly.FromTimeSpan(DirectCast(value, TimeSpan))
            Return TimeOnly.FromDateTime(CDate(value))
        End Function

    End Class

End Namespace

Namespace GallaTor.Objets.References

    <Serializable>
    Public Class Annee
        Private ReadOnly _Valeur As Integer

        Public Sub New(valeur As Integer)
            _Valeur = valeur
        End Sub

        Public Shared ReadOnly Property CurrentAnnee As Annee
            Get
                Return New Annee(DateTime.Today.Year)
            End Get
        End Property

        Public ReadOnly Property PremierJour As DateTime
            Get
                Return New DateTime(_Valeur, 1, 1)
            End Get
        End Property

        Public ReadOnly Property DernierJour As DateTime
            Get
                Return New DateTime(_Valeur, 12, 31)
            End Get
        End Property

        Public ReadOnly Property Notation4Chiffres As String
            Get
                Return _Valeur.ToString("0000", CultureInfo.InvariantCulture)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Notation4Chiffres
        End Function
    End Class

    Public Enum Departement
        NonDefini = 0
        Bas_Rhin = 67
        Haut_Rhin = 68
        OBasRhin = 67
        OHautRhin = 68
    End Enum

End Namespace
