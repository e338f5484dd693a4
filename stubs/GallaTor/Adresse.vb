' Stand-in for GallaTor.Domain.Entities (IAdresse, ISimpleAdresse) and
' GallaTor.Objets.Core.SimpleAdresse (outside framework, not available): a postal address with
' phone, fax and mail.
Imports GallaTor.Domain.Entities

Namespace GallaTor.Domain.Entities

    Public Interface ISimpleAdresse
        ReadOnly Property Civilite As String
        ReadOnly Property Nom As String
        ReadOnly Property NomComplet As String
        ReadOnly Property Adresse1 As String
        ReadOnly Property Adresse2 As String
        ReadOnly Property CodePostal As String
        ReadOnly Property Commune As String
        ReadOnly Property CodePostalCommuneComplet As String
        ReadOnly Property Telephone1 As String
        ReadOnly Property Telephone1Formatted As String
        ReadOnly Property Telephone2 As String
        ReadOnly Property Telephone2Formatted As String
        ReadOnly Property Fax As String
        ReadOnly Property FaxFormatted As String
        ReadOnly Property Mail As String
        ReadOnly Property AdresseCompleteFormatted As String
        ReadOnly Property AdresseCompleteTelFaxFormatted As String
        ReadOnly Property NomContact As String
        Function CompareAdresse(otherAdresse As ISimpleAdresse) As Boolean
        Function ToAdresse() As IAdresse
        Function ToAdresse(pays As String) As IAdresse
    End Interface

    ''' <summary>
    ''' An address with its country.
    ''' </summary>
    Public Interface IAdresse
        Inherits ISimpleAdresse
        ReadOnly Property Pays As String
    End Interface

End Namespace

Namespace GallaTor.Objets.Core

    <Serializable>
    Public Class SimpleAdresse
        Implements IAdresse

        Private _Civilite As String = String.Empty
        Private _Nom As String = String.Empty
        Private _Adresse1 As String = String.Empty
        Private _Adresse2 As String = String.Empty
        Private _CodePostal As String = String.Empty
        Private _Commune As String = String.Empty
        Private _Telephone1 As String = String.Empty
        Private _Telephone2 As String = String.Empty
        Private _Fax As String = String.Empty
        Private _Mail As String = String.Empty
        Private _Pays As String = "FR"

        Public Sub SetCivil(value As String)
            _Civilite = If(value, String.Empty)
        End Sub
        Public Sub SetNom(value As String)
            _Nom = If(value, String.Empty)
        End Sub
        Public Sub SetAdresse1(value As String)
            _Adresse1 = If(value, String.Empty)
        End Sub
        Public Sub SetAdresse2(value As String)
            _Adresse2 = If(value, String.Empty)
        End Sub
        Public Sub SetCPostal(value As String)
            _CodePostal = If(value, String.Empty)
        End Sub
        Public Sub SetCommune(value As String)
            _Commune = If(value, String.Empty)
        End Sub
        Public Sub SetTel1(value As String)
            _Telephone1 = If(value, String.Empty)
        End Sub
        Public Sub SetTel2(value As String)
            _Telephone2 = If(value, String.Empty)
        End Sub
        Public Sub SetFax(value As String)
            _Fax = If(value, String.Empty)
        End Sub
        Public Sub SetMail(value As String)
            _Mail = If(value, String.Empty)
        End Sub

        Public ReadOnly Property Civilite As String Implements ISimpleAdresse.Civilite
            Get
                Return _Civilite
            End Get
        End Property
        Public ReadOnly Property Nom As String Implements ISimpleAdresse.Nom
            Get
                Return _Nom
            End Get
        End Property
        Public ReadOnly Property NomComplet As String Implements ISimpleAdresse.NomComplet
            Get
                Return JoinNonEmpty(" ", _Civilite, _Nom)
            End Get
        End Property
        Public ReadOnly Property NomContact As String Implements ISimpleAdresse.NomContact
            Get
                Return NomComplet
            End Get
        End Property
        Public ReadOnly Property Adresse1 As String Implements ISimpleAdresse.Adresse1
            Get
                Return _Adresse1
            End Get
        End Property
        Public ReadOnly Property Adresse2 As String Implements ISimpleAdresse.Adresse2
            Get
                Return _Adresse2
            End Get
        End Property
        Public ReadOnly Property CodePostal As String Implements ISimpleAdresse.CodePostal
            Get
                Return _CodePostal
            End Get
        End Property
        Public ReadOnly Property Commune As String Implements ISimpleAdresse.Commune
            Get
                Return _Commune
            End Get
        End Property
        Public ReadOnly Property CodePostalCommuneComplet As String Implements ISimpleAdresse.CodePostalCommuneComplet
            Get
                Return JoinNonEmpty(" ", _CodePostal, _Commune)
            End Get
        End Property
        Public ReadOnly Property Telephone1 As String Implements ISimpleAdresse.Telephone1
            Get
                Return _Telephone1
            End Get
        End Property
        Public ReadOnly Property Telephone1Formatted As String Implements ISimpleAdresse.Telephone1Formatted
            Get
                Return FormatPhone(_Telephone1)
            End Get
        End Property
        Public ReadOnly Property Telephone2 As String Implements ISimpleAdresse.Telephone2
            Get
                Return _Telephone2
            End Get
        End Property
        Public ReadOnly Property Telephone2Formatted As String Implements ISimpleAdresse.Telephone2Formatted
            Get
                Return FormatPhone(_Telephone2)
            End Get
        End Property
        Public ReadOnly Property Fax As String Implements ISimpleAdresse.Fax
            Get
                Return _Fax
            End Get
        End Property
        Public ReadOnly Property FaxFormatted As String Implements ISimpleAdresse.FaxFormatted
            Get
                Return FormatPhone(_Fax)
            End Get
        End Property
        Public ReadOnly Property Mail As String Implements ISimpleAdresse.Mail
            Get
                Return _Mail
            End Get
        End Property
        Public ReadOnly Property Pays As String Implements IAdresse.Pays
            Get
                Return _Pays
            End Get
        End Property

        ''' <summary>
        ''' Name, street lines and postcode with town, one per line, empty lines left out.
        ''' </summary>
        Public ReadOnly Property AdresseCompleteFormatted As String Implements ISimpleAdresse.AdresseCompleteFormatted
            Get
                Return JoinNonEmpty(Environment.NewLine, NomComplet, _Adresse1, _Adresse2, CodePostalCommuneComplet)
            End Get
        End Property

        Public ReadOnly Property AdresseCompleteTelFaxFormatted As String Implements ISimpleAdresse.AdresseCompleteTelFaxFormatted
            Get
                Return JoinNonEmpty(Environment.NewLine, AdresseCompleteFormatted,
                                    If(_Telephone1 = String.Empty, "", "Tél. : " & Telephone1Formatted),
                                    If(_Telephone2 = String.Empty, "", "Tél. : " & Telephone2Formatted),
                                    If(_Fax = String.Empty, "", "Fax : " & FaxFormatted))
            End Get
        End Property

        ''' <summary>
        ''' True when name, street lines, postcode and town are the same.
        ''' </summary>
        Public Function CompareAdresse(otherAdresse As ISimpleAdresse) As Boolean Implements ISimpleAdresse.CompareAdresse
            If otherAdresse Is Nothing Then Return False
            Return _Nom = otherAdresse.Nom AndAlso _Adresse1 = otherAdresse.Adresse1 AndAlso _Adresse2 = otherAdresse.Adresse2 AndAlso
                   _CodePostal = otherAdresse.CodePostal AndAlso _Commune = otherAdresse.Commune
        End Function

        Public Function ToAdresse() As IAdresse Implements ISimpleAdresse.ToAdresse
            Return ToAdresse(_Pays)
        End Function

        Public Function ToAdresse(pays As String) As IAdresse Implements ISimpleAdresse.ToAdresse
            Dim copy = DirectCast(MemberwiseClone(), SimpleAdresse)
            copy._Pays = pays
            Return copy
        End Function

        Private Shared Function FormatPhone(value As String) As String
            Dim digits = New String(value.Where(AddressOf Char.IsDigit).ToArray())
            If digits.Length <> 10 Then Return value
            Return String.Join(" ", Enumerable.Range(0, 5).Select(Function(i) digits.Substring(i * 2, 2)))
        End Function

        Private Shared Function JoinNonEmpty(separator As String, ParamArray parts As String()) As String
            Return String.Join(separator, parts.Where(Function(p) Not String.IsNullOrEmpty(p)))
        End Function

    End Class

End Namespace
