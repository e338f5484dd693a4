Imports GallaTor.Objets.Core
Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class BovinTests

    ''' <summary>
    ''' Inserts an animal named 'N' plus its number. Mother and father country codes are FR only
    ''' when a parent number is given; the ::text casts give those parameters a type in the IS NULL
    ''' tests.
    ''' </summary>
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
        ' The mother is coded "2", one calf "m" and the other "F", so the sex code is read both as
        ' a digit and as a letter in either case.
        InsererBovin(mere, "2", #2020-03-01#)
        InsererBovin(veau1, "m", #2022-05-10#, mere)
        InsererBovin(veau2, "F", #2023-06-20#, mere)

        Dim bov = Bovin.Load(New IdentifiantBovin("FR", mere))
        Assert.Equal("N" & mere, bov.Nom)
        Assert.Equal(Sexe.Femelle, bov.Sexe)
        Assert.Equal(New DateOnly(2020, 3, 1), bov.DateNaissance)
        ' The first calving is the earlier birth among the calves whose mother is this animal:
        ' 2022-05-10, not 2023-06-20.
        Assert.Equal(New DateOnly(2022, 5, 10), bov.DatePremierVelage)
        Assert.Equal(Sexe.Male, Bovin.Load(New IdentifiantBovin("FR", veau1)).Sexe)
        Assert.Equal(mere, Bovin.Load(New IdentifiantBovin("FR", veau2)).MereIpg.NumeroNational)
        ' An unknown number yields Nothing rather than an error.
        Assert.Null(Bovin.Load(New IdentifiantBovin("FR", Db.NouveauNumero())))
    End Sub

    <Fact>
    Public Sub DernierVelageEtDerniereIA_AvantLaLimite()
        Db.Connecter()
        Dim mere = Db.NouveauNumero()
        InsererBovin(mere, "F", #2018-01-01#)
        InsererBovin(Db.NouveauNumero(), "F", #2021-04-02#, mere)
        InsererBovin(Db.NouveauNumero(), "M", #2023-09-15#, mere)
        ' Two IA events and one DG event; the DG is dated after both and must not count as an
        ' insemination.
        Db.Ede("INSERT INTO belterex.EVTREPRO (PaysBovin, Bovin, TypeEven, TDEven) VALUES ('FR', $1, 'IA', $2), ('FR', $1, 'IA', $3), ('FR', $1, 'DG', $4)",
               mere, #2022-12-01#, #2024-02-03#, #2024-03-01#)
        Dim id As New IdentifiantBovin("FR", mere)

        ' Each limit keeps the latest calving before it. With 2023-01-01 only the 2021 calf
        ' qualifies; with 2030 both do and the 2023 one wins. 2020 precedes every calf, giving
        ' Nothing.
        Assert.Equal(New DateOnly(2021, 4, 2), Bovin.LoadDateDernierVelage(id, New DateOnly(2023, 1, 1)))
        Assert.Equal(New DateOnly(2023, 9, 15), Bovin.LoadDateDernierVelage(id, New DateOnly(2030, 1, 1)))
        Assert.Equal(Nothing, Bovin.LoadDateDernierVelage(id, New DateOnly(2020, 1, 1)))
        Assert.Equal(New DateOnly(2022, 12, 1), Bovin.LoadDateDerniereIA(id, New DateOnly(2024, 1, 1)))
        ' Without a limit, the last IA is the 2024-02-03 event, which shows that the later DG is
        ' ignored.
        Assert.Equal(New DateOnly(2024, 2, 3), Bovin.Load(id).DateDerniereIA)
        Assert.Equal(New DateOnly(2023, 9, 15), Bovin.Load(id).DateDernierVelage)
    End Sub

    <Fact>
    Public Sub Races_DuSujetDeSaMereEtDeSonPere()
        Db.Connecter()
        Dim mere = Db.NouveauNumero(), pere = Db.NouveauNumero(), veau = Db.NouveauNumero()
        InsererBovin(mere, "F", #2019-01-01#)
        InsererBovin(veau, "F", #2022-01-01#, mere, "T1", pere)
        ' The mother's and father's breeds are set directly. ZZ is expected to have no breed
        ' reference, so the father's breed is Nothing while the father himself is still found.
        Db.Ede("UPDATE belterex.BOV SET TypeRacialMere = 'T2', TypeRacialPere = 'ZZ' WHERE NumBovin = $1", veau)

        Dim bov = Bovin.Load(New IdentifiantBovin("FR", veau))
        Assert.Equal("Race T1", bov.TypeRacialSujet.Libelle)
        Assert.Equal("T2", bov.TypeRacialMereIpg.CodeRace)
        Assert.Null(bov.TypeRacialPereIpg)
        Assert.Equal(pere, bov.PereIpg.NumeroNational)
    End Sub

    <Fact>
    Public Sub BovinCollection_MulticritereEtVeauxSoumisCPB()
        Db.Connecter()
        ' Five animals in one herd. a is a female with DernRefGen present since 2021, b a female
        ' without DernRefGen, c a male, d a female born in the herd in June 2023, and e a female
        ' that left in 2022.
        Dim chept = Db.NouveauNumero(), a = Db.NouveauNumero(), b = Db.NouveauNumero(), c = Db.NouveauNumero(), d = Db.NouveauNumero(), e = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance, CpNaisseur, NumNaisseur, DernRefGen) VALUES
                ('FR', $1, 'F', '2020-01-01', NULL, NULL, 'G1'), ('FR', $2, 'F', '2020-01-01', NULL, NULL, NULL), ('FR', $3, 'M', '2020-01-01', NULL, NULL, 'G1'),
                ('FR', $4, 'F', '2023-06-01', 'FR', $6, 'G1'), ('FR', $5, 'F', '2020-01-01', 'FR', $6, 'G1')", a, b, c, d, e, chept)
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, TDSortie, Sexe, TDNais) VALUES
                ('FR', $1, 'FR', $6, '2021-01-01', NULL, '2', '2020-01-01'), ('FR', $2, 'FR', $6, '2021-01-01', NULL, '2', '2020-01-01'),
                ('FR', $3, 'FR', $6, '2021-01-01', NULL, '1', '2020-01-01'), ('FR', $4, 'FR', $6, '2023-06-01', NULL, '2', '2023-06-01'),
                ('FR', $5, 'FR', $6, '2020-01-01', '2022-01-01', '2', '2020-01-01')", a, b, c, d, e, chept)
        Dim numeros = Function(col As BovinCollection) col.Select(Function(x) x.Numero.NumeroNational).OrderBy(Function(n) n).ToArray()

        ' The filters are 2024-01-01, female, at least 24 months and with DernRefGen. b lacks the
        ' reference, c is male, d is about seven months old and e had left, leaving only a.
        Assert.Equal({a}, numeros(BovinCollection.Load(chept, New DateOnly(2024, 1, 1), 24, Sexe.Femelle, TriState.True)))
        ' Nothing for date and age, NonDefini and UseDefault apply no filter, so all five movement
        ' rows count, the departed animal included.
        Assert.Equal(5, BovinCollection.Load(chept, Nothing, Nothing, Sexe.NonDefini, TriState.UseDefault).Count)
        ' Calves for 2023 are those born in 2023 with this herd as birth herd: d alone, since e,
        ' though born here, dates from 2020.
        Assert.Equal({d}, numeros(BovinCollection.LoadVeauxCBP(New Belterex.IdentifiantCheptel("FR", chept), New GallaTor.Objets.References.Annee(2023))))
    End Sub

    <Fact>
    Public Sub BovinCollection_ChaqueFiltreSeulRetientSesAnimaux()
        Db.Connecter()
        Dim chept = Db.NouveauNumero(), jeune = Db.NouveauNumero(), male = Db.NouveauNumero(), sorti = Db.NouveauNumero()
        ' jeune is a female born a year before today, male has no DernRefGen, and sorti left the
        ' herd in 2022. Dates relative to today keep jeune under 24 months whenever the test runs.
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance, DernRefGen) VALUES
                ('FR', $1, 'F', current_date - 365, 'G1'), ('FR', $2, 'M', '2020-01-01', NULL), ('FR', $3, 'F', '2020-01-01', 'G1')", jeune, male, sorti)
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, TDSortie, Sexe, TDNais) VALUES
                ('FR', $1, 'FR', $4, current_date - 365, NULL, '2', current_date - 365), ('FR', $2, 'FR', $4, '2020-01-01', NULL, '1', '2020-01-01'),
                ('FR', $3, 'FR', $4, '2020-01-01', '2022-01-01', '2', '2020-01-01')", jeune, male, sorti, chept)
        Dim seul = Function(col As BovinCollection) Assert.Single(col).Numero.NumeroNational

        Assert.Equal(male, seul(BovinCollection.Load(chept, Nothing, Nothing, Sexe.Male, TriState.UseDefault)))
        ' TriState.False keeps only animals without DernRefGen, here the male.
        Assert.Equal(male, seul(BovinCollection.Load(chept, Nothing, Nothing, Sexe.NonDefini, TriState.False)))
        ' On 2021-01-01 jeune had not yet entered, so among females only sorti, present until
        ' 2022, remains.
        Assert.Equal(sorti, seul(BovinCollection.Load(chept, New DateOnly(2021, 1, 1), Nothing, Sexe.Femelle, TriState.UseDefault)))
        ' A 24-month minimum without a date excludes only jeune, at twelve months.
        Assert.Equal(2, BovinCollection.Load(chept, Nothing, 24, Sexe.NonDefini, TriState.UseDefault).Count)
    End Sub

    <Fact>
    Public Sub BovinSIGEtBovinVosgienne_LisentLAnimalSaRechercheEtSesDernieresDates()
        Db.Connecter()
        Dim mere = Db.NouveauNumero(), chept = Db.NouveauNumero(), vosgienne = Db.NouveauNumero()
        ' The SIG animal comes from BOVIDE, where COPAMI and NUMEIP link the two calves to their
        ' mother; its calving dates are read from those births.
        Db.Ede("INSERT INTO belterex.BOVIDE (COPAIP, NUNATI, SEXBOV, NOBOVI, DtNaissance, COPAMI, NUMEIP) VALUES
                ('FR', $1, '2', 'SIG', '2018-02-03', NULL, NULL), ('FR', $2, '1', 'VEAU1', '2020-05-06', 'FR', $1), ('FR', $3, '2', 'VEAU2', '2022-08-09', 'FR', $1)",
               mere, Db.NouveauNumero(), Db.NouveauNumero())
        Db.Ede("INSERT INTO belterex.EVTREPRO (PaysBovin, Bovin, TypeEven, TDEven) VALUES ('FR', $1, 'IA', '2021-11-12'), ('FR', $1, 'IA', '2023-01-02')", mere)
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, Sexe, TDNais) VALUES ('FR', $1, 'FR', $2, '2019-01-01', '2', '2018-02-03')", mere, chept)
        ' The Vosgienne animal stores its first calving in RVG_BOVIDE, while its last calving is
        ' the latest DAFIGE in RVG_BOFIGE.
        Db.Ede("INSERT INTO belterex.RVG_BOVIDE (COPAIP, NUNATI, SEXBOV, NOBOVI, DANAIS, DtPremVelage) VALUES ('FR', $1, 'F', 'VOSGE', '2017-01-01', '2019-03-04')", vosgienne)
        Db.Ede("INSERT INTO belterex.RVG_BOFIGE (COPAIP, NUNATI, DAFIGE) VALUES ('FR', $1, '2019-03-04'), ('FR', $1, '2022-09-10')", vosgienne)

        Dim sig = BovinSIG.Load(New IdentifiantBovin("FR", mere))
        Assert.Equal("SIG", sig.Nom)
        Assert.Equal(Sexe.Femelle, sig.Sexe)
        Assert.Equal(New DateOnly(2018, 2, 3), sig.DateNaissance)
        Assert.Equal(New DateOnly(2020, 5, 6), sig.DatePremierVelage)
        Assert.Equal(New DateOnly(2022, 8, 9), sig.DateDernierVelage)
        Assert.Equal(New DateOnly(2023, 1, 2), sig.DateDerniereIA)
        ' The SIG herd list reads presence from MVT, which holds a single open entry for this
        ' herd.
        Assert.Equal(mere, Assert.Single(BovinSIGCollection.Load(chept, Nothing, Nothing, Sexe.Femelle, TriState.UseDefault)).Numero.NumeroNational)
        Dim vosg = BovinVosgienne.Load(New IdentifiantBovin("FR", vosgienne))
        Assert.Equal("VOSGE", vosg.Nom)
        Assert.Equal(New DateOnly(2019, 3, 4), vosg.DatePremierVelage)
        Assert.Equal(New DateOnly(2022, 9, 10), vosg.DateDernierVelage)
    End Sub

End Class
