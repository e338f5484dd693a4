Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class GenealogieTests

    <Fact>
    Public Sub Bovin_Genealogie_LitParentsGrandPereEtMerePorteuse()
        Db.Connecter()
        Dim veau = Db.NouveauNumero(), mere = Db.NouveauNumero(), pere = Db.NouveauNumero(), gpm = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance) VALUES ('FR', $1, 'F', '2022-01-01')", veau)
        ' Nom and NomGrandPereMaternel are stored with surrounding spaces, RacMerePor differs from
        ' Race, and CTranspl holds 'O'; the assertions below check how each of these is read.
        Db.Ede("INSERT INTO belterex.GEN (CpBovin, Bovin, Race, CPNumMere, NumMere, CPNumPere, NumPere, Nom, NomMere, NomPere,
                CPGPM, NumGPM, NomGPM, RacMerePor, RacPere, CTranspl) VALUES
                ('FR', $1, 'T1', 'FR', $2, 'FR', $3, ' VEAU ', 'MERE', 'PERE', 'FR', $4, ' GRANDPERE ', 'T2', 'T1', 'O')",
               veau, mere, pere, gpm)

        Dim gen = Bovin.Load(New IdentifiantBovin("FR", veau)).Genealogie
        Assert.Equal(mere, gen.MereGenetique.NumeroNational)
        Assert.Equal(pere, gen.PereGenetique.NumeroNational)
        Assert.Equal("MERE", gen.NomMereGenetique)
        ' The padded ' VEAU ' reads back trimmed, as does ' GRANDPERE ' below.
        Assert.Equal("VEAU", gen.Nom)
        Assert.Equal(gpm, gen.GrandPereMaternel.NumeroNational)
        Assert.Equal("GRANDPERE", gen.NomGrandPereMaternel)
        Assert.Equal("T1", gen.RacePere.CodeRace)
        ' The 'O' in CTranspl reads as True.
        Assert.True(gen.Transplantation)
        ' RaceMere comes from RacMerePor ('T2'), not from the calf's own Race ('T1').
        Assert.Equal("T2", gen.RaceMere.CodeRace)
        ' An animal with no GEN row gives Nothing rather than an empty genealogy.
        Assert.Null(Genealogie.Load(New IdentifiantBovin("FR", Db.NouveauNumero())))
    End Sub

    <Fact>
    Public Sub BovinVosgienne_Genealogie_PrendLesNomsDesAnimauxApparentes()
        Db.Connecter()
        Dim veau = Db.NouveauNumero(), mere = Db.NouveauNumero(), pere = Db.NouveauNumero(), gpm = Db.NouveauNumero()
        ' Calf and sire are Vosgienne animals with their names in RVG_BOVIDE; the dam and her own
        ' sire live in the standard BOV and GEN tables.
        Db.Ede("INSERT INTO belterex.RVG_BOVIDE (COPAIP, NUNATI, SEXBOV, NOBOVI, DANAIS) VALUES ('FR', $1, 'F', 'VOSGE', '2022-01-01'), ('FR', $2, 'M', 'TAUREAU', '2015-01-01')", veau, pere)
        ' The RVG_BOVIGE row holds only numbers and the breed, no names.
        Db.Ede("INSERT INTO belterex.RVG_BOVIGE (COPAIP, NUNATI, RAGENE, COPAME, NUMERE, COPAPE, NUPERE) VALUES ('FR', $1, 'T1', 'FR', $2, 'FR', $3)", veau, mere, pere)
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, Nom, DtNaissance) VALUES ('FR', $1, 'F', 'MAMAN', '2018-01-01'), ('FR', $2, 'M', 'PAPI', '2010-01-01')", mere, gpm)
        Db.Ede("INSERT INTO belterex.GEN (CpBovin, Bovin, Race, CPNumPere, NumPere) VALUES ('FR', $1, 'T2', 'FR', $2)", mere, gpm)

        ' Each name asserted below is read from the related animal's own row: the calf and sire
        ' from RVG_BOVIDE, the dam and grandsire from BOV, and the grandsire's number from the
        ' dam's GEN row.
        Dim gen = BovinVosgienne.Load(New IdentifiantBovin("FR", veau)).Genealogie
        Assert.Equal("VOSGE", gen.Nom)
        Assert.Equal("MAMAN", gen.NomMereGenetique)
        Assert.Equal("TAUREAU", gen.NomPereGenetique)
        Assert.Equal(gpm, gen.GrandPereMaternel.NumeroNational)
        Assert.Equal("PAPI", gen.NomGrandPereMaternel)
        Assert.Equal("T1", gen.RaceSujet.CodeRace)
    End Sub

End Class
