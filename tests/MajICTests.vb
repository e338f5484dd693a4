Imports Lordaren.Elevage.Objets.MajIC
Imports Xunit

Public Class MajICTests

    <Fact>
    Public Sub StoredProcs_LitEtEcritUnNomComplet()
        Dim sp As New StoredProcs("BelterexCpb.belterex.sp_SPTBCH_Charge")
        Assert.Equal("BelterexCpb", sp.DBName)
        Assert.Equal("belterex", sp.SchemaName)
        Assert.Equal("sp_SPTBCH_Charge", sp.ProcedureName)
        Assert.Equal("BelterexCpb.belterex.sp_SPTBCH_Charge", sp.Id)
        Assert.Equal(sp, New StoredProcs("BelterexCpb", "belterex.sp_SPTBCH_Charge"))
        Dim vide As New StoredProcs(String.Empty)
        Assert.True(vide.IsEmpty)
        Assert.Equal(String.Empty, vide.Id)
    End Sub

End Class

Public Class BilanTraitementTests

    <Fact>
    Public Sub Bilan_CompteLesElementsEtEcritLeMessageDeFin()
        Dim prog As New RefProgramme With {.IdProgramme = "P1", .Description = "Nuit"}
        Dim bilan As New Lordaren.Elevage.Process.MajIC.BilanTraitement(prog)
        Dim ok As New Lordaren.Elevage.Process.MajIC.ElementTraite(New Element With {.Titre = "Bovins"})
        ok.ProcessTraitementOk(TimeSpan.FromSeconds(90), 12)
        bilan.Elements.Add(ok)
        bilan.Elements.Add(New Lordaren.Elevage.Process.MajIC.ElementTraite(New Element With {.Titre = "Cheptels"}))

        Assert.Equal("P1 - Nuit", bilan.Titre)
        Assert.StartsWith("ERREUR", bilan.MessageFinTraitement)
        bilan.FinTraitement(bilan.DateDebut.AddMinutes(2))

        Assert.Equal(2, bilan.NombreTotal)
        Assert.Equal(1, bilan.NombreOk)
        Assert.Equal(1, bilan.NombreErreur)
        Assert.Contains("=> Durée 00:02:00", bilan.MessageFinTraitement)
        Assert.Contains("Bovins (ID:0) - OK [Tps: 00:01:30 / Enr: 12]", bilan.MessageListeElementsTraites)
        Assert.Contains("Cheptels (ID:0) - ERREUR", bilan.MessageListeElementsTraites)
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(bilan.MessageTableauHtmlElementsTraites, "<tr>").Count)
    End Sub

End Class
