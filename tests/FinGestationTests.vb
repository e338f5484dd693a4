Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class FinGestationTests

    <Fact>
    Public Sub FinsDeGestation_UneLaDerniereToutesCelleDuMoisEtLesVosgiennes()
        Db.Connecter()
        ' Db.NouveauNumero gives each animal a number the other tests don't use, so rows left by
        ' earlier runs cannot match these queries.
        Dim vache = Db.NouveauNumero(), ancienne = Db.NouveauNumero(), vosgienne = Db.NouveauNumero()
        ' Ten days back keeps this date inside the last month and later than the 2022 cutoff used
        ' below.
        Dim recente = Date.Today.AddDays(-10)
        ' The cow gets three ends of gestation and the old cow only one, from 2022; $1 to $3 bind
        ' in argument order.
        Db.Ede("INSERT INTO belterex.FG (CpMere, NumMere, DtFinGestation) VALUES ('FR', $1, '2021-03-01'), ('FR', $1, '2022-04-01'), ('FR', $1, $3), ('FR', $2, '2022-04-01')",
               vache, ancienne, recente)
        Db.Ede("INSERT INTO belterex.RVG_BOFIGE (COPAIP, NUNATI, DAFIGE) VALUES ('FR', $1, '2019-03-04'), ('FR', $1, '2022-09-10')", vosgienne)
        Dim id As New IdentifiantBovin("FR", vache), idVosgienne As New IdentifiantBovin("FR", vosgienne)

        Assert.Equal(vache, FinGestation.Load(id, New DateOnly(2021, 3, 1)).NumeroMere.NumeroNational)
        Assert.Null(FinGestation.Load(id, New DateOnly(2021, 3, 2)))
        ' The cutoff leaves out the recent date, so the 2022-04-01 row is the latest at or before
        ' it.
        Assert.Equal(New DateOnly(2022, 4, 1), FinGestation.LoadDerniere(id, New DateOnly(2022, 12, 31)).DateFinGestation)
        Assert.Equal(DateOnly.FromDateTime(recente), FinGestation.LoadDerniere(id).DateFinGestation)
        Assert.Equal(3, FinGestationCollection.Load(id).Count)
        Assert.Equal(DateOnly.FromDateTime(recente), FinGestationDernierMois.Load(id).DateFinGestation)
        ' Its only row is from 2022, well outside the last month, so nothing is returned.
        Assert.Null(FinGestationDernierMois.Load(New IdentifiantBovin("FR", ancienne)))
        Assert.Equal(New DateOnly(2019, 3, 4), FinGestationVosgienne.Load(idVosgienne, New DateOnly(2019, 3, 4)).DateFinGestation)
        ' The 2022-01-01 cutoff leaves out the 2022-09-10 row, so the 2019 row is the latest.
        Assert.Equal(New DateOnly(2019, 3, 4), FinGestationVosgienne.LoadDerniere(idVosgienne, New DateOnly(2022, 1, 1)).DateFinGestation)
        Assert.Equal(New DateOnly(2022, 9, 10), FinGestationVosgienne.LoadDerniere(idVosgienne).DateFinGestation)
        Assert.Equal(2, FinGestationVosgienneCollection.Load(idVosgienne).Count)
    End Sub

End Class
