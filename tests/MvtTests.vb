Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class MvtTests

    ''' <summary>
    ''' The defaults give a female ('2') born on 2020-01-01 with no first calving, and every row has
    ''' race T1.
    ''' </summary>
    Private Shared Sub InsererMvt(bovin As String, chept As String, entree As Date, causeE As String, sortie As Date?, causeS As String,
                                  Optional sexe As String = "2", Optional naissance As Date = #2020-01-01#, Optional premVelage As Date? = Nothing)
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, CauseE, TDSortie, CauseS, Sexe, TDNais, DtPremVelage, Race)
                VALUES ('FR', $1, 'FR', $2, $3, $4, $5, $6, $7, $8, $9, 'T1')", bovin, chept, entree, causeE, sortie, causeS, sexe, naissance, premVelage)
    End Sub

    ''' <summary>
    ''' The numbers are sorted so that comparisons do not depend on load order.
    ''' </summary>
    Private Shared Function Numeros(mvts As IEnumerable(Of BaseMouvement)) As String()
        Return mvts.Select(Function(m) m.NumeroBovin.NumeroNational).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub Mouvements_DUnBovinDUnCheptelEtDateDuFichier()
        Db.Connecter()
        Dim bov = Db.NouveauNumero(), autre = Db.NouveauNumero(), chept = Db.NouveauNumero(), ailleurs = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance) VALUES ('FR', $1, 'F', '2020-01-01')", bov)
        ' The animal leaves the 'ailleurs' herd by sale on 2021-02-01 and enters 'chept' by
        ' purchase on the same day, with no exit yet.
        InsererMvt(bov, ailleurs, #2020-01-01#, "N", #2021-02-01#, "V")
        InsererMvt(bov, chept, #2021-02-01#, "A", Nothing, Nothing)
        ' 'autre' is a male that left 'chept' in 2022.
        InsererMvt(autre, chept, #2019-01-01#, "N", #2022-03-01#, "B", "1", #2019-01-01#)
        ' This far-future row, on numbers no other query reads, is what makes
        ' DateChargementFichier 2099-12-31.
        InsererMvt(Db.NouveauNumero(), Db.NouveauNumero(), #2099-12-31#, "N", Nothing, Nothing, naissance:=#2099-12-31#)
        Dim herd As New IdentifiantCheptel("FR", chept)

        Dim b = Bovin.Load(New IdentifiantBovin("FR", bov))
        Assert.Equal(2, b.Mouvements.Count)
        ' MouvementCourant is the 'chept' entry, the one without an exit.
        Assert.Equal(chept, b.MouvementCourant.NumeroCheptel.Numero)
        Assert.Equal("Achat", b.MouvementCourant.LibelleCauseEntree)
        Assert.Equal("Vente", MvtCollection.LoadFromBovin(New IdentifiantBovin("FR", bov))(0).LibelleCauseSortie)
        Dim tous = MvtCollection.LoadFromCheptel(herd)
        ' With no date given, every animal that ever passed through the herd is returned.
        Assert.Equal({autre, bov}.OrderBy(Function(n) n), Numeros(tous))
        Assert.Equal(Sexe.Male, tous.Single(Function(m) m.NumeroBovin.NumeroNational = autre).Sexe)
        ' On 2023-01-01 'autre' has already left, so only 'bov' is present.
        Assert.Equal({bov}, Numeros(MvtCollection.LoadFromCheptel(herd, New DateOnly(2023, 1, 1))))
        ' 'bov' is 36 months old on 2023-01-01 (born 2020-01-01), which is inside the 24 to 48
        ' bounds, and it has no first calving.
        Assert.Equal({bov}, Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, New DateOnly(2023, 1, 1), TypeProduction.NonDefini, Sexe.Femelle, TypeAnimal.Genisse, 24, 48)))
        Assert.Equal(New DateOnly(2099, 12, 31), Mvt.DateChargementFichier)
    End Sub

    ''' <summary>A herd as a caller gets it: its TIERS row in InterServices, then Cheptel.Load.</summary>
    Private Shared Function NouveauCheptel() As Cheptel
        Dim num = Db.NouveauNumero()
        Db.Executer("InterServices", "INSERT INTO dbo.TIERS (TypeTiers, CpTiers, NumeroTiers, NumDetenteur, DateDebutActivite) VALUES (1, 'FR', $1, $1, '2015-01-01')", num)
        Return Cheptel.Load(New IdentifiantCheptel("FR", num))
    End Function

    Private Shared Function InsererStats(chept As Cheptel) As String()
        Dim a = Db.NouveauNumero(), b = Db.NouveauNumero(), c = Db.NouveauNumero()
        ' a enters on 2023-02-01 with delay 10 and leaves on 2023-06-01 for 'B' with delay 2; b is
        ' born in the herd on 2023-03-01 with delay 0 and never leaves; c entered in 2022 with
        ' delay 30 and leaves on 2023-04-01 for 'V' with delay 9.
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, CauseE, Delai_Entr, TDSortie, CauseS, Delai_Sort, Sexe, TDNais) VALUES
                ('FR', $1, 'FR', $4, '2023-02-01', 'A', 10, '2023-06-01', 'B', 2, '2', '2020-01-01'), ('FR', $2, 'FR', $4, '2023-03-01', 'N', 0, NULL, NULL, NULL, '2', '2023-03-01'),
                ('FR', $3, 'FR', $4, '2022-01-01', 'A', 30, '2023-04-01', 'V', 9, '1', '2021-01-01')", a, b, c, chept.NumeroCheptel.Numero)
        Return {a, b, c}
    End Function

    <Fact>
    Public Sub Statistiques_EntreesEtSortiesDeLaPeriode()
        Db.Connecter()
        Dim chept = NouveauCheptel()
        Dim n = InsererStats(chept)
        Dim debut As New DateOnly(2023, 1, 1), fin As New DateOnly(2023, 12, 31)

        ' The entries in 2023 are a and b; c entered in 2022.
        Assert.Equal({n(0), n(1)}.OrderBy(Function(x) x), Numeros(MvtCollection.LoadFromCheptelStatsEntrees(chept, debut, fin, 0)))
        ' The exits in 2023 are a and c; b never left.
        Assert.Equal({n(0), n(2)}.OrderBy(Function(x) x), Numeros(MvtCollection.LoadFromCheptelStatsSorties(chept, debut, fin, 0)))
    End Sub

    <Fact>
    Public Sub Statistiques_DelaiMinimumCauseEtDatesRequises()
        Db.Connecter()
        Dim chept = NouveauCheptel()
        Dim n = InsererStats(chept)
        Dim debut As New DateOnly(2023, 1, 1), fin As New DateOnly(2023, 12, 31)

        ' A minimum delay of 5 keeps a (10) and drops b (0); for exits it keeps c (9) and drops a
        ' (2).
        Assert.Equal({n(0)}, Numeros(MvtCollection.LoadFromCheptelStatsEntrees(chept, debut, fin, 5)))
        Assert.Equal({n(1)}, Numeros(MvtCollection.LoadFromCheptelStatsEntrees(chept, debut, fin, 0, CauseEntree.GetCauseEntree("N"))))
        Assert.Equal({n(2)}, Numeros(MvtCollection.LoadFromCheptelStatsSorties(chept, debut, fin, 5)))
        Assert.Equal({n(0)}, Numeros(MvtCollection.LoadFromCheptelStatsSorties(chept, debut, fin, 0, CauseSortie.GetCauseSortie("B"))))
        ' A missing start or end date is refused with ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() MvtCollection.LoadFromCheptelStatsEntrees(chept, Nothing, fin, 0))
        Assert.Throws(Of ArgumentNullException)(Function() MvtCollection.LoadFromCheptelStatsSorties(chept, debut, Nothing, 0))
    End Sub

    <Fact>
    Public Sub GroupeAge_VachesDuTypeDeProductionDansLesBornesDAge()
        Db.Connecter()
        Dim chept = Db.NouveauNumero(), vache = Db.NouveauNumero(), genisse = Db.NouveauNumero(), vieille = Db.NouveauNumero(), taureau = Db.NouveauNumero()
        ' 'vache' has a first calving and 'genisse' has none. 'vieille' is 132 months old on
        ' 2023-01-01, which is above 60, and 'taureau' is male.
        InsererMvt(vache, chept, #2019-01-01#, "N", Nothing, Nothing, premVelage:=#2021-06-01#)
        InsererMvt(genisse, chept, #2019-01-01#, "N", Nothing, Nothing)
        InsererMvt(vieille, chept, #2012-01-01#, "N", Nothing, Nothing, naissance:=#2012-01-01#, premVelage:=#2014-06-01#)
        InsererMvt(taureau, chept, #2019-01-01#, "N", Nothing, Nothing, "1")
        Dim herd As New IdentifiantCheptel("FR", chept), dt As New DateOnly(2023, 1, 1)

        Assert.Equal({vache}, Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.Laitier, Sexe.NonDefini, TypeAnimal.Vache, 0, 60)))
        ' Every row has race T1, which puts 'vache' under Laitier and nothing under Viande.
        Assert.Empty(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.Viande, Sexe.NonDefini, TypeAnimal.Vache, 0, 60))
        ' With Sexe.NonDefini, the Male animal type also returns the heifer; passing Sexe.Male
        ' narrows the result to the bull.
        Assert.Equal({genisse, taureau}.OrderBy(Function(n) n), Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.NonDefini, Sexe.NonDefini, TypeAnimal.Male, 0, 60)))
        Assert.Equal({taureau}, Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.NonDefini, Sexe.Male, TypeAnimal.Male, 0, 60)))
    End Sub

    <Fact>
    Public Sub Causes_LibellesCodesInconnusEtRelecture()
        Db.Connecter()
        Assert.Equal("Naissance", CauseEntree.GetCauseEntree("N").Libelle)
        Assert.True(CauseEntree.CauseEntreeExists("A"))
        ' Unknown codes give Nothing, and the Exists functions return False for them.
        Assert.Null(CauseEntree.GetCauseEntree("ZZ"))
        Assert.Equal("Boucherie", CauseSortie.GetCauseSortie("B").Libelle)
        Assert.False(CauseSortie.CauseSortieExists("ZZ"))
        Dim achat = CauseEntree.GetCauseEntree("A"), vente = CauseSortie.GetCauseSortie("V")
        achat.Reload()
        vente.Reload()
        ' The identity is the code followed by the label in brackets, and it stays so after
        ' Reload.
        Assert.Equal("A (Achat)", achat.IdentiteEntiteMetier)
        Assert.Equal("V (Vente)", vente.IdentiteEntiteMetier)
    End Sub

    <Fact>
    Public Sub MvtVosgienne_DUnBovinEtDUnCheptel()
        Db.Connecter()
        Dim bov = Db.NouveauNumero(), chept = Db.NouveauNumero(), ailleurs = Db.NouveauNumero()
        ' The animal leaves 'ailleurs' by sale on 2020-06-01 and on the same day enters 'chept',
        ' bought from a seller 'MARCHAND' whose herd is 'ailleurs'.
        Db.Ede("INSERT INTO belterex.RVG_IPGMOU (COPAIP, NUNATI, COPACH, CHEIPG, DAENCH, CAENTR, DASORT, CASORT, COOVEN, COPAVE, NUCHVE) VALUES
                ('FR', $1, 'FR', $2, '2018-01-01', 'N', '2020-06-01', 'V', NULL, NULL, NULL), ('FR', $1, 'FR', $3, '2020-06-01', 'A', NULL, NULL, 'MARCHAND', 'FR', $2)",
               bov, ailleurs, chept)

        Dim mvts = MvtVosgienneCollection.LoadFromBovin(New IdentifiantBovin("FR", bov))
        ' The movements of one animal come back in entry order.
        Assert.Equal({ailleurs, chept}, mvts.Select(Function(m) m.NumeroCheptel.Numero).ToArray())
        Assert.Equal(New DateOnly(2020, 6, 1), mvts(0).DateSortie)
        Dim entree = Assert.Single(MvtVosgienneCollection.LoadFromCheptel(New IdentifiantCheptel("FR", chept)))
        Assert.Equal("MARCHAND", entree.LibelleVendeur)
        Assert.Equal(ailleurs, entree.NumeroCheptelVendeur.Numero)
        ' On 2019-01-01 the animal was in 'ailleurs'; by 2021-01-01 it had left, so nothing is
        ' returned.
        Assert.Single(MvtVosgienneCollection.LoadFromCheptel(New IdentifiantCheptel("FR", ailleurs), New DateOnly(2019, 1, 1)))
        Assert.Empty(MvtVosgienneCollection.LoadFromCheptel(New IdentifiantCheptel("FR", ailleurs), New DateOnly(2021, 1, 1)))
    End Sub

End Class
