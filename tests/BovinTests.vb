Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class BovinTests

    Private Shared Sub InsererBovin(num As String, sexe As String, naissance As Date, Optional numMere As String = Nothing,
                                    Optional race As String = Nothing, Optional numPere As String = Nothing)
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, Nom, DtNaissance, CpMere, NumMere, TypeRacial, CpPere, NumPere)
                VALUES ('FR', $1, $2, 'N' || $1, $3, CASE WHEN $4::text IS NULL THEN NULL ELSE 'FR' END, $4, $5, CASE WHEN $6::text IS NULL THEN NULL ELSE 'FR' END, $6)",
               num, sexe, naissance, numMere, race, numPere)
    End Sub

    <Fact>
    Public Sub Load_LitLAnimalSonSexeEtSonPremierVelage()
        Db.Connecter()
        Dim mere = Db.NouveauNumero(), veau1 = Db.NouveauNumero(), veau2 = Db.NouveauNumero()
        InsererBovin(mere, "2", #2020-03-01#)
        InsererBovin(veau1, "m", #2022-05-10#, mere)
        InsererBovin(veau2, "F", #2023-06-20#, mere)

        Dim bov = Bovin.Load(New IdentifiantBovin("FR", mere))
        Assert.Equal("N" & mere, bov.Nom)
        Assert.Equal(Sexe.Femelle, bov.Sexe)
        Assert.Equal(New DateOnly(2020, 3, 1), bov.DateNaissance)
        Assert.Equal(New DateOnly(2022, 5, 10), bov.DatePremierVelage)
        Assert.Equal(Sexe.Male, Bovin.Load(New IdentifiantBovin("FR", veau1)).Sexe)
        Assert.Equal(mere, Bovin.Load(New IdentifiantBovin("FR", veau2)).MereIpg.NumeroNational)
        Assert.Null(Bovin.Load(New IdentifiantBovin("FR", Db.NouveauNumero())))
    End Sub

    <Fact>
    Public Sub DernierVelageEtDerniereIA_AvantLaLimite()
        Db.Connecter()
        Dim mere = Db.NouveauNumero()
        InsererBovin(mere, "F", #2018-01-01#)
        InsererBovin(Db.NouveauNumero(), "F", #2021-04-02#, mere)
        InsererBovin(Db.NouveauNumero(), "M", #2023-09-15#, mere)
        Db.Ede("INSERT INTO belterex.EVTREPRO (PaysBovin, Bovin, TypeEven, TDEven) VALUES ('FR', $1, 'IA', $2), ('FR', $1, 'IA', $3), ('FR', $1, 'DG', $4)",
               mere, #2022-12-01#, #2024-02-03#, #2024-03-01#)
        Dim id As New IdentifiantBovin("FR", mere)

        Assert.Equal(New DateOnly(2021, 4, 2), Bovin.LoadDateDernierVelage(id, New DateOnly(2023, 1, 1)))
        Assert.Equal(New DateOnly(2023, 9, 15), Bovin.LoadDateDernierVelage(id, New DateOnly(2030, 1, 1)))
        Assert.Equal(Nothing, Bovin.LoadDateDernierVelage(id, New DateOnly(2020, 1, 1)))
        Assert.Equal(New DateOnly(2022, 12, 1), Bovin.LoadDateDerniereIA(id, New DateOnly(2024, 1, 1)))
        Assert.Equal(New DateOnly(2024, 2, 3), Bovin.Load(id).DateDerniereIA)
        Assert.Equal(New DateOnly(2023, 9, 15), Bovin.Load(id).DateDernierVelage)
    End Sub

    <Fact>
    Public Sub Races_DuSujetDeSaMereEtDeSonPere()
        Db.Connecter()
        Dim mere = Db.NouveauNumero(), pere = Db.NouveauNumero(), veau = Db.NouveauNumero()
        InsererBovin(mere, "F", #2019-01-01#)
        InsererBovin(veau, "F", #2022-01-01#, mere, "T1", pere)
        Db.Ede("UPDATE belterex.BOV SET TypeRacialMere = 'T2', TypeRacialPere = 'ZZ' WHERE NumBovin = $1", veau)

        Dim bov = Bovin.Load(New IdentifiantBovin("FR", veau))
        Assert.Equal("Race T1", bov.TypeRacialSujet.Libelle)
        Assert.Equal("T2", bov.TypeRacialMereIpg.CodeRace)
        Assert.Null(bov.TypeRacialPereIpg)
        Assert.Equal(pere, bov.PereIpg.NumeroNational)
    End Sub

End Class
