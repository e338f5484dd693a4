Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class MvtTests

    Private Shared Sub InsererMvt(bovin As String, chept As String, entree As Date, causeE As String, sortie As Date?, causeS As String,
                                  Optional sexe As String = "2", Optional naissance As Date = #2020-01-01#, Optional premVelage As Date? = Nothing)
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, CauseE, TDSortie, CauseS, Sexe, TDNais, DtPremVelage, Race)
                VALUES ('FR', $1, 'FR', $2, $3, $4, $5, $6, $7, $8, $9, 'T1')", bovin, chept, entree, causeE, sortie, causeS, sexe, naissance, premVelage)
    End Sub

    Private Shared Function Numeros(mvts As IEnumerable(Of BaseMouvement)) As String()
        Return mvts.Select(Function(m) m.NumeroBovin.NumeroNational).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub Mouvements_DUnBovinDUnCheptelEtDateDuFichier()
        Db.Connecter()
        Dim bov = Db.NouveauNumero(), autre = Db.NouveauNumero(), chept = Db.NouveauNumero(), ailleurs = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance) VALUES ('FR', $1, 'F', '2020-01-01')", bov)
        InsererMvt(bov, ailleurs, #2020-01-01#, "N", #2021-02-01#, "V")
        InsererMvt(bov, chept, #2021-02-01#, "A", Nothing, Nothing)
        InsererMvt(autre, chept, #2019-01-01#, "N", #2022-03-01#, "B", "1", #2019-01-01#)
        InsererMvt(Db.NouveauNumero(), Db.NouveauNumero(), #2099-12-31#, "N", Nothing, Nothing, naissance:=#2099-12-31#)
        Dim herd As New IdentifiantCheptel("FR", chept)

        Dim b = Bovin.Load(New IdentifiantBovin("FR", bov))
        Assert.Equal(2, b.Mouvements.Count)
        Assert.Equal(chept, b.MouvementCourant.NumeroCheptel.Numero)
        Assert.Equal("Achat", b.MouvementCourant.LibelleCauseEntree)
        Assert.Equal("Vente", MvtCollection.LoadFromBovin(New IdentifiantBovin("FR", bov))(0).LibelleCauseSortie)
        Dim tous = MvtCollection.LoadFromCheptel(herd)
        Assert.Equal({autre, bov}.OrderBy(Function(n) n), Numeros(tous))
        Assert.Equal(Sexe.Male, tous.Single(Function(m) m.NumeroBovin.NumeroNational = autre).Sexe)
        Assert.Equal({bov}, Numeros(MvtCollection.LoadFromCheptel(herd, New DateOnly(2023, 1, 1))))
        Assert.Equal({bov}, Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, New DateOnly(2023, 1, 1), TypeProduction.NonDefini, Sexe.Femelle, TypeAnimal.Genisse, 24, 48)))
        Assert.Equal(New DateOnly(2099, 12, 31), Mvt.DateChargementFichier)
    End Sub

    <Fact>
    Public Sub GroupeAge_VachesDuTypeDeProductionDansLesBornesDAge()
        Db.Connecter()
        Dim chept = Db.NouveauNumero(), vache = Db.NouveauNumero(), genisse = Db.NouveauNumero(), vieille = Db.NouveauNumero(), taureau = Db.NouveauNumero()
        InsererMvt(vache, chept, #2019-01-01#, "N", Nothing, Nothing, premVelage:=#2021-06-01#)
        InsererMvt(genisse, chept, #2019-01-01#, "N", Nothing, Nothing)
        InsererMvt(vieille, chept, #2012-01-01#, "N", Nothing, Nothing, naissance:=#2012-01-01#, premVelage:=#2014-06-01#)
        InsererMvt(taureau, chept, #2019-01-01#, "N", Nothing, Nothing, "1")
        Dim herd As New IdentifiantCheptel("FR", chept), dt As New DateOnly(2023, 1, 1)

        Assert.Equal({vache}, Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.Laitier, Sexe.NonDefini, TypeAnimal.Vache, 0, 60)))
        Assert.Empty(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.Viande, Sexe.NonDefini, TypeAnimal.Vache, 0, 60))
        Assert.Equal({genisse, taureau}.OrderBy(Function(n) n), Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.NonDefini, Sexe.NonDefini, TypeAnimal.Male, 0, 60)))
        Assert.Equal({taureau}, Numeros(MvtCollection.LoadFromCheptelGroupeAge(herd, dt, TypeProduction.NonDefini, Sexe.Male, TypeAnimal.Male, 0, 60)))
    End Sub

    <Fact>
    Public Sub Causes_LibellesEtCodesInconnus()
        Db.Connecter()
        Assert.Equal("Naissance", CauseEntree.GetCauseEntree("N").Libelle)
        Assert.True(CauseEntree.CauseEntreeExists("A"))
        Assert.Null(CauseEntree.GetCauseEntree("ZZ"))
        Assert.Equal("Boucherie", CauseSortie.GetCauseSortie("B").Libelle)
        Assert.False(CauseSortie.CauseSortieExists("ZZ"))
    End Sub

    <Fact>
    Public Sub MvtVosgienne_DUnBovinEtDUnCheptel()
        Db.Connecter()
        Dim bov = Db.NouveauNumero(), chept = Db.NouveauNumero(), ailleurs = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.RVG_IPGMOU (COPAIP, NUNATI, COPACH, CHEIPG, DAENCH, CAENTR, DASORT, CASORT, COOVEN, COPAVE, NUCHVE) VALUES
                ('FR', $1, 'FR', $2, '2018-01-01', 'N', '2020-06-01', 'V', NULL, NULL, NULL), ('FR', $1, 'FR', $3, '2020-06-01', 'A', NULL, NULL, 'MARCHAND', 'FR', $2)",
               bov, ailleurs, chept)

        Dim mvts = MvtVosgienneCollection.LoadFromBovin(New IdentifiantBovin("FR", bov))
        Assert.Equal({ailleurs, chept}, mvts.Select(Function(m) m.NumeroCheptel.Numero).ToArray())
        Assert.Equal(New DateOnly(2020, 6, 1), mvts(0).DateSortie)
        Dim entree = Assert.Single(MvtVosgienneCollection.LoadFromCheptel(New IdentifiantCheptel("FR", chept)))
        Assert.Equal("MARCHAND", entree.LibelleVendeur)
        Assert.Equal(ailleurs, entree.NumeroCheptelVendeur.Numero)
        Assert.Single(MvtVosgienneCollection.LoadFromCheptel(New IdentifiantCheptel("FR", ailleurs), New DateOnly(2019, 1, 1)))
        Assert.Empty(MvtVosgienneCollection.LoadFromCheptel(New IdentifiantCheptel("FR", ailleurs), New DateOnly(2021, 1, 1)))
    End Sub

End Class
