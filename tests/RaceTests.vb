Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

''' <summary>
''' The breed list is read once per process, so the test breeds T1 and T2 are put in by Db before
''' any test reads it.
''' </summary>
Public Class RaceTests

    <Fact>
    Public Sub GetRace_TrouveUneRaceEtRaceExists()
        ' GetRace returns Nothing, without throwing, both for a code with no row ("ZZ") and for an
        ' empty code. RaceExists gives False for unknown codes, so callers can check a code before
        ' they read it.
        Db.Connecter()
        Dim t1 = Race.GetRace("T1")
        Assert.Equal("Race T1", t1.Libelle)
        Assert.Equal(TypeProduction.Viande, t1.TypeProductionSig)
        Assert.Equal(283S, t1.DureeGestation)
        Assert.True(Race.RaceExists("T2"))
        Assert.False(Race.RaceExists("ZZ"))
        Assert.False(Race.RaceExists("XX"))
        Assert.Null(Race.GetRace("ZZ"))
        Assert.Null(Race.GetRace(String.Empty))
    End Sub

    <Fact>
    Public Sub RaceCollection_AvecEtSansToutesRaces()
        Db.Connecter()
        ' Load() and Load(True) read the same breeds. The True flag only adds one pseudo-breed,
        ' flagged EstToutesRaces and labelled "[Toutes races]", at index 0, so the two counts
        ' differ by exactly one.
        Dim sans = RaceCollection.Load()
        Dim avec = RaceCollection.Load(True)
        Assert.Contains(sans, Function(r) r.CodeRace = "T1")
        Assert.DoesNotContain(sans, Function(r) r.EstToutesRaces)
        Assert.True(avec(0).EstToutesRaces)
        Assert.Equal("[Toutes races]", avec(0).Libelle)
        Assert.Equal(sans.Count + 1, avec.Count)
    End Sub

    <Fact>
    Public Sub Load_AvecUnGestionnaireRecoitLesEvenements()
        Db.Connecter()
        Dim messages As New List(Of String)
        ' A handler passed to Load is given progress messages of the form "Race n/...".
        Dim col = RaceCollection.Load(Sub(sender, e) messages.Add(e.Message))
        Assert.NotEmpty(messages)
        Assert.Contains(messages, Function(m) m.StartsWith("Race 1/"))
        ' Loading again without a handler adds no messages, so the handler is tied to that one
        ' call. The second load still returns as many breeds as the first.
        Dim apres = messages.Count
        Assert.Equal(col.Count, RaceCollection.Load().Count)
        Assert.Equal(apres, messages.Count)
    End Sub

End Class
