Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class LactationTests

    ''' <summary>
    ''' Values depend on nuLact so each lactation can be told apart: LaToLa is 9000 plus the number
    ''' and calving falls on 1 March of 2019 plus the number, so lactation 2 has 9002 and calves on
    ''' 2021-03-01. The department is always '68'.
    ''' </summary>
    Private Shared Sub InsererLactation(table As String, bovin As String, nuLact As Short, tp305 As Short?, Optional cheptel As String = Nothing)
        Db.Ede("INSERT INTO belterex." & table & " (Pays, Bovin, NuLact, NomBovi, Race, LaToLa, LA305L, TP305L, Velage, Cheptel, Departement)
                VALUES ('FR', $1, $2, 'LA VACHE', 'T2', 9000 + $2, 8000, $3, make_date(2019 + $2, 3, 1), $4, '68')", bovin, nuLact, tp305, cheptel)
    End Sub

    <Fact>
    Public Sub Lactations_DUneVacheEtDUneVosgienne()
        Db.Connecter()
        Dim vache = Db.NouveauNumero(), vosgienne = Db.NouveauNumero(), chept = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance) VALUES ('FR', $1, 'F', '2017-01-01')", vache)
        Db.Ede("INSERT INTO belterex.RVG_BOVIDE (COPAIP, NUNATI, SEXBOV, DANAIS) VALUES ('FR', $1, 'F', '2017-01-01')", vosgienne)
        InsererLactation("CL_LACT", vache, 1, 310)
        InsererLactation("CL_LACT", vache, 2, 320, chept)
        ' The Vosgienne lactation has no TP305L value and no herd.
        InsererLactation("RVG_LACT", vosgienne, 1, Nothing)

        Dim lact = Lactation.Load(New IdentifiantBovin("FR", vache), 2)
        Assert.Equal("LA VACHE", lact.NomBovin)
        Assert.Equal("T2", lact.Race.CodeRace)
        Assert.Equal(9002, lact.BrutLait)
        Assert.Equal(8000, lact.Ref305Lait)
        Assert.Equal(CShort(336), lact.Ref305TA)
        Assert.Equal(New DateOnly(2021, 3, 1), lact.DateVelage)
        ' NumeroCheptel prints as the country code followed by the herd number.
        Assert.Equal("FR" & chept, lact.NumeroCheptel.ToString)
        ' Department code '68' maps to Departement.Haut_Rhin.
        Assert.Equal(Departement.Haut_Rhin, lact.Departement)
        ' Lactations come back in the order of their numbers.
        Assert.Equal(New Byte() {1, 2}, LactationCollection.Load(New IdentifiantBovin("FR", vache)).Select(Function(l) l.NumLactation))
        Assert.Equal(2, Bovin.Load(New IdentifiantBovin("FR", vache)).Lactations.Count)
        Assert.Null(Lactation.Load(New IdentifiantBovin("FR", vache), 3))
        Dim vosg = LactationVosgienne.Load(New IdentifiantBovin("FR", vosgienne), 1)
        ' A NULL TP305L reads as 0 and a NULL herd as Nothing.
        Assert.Equal(CShort(0), vosg.Ref305TA)
        Assert.Null(vosg.NumeroCheptel)
        Assert.Single(LactationVosgienneCollection.Load(New IdentifiantBovin("FR", vosgienne)))
        Assert.Single(BovinVosgienne.Load(New IdentifiantBovin("FR", vosgienne)).Lactations)
    End Sub

    <Fact>
    Public Sub ObservationsLaitieres_ParControleParDateParBovinEtParLactation()
        Db.Connecter()
        Dim vache = Db.NouveauNumero()
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance) VALUES ('FR', $1, 'F', '2017-01-01')", vache)
        InsererLactation("CL_LACT", vache, 1, 310)
        ' The cow has two controls in lactation 1 and one in lactation 2; the second control has a
        ' NULL Cellule.
        Db.Ede("INSERT INTO belterex.CL_OBSV (Bovin, NuLact, NuCont, DaPaUL, EtFeOb, Lai24H, TB, TP, Cellule, UL, Race, Cheptel, Departement) VALUES
                ($1, 1, 1, '2020-04-01', 'L', 310, 41, 33, 120, 'U1', 'T1', '67001', '67'), ($1, 1, 2, '2020-05-02', 'L', 295, 40, 34, NULL, 'U1', 'T1', '67001', '67'),
                ($1, 2, 1, '2021-04-03', 'L', 330, 39, 32, 90, 'U1', 'T1', '67001', '67')", vache)
        Dim id As New IdentifiantBovin("FR", vache)

        ' The keys are bovine number, lactation number and control number.
        Dim obs = ObservationLaitiere.Load(vache, 1, 2)
        Assert.Equal(New DateOnly(2020, 5, 2), obs.DateControle)
        Assert.Equal(CShort(295), obs.Lait)
        ' The NULL Cellule reads as 0.
        Assert.Equal(CShort(0), obs.Cellule)
        Assert.Equal("FR67001", obs.NumeroCheptel.ToString)
        ' A control can also be found by its date within the lactation.
        Assert.Equal(CByte(1), ObservationLaitiere.Load(vache, 2, New DateOnly(2021, 4, 3)).NumControle)
        Assert.Equal(3, ObservationLaitiereCollection.Load(id).Count)
        Assert.Equal(3, Bovin.Load(id).ObservationsLaitieres.Count)
        ' The observations of lactation 1 hold only its own two controls, in control order.
        Assert.Equal(New Byte() {1, 2}, Lactation.Load(id, 1).Observations.Select(Function(o) o.NumControle))
        ' There is no third control in lactation 1, so Nothing is returned.
        Assert.Null(ObservationLaitiere.Load(vache, 1, 3))
    End Sub

End Class
