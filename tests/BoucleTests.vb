Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class BoucleTests

    ''' <summary>
    ''' Writes one tag order row for a herd. The command date also fills TDaUtil. TypeBoucle is 'R'
    ''' followed by TypeBou, so type "1" comes back as the TypeRepere "R1" checked below. CodUtil
    ''' defaults to 0, the value the availability test gives its unused tags.
    ''' </summary>
    Private Shared Sub InsererSkb(cheptel As String, typeBou As String, electro As String, commande As Date,
                                  Optional codUtil As Integer = 0, Optional attribution As Date? = Nothing,
                                  Optional bovin As String = Nothing, Optional cpBovin As String = Nothing)
        Db.Ede("INSERT INTO belterex.SKB (Cheptel, TypeBou, Electro, TDComm, CodUtil, TDAttribution, Bovin, CpBovin, TDaUtil, TypeBoucle)
                VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $4, 'R' || $2)",
               cheptel, typeBou, electro, commande, codUtil, attribution, bovin, cpBovin)
    End Sub

    Private Shared Sub InsererRepoc(cheptel As String, num As String, tyComm As String, ssTyCo As String, saisie As Date)
        Db.Ede("INSERT INTO belterex.REPOC (FicFab, CpRep, NumRep, CpCheptel, Cheptel, TyComm, SsTyCo, TypRep, CodCoul, CoPaMa, CodPdt, LibPdt, TDSaisie)
                VALUES ('F1', 'FR', $2, 'FR', $1, $3, $4, 'B', 'J', 'M', 'P1', 'Boucle ' || $3 || $4, $5)",
               cheptel, num, tyComm, ssTyCo, saisie)
    End Sub

    ''' <summary>
    ''' NextInt64 excludes its upper bound, so the result lies between 10000000000 and 99999999998
    ''' and always has eleven digits; the six-plus-five split in the formatting assertions relies on
    ''' that.
    ''' </summary>
    Private Shared Function NumeroRepere() As String
        Return Random.Shared.NextInt64(10000000000L, 99999999999L).ToString()
    End Function

    <Fact>
    Public Sub ListesElecEtConv_EntreDeuxDates_EtDateDuFichier()
        Db.Connecter()
        Dim chept = Db.NouveauNumero(), veau = Db.NouveauNumero()
        ' Of these five rows, only the first two are electronic tags ordered in 2024 for this
        ' herd. The third has no electronic type and is the single conventional one, the 2023 row
        ' falls before the range, and the 2090 row belongs to another herd.
        InsererSkb(chept, "1", "TR", #2024-03-01#, bovin:=veau, cpBovin:="FR")
        InsererSkb(chept, "2", "FD", #2024-03-05#)
        InsererSkb(chept, "1", Nothing, #2024-03-02#, bovin:=veau)
        InsererSkb(chept, "1", "TR", #2023-01-01#)
        InsererSkb(Db.NouveauNumero(), "1", "TR", #2090-01-01#)
        Dim id As New IdentifiantCheptel("FR", chept)

        ' An empty string and Nothing for the two filters both mean no filter: the TR and FD rows
        ' come back, while the row without an electronic type stays out.
        Dim elec = BoucleBovinCollection.LoadElec(id, New DateOnly(2024, 1, 1), New DateOnly(2024, 12, 31), "", Nothing)
        Assert.Equal(2, elec.Count)
        Dim tr = Assert.Single(BoucleBovinCollection.LoadElec(id, New DateOnly(2024, 1, 1), New DateOnly(2024, 12, 31), Nothing, "TR"))
        Assert.Equal("FR" & veau, tr.Bovin.ToString())
        Assert.Equal(New DateOnly(2024, 3, 1), tr.DateCommande)
        Assert.Equal("R1", tr.TypeRepere)
        ' The conventional row was inserted without cpBovin, so its animal's country code reads as
        ' an empty string rather than failing.
        Dim conv = Assert.Single(BoucleBovinCollection.LoadConv(id, New DateOnly(2024, 1, 1), New DateOnly(2024, 12, 31), ""))
        Assert.Equal("1", conv.TypeBoucle)
        Assert.Equal("", conv.Bovin.CodePays)
        Assert.Equal(chept, conv.NumeroCheptelDet.Numero)
        ' The file date is read across all herds, so it must equal the 2090 command date of the
        ' other herd, later than any command date the other tests insert.
        Assert.Equal(New DateOnly(2090, 1, 1), BoucleBovin.DateChargementFichier)
    End Sub

    <Fact>
    Public Sub BouclesNaissance_ParAnimalDisponibiliteEtDateDAttribution()
        Db.Connecter()
        Dim chept = Db.NouveauNumero(), veau = Db.NouveauNumero(), autre = Db.NouveauNumero()
        ' Four rows: a type-4 tag used by veau (CodUtil 1), two unused type-4 tags attributed
        ' three years and one year ago, and a type-1 tag given to autre.
        InsererSkb(chept, "4", Nothing, #2020-01-01#, 1, Date.Today, veau, "FR")
        InsererSkb(chept, "4", Nothing, #2020-01-01#, 0, Date.Today.AddYears(-3))
        InsererSkb(chept, "4", Nothing, #2020-01-01#, 0, Date.Today.AddYears(-1))
        InsererSkb(chept, "1", Nothing, #2020-01-01#, 0, Date.Today, autre, "FR")
        ' Typing aucune as DateOnly? makes Nothing select the date-bounded overload of Load rather
        ' than the boolean one.
        Dim id As New IdentifiantCheptel("FR", chept), aucune As DateOnly? = Nothing

        Dim bouc = BoucleNaissBovin.Load(New IdentifiantBovin("FR", veau))
        Assert.Equal(UtilisationBoucleBovin.Utilise, bouc.CodeUtilisation)
        ' The tag of autre is type 1, not a type-4 birth tag, so no birth tag is found for that
        ' animal.
        Assert.Null(BoucleNaissBovin.Load(New IdentifiantBovin("FR", autre)))
        ' Available tags only: the two unused ones, of which the one attributed three years ago is
        ' the single tag older than two years; neither carries an animal.
        Dim dispo = BoucleNaissBovinCollection.Load(id, True, False)
        Assert.Equal(2, dispo.Count)
        Assert.Equal(1, dispo.NombreBouclesPlus2Ans)
        Assert.All(dispo, Sub(b) Assert.Null(b.Bovin))
        Assert.Equal(veau, Assert.Single(BoucleNaissBovinCollection.Load(id, False, True)).Bovin.NumeroNational)
        ' Without date bounds only the used tag comes back; a start two years back adds the tag
        ' attributed a year ago but still leaves out the three-year-old one.
        Assert.Equal(veau, Assert.Single(BoucleNaissBovinCollection.Load(id, aucune, aucune)).Bovin.NumeroNational)
        Assert.Equal(2, BoucleNaissBovinCollection.Load(id, DateOnly.FromDateTime(Date.Today.AddYears(-2)), aucune).Count)
    End Sub

    <Fact>
    Public Sub Bilans_BouclesElecEtConvCommandeesEntreDeuxDates()
        Db.Connecter()
        Dim chept = Db.NouveauNumero()
        ' Three electronic orders in 2024 (two TR, one FD), one conventional type-2 order in 2024
        ' and one in 2025, past the period.
        InsererSkb(chept, "1", "TR", #2024-05-01#)
        InsererSkb(chept, "1", "TR", #2024-05-02#)
        InsererSkb(chept, "1", "FD", #2024-05-03#)
        InsererSkb(chept, "2", Nothing, #2024-05-04#)
        InsererSkb(chept, "2", Nothing, #2025-05-04#)
        Dim debut As New DateOnly(2024, 1, 1), fin As New DateOnly(2024, 12, 31)

        ' The bilan covers every herd, so its lines are narrowed to this herd before counting per
        ' electronic type.
        Dim elec = BilanBoucleBovinCollection.LoadBilanElec(debut, fin, Nothing).Where(Function(b) b.NumeroCheptel.Numero = chept).ToList()
        Assert.Equal(2, elec.Count)
        Assert.Equal(2, elec.Single(Function(b) b.TypeElectronique = "TR").NombreBoucles)
        Assert.Equal(1, elec.Single(Function(b) b.TypeElectronique = "FD").NombreBoucles)
        Dim conv = Assert.Single(BilanBoucleBovinCollection.LoadBilanConv(debut, fin, "").Where(Function(b) b.NumeroCheptel.Numero = chept))
        Assert.Equal("2", conv.TypeBoucle)
        Assert.Equal(1, conv.NombreBoucles)
    End Sub

    <Fact>
    Public Sub BouclesOvinCaprin_ParCle_SansFichierFabricant_StockEtI1Seuls()
        Db.Connecter()
        Dim chept = Db.NouveauNumero(), paire = NumeroRepere(), seule = NumeroRepere()
        ' paire has both I1 and I2 rows, seule has I1 and R1, and a further I1 tag dated 2023
        ' falls outside the 2024 period.
        InsererRepoc(chept, paire, "I", "1", #2024-02-01#)
        InsererRepoc(chept, paire, "I", "2", #2024-02-01#)
        InsererRepoc(chept, seule, "I", "1", #2024-02-10#)
        InsererRepoc(chept, seule, "R", "1", #2024-02-01#)
        InsererRepoc(chept, NumeroRepere(), "I", "1", #2023-02-10#)
        Dim id As New IdentifiantCheptel("FR", chept)
        Dim debut As New DateOnly(2024, 1, 1), fin As New DateOnly(2024, 12, 31)

        ' The fifth argument is the manufacturer file; the rows were inserted with F1, so asking
        ' for F2 finds nothing.
        Dim bouc = BoucleOvinCaprin.Load("FR", paire, "I", "1", "F1")
        Assert.Equal("Boucle I1", bouc.LibProduit)
        ' The eleven-digit repère is shown as country, first six digits and last five, the last
        ' five also being NumOrdre.
        Assert.Equal("FR " & paire.Substring(0, 6) & " " & paire.Substring(6), bouc.NumRepereFormatted)
        Assert.Equal(paire.Substring(6), bouc.NumOrdre)
        ' HasDeuxiemeRepere is True when an I2 row exists for the same repère, False for an I1
        ' without one, and UseDefault for an R order; order type C is rejected with
        ' ArgumentException.
        Assert.Equal(TriState.True, bouc.HasDeuxiemeRepere)
        Assert.Null(BoucleOvinCaprin.Load("FR", paire, "I", "1", "F2"))
        Assert.Equal(TriState.False, BoucleOvinCaprin.Load("FR", seule, "I", "1").HasDeuxiemeRepere)
        Assert.Equal(TriState.UseDefault, BoucleOvinCaprin.Load("FR", seule, "R", "1").HasDeuxiemeRepere)
        Assert.Throws(Of ArgumentException)(Function() BoucleOvinCaprin.Load("FR", seule, "C", "1"))
        ' The herd list for I1 has no date filter and so includes the 2023 tag: three rows.
        Assert.Equal(3, BoucleOvinCaprinCollection.Load(id, "I", "1").Count)
        ' Only seule is an I1 alone in 2024: paire also has an I2, and the third tag dates from
        ' 2023. The count method agrees with the list.
        Assert.Equal(seule, Assert.Single(BoucleOvinCaprinCollection.LoadUniquementI1(id, debut, fin)).NumRepere)
        Assert.Equal(1, BoucleOvinCaprinCollection.GetCountUniquementI1(id, debut, fin))
    End Sub

    <Fact>
    Public Sub LignesCdeOvinCaprin_CompteDUnProduitSurUnePeriodeDansUnDepartement()
        Db.Connecter()
        ' All of this test's rows share one fresh product label, which keeps any other row out of
        ' the count.
        Dim produit = Db.NouveauNumero()
        For Each l In {("67" & Db.NouveauNumero(), #2024-04-01#), ("67" & Db.NouveauNumero(), #2024-04-30#),
                       ("68" & Db.NouveauNumero(), #2024-04-10#), ("67" & Db.NouveauNumero(), #2024-06-01#)}
            Db.Ede("INSERT INTO belterex.COMOC (CpCheptel, Cheptel, FicFab, LibPdt, TDSaisie) VALUES ('FR', $1, 'F1', $2, $3)", l.Item1, produit, l.Item2)
        Next

        ' Both period bounds are inclusive, taking the 1 and 30 April rows. The herd starting with
        ' 68 is outside Departement.Bas_Rhin, and the June row is out of range, giving 2.
        Assert.Equal(2, LigneCdeOvinCaprinCollection.GetCountProduitPeriode(produit, New DateOnly(2024, 4, 1), New DateOnly(2024, 4, 30), Departement.Bas_Rhin))
    End Sub

End Class
