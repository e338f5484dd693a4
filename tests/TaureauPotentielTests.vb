Imports Lordaren.Elevage.Objets.Belterex
Imports Lordaren.Elevage.Objets.Belterex.Statistiques
Imports Xunit

Public Class TaureauPotentielTests

    <Fact>
    Public Sub TaureauxPotentiels_DUnCheptelEtLeurCategorie()
        Db.Connecter()
        ' Each bull, and the herd, gets its own number from Db.NouveauNumero.
        Dim chept = Db.NouveauNumero(), adn = Db.NouveauNumero(), pere = Db.NouveauNumero(), male = Db.NouveauNumero(), lesDeux = Db.NouveauNumero()
        ' All four bulls are in the same herd. adn has a genetic reference (G1) and no
        ' descendants, so it is AdnConnu. pere has 3 IPG descendants and no reference, so it is
        ' Taureau. male has neither, so it is Male. lesDeux has 2 CPB descendants and reference
        ' G2, and is still AdnConnu, so a genetic reference wins over descendants.
        Db.Ede("INSERT INTO stats.TAUREAUX_POTENTIELS (CpBovin, NumBovin, CpCheptelPresence, NumCheptelPresence, Nom, DtNaissance, TyRaSujet,
                NbDescendantsCPB, NbDescendantsIPG, DernRefGen, DernDateRefGen) VALUES
                ('FR', $1, 'FR', $5, 'ADN', '2021-01-01', 'T1', 0, 0, 'G1', '2022-02-02'), ('FR', $2, 'FR', $5, NULL, '2018-01-01', 'T1', 0, 3, NULL, NULL),
                ('FR', $3, 'FR', $5, NULL, '2023-01-01', 'T1', 0, 0, NULL, NULL), ('FR', $4, 'FR', $5, NULL, '2017-01-01', 'T1', 2, 0, 'G2', '2020-01-01')",
               adn, pere, male, lesDeux, chept)
        Dim herd As New IdentifiantCheptel("FR", chept)

        Dim categories = TaureauPotentielCollection.Load(herd).ToDictionary(Function(t) t.NumeroBovin.NumeroNational, Function(t) t.Categorie)
        Assert.Equal(4, categories.Count)
        Assert.Equal(TypeTaureauPotentiel.AdnConnu, categories(adn))
        Assert.Equal(TypeTaureauPotentiel.Taureau, categories(pere))
        Assert.Equal(TypeTaureauPotentiel.Male, categories(male))
        Assert.Equal(TypeTaureauPotentiel.AdnConnu, categories(lesDeux))
        ' A bull is looked up by bull and herd together. The same bull asked for in another herd
        ' gives Nothing.
        Dim taureau = TaureauPotentiel.Load(New IdentifiantBovin("FR", adn), herd)
        Assert.Equal("ADN", taureau.Nom)
        Assert.Equal(#2022-02-02#, taureau.DateDerniereReferenceGenetique)
        Assert.Null(TaureauPotentiel.Load(New IdentifiantBovin("FR", adn), New IdentifiantCheptel("FR", Db.NouveauNumero())))
    End Sub

End Class
