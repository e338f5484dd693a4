' Holds an animal number, an electronic type string and an order date.
Namespace Belterex

	Public Class BoucleR2Elec

		Public Property Numero() As IdentifiantBovin

		Public Property TypeElectronique() As String

		Public Property DateCommande() As DateOnly


	End Class

End Namespace
