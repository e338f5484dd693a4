Imports Lordaren.Elevage.Objets.MajIC
Imports Xunit

Public Class MajICTests

    ''' <summary>A key no other test uses, for the serial columns of progs.</summary>
    Private Shared Function NouvelId() As Integer
        ' The first seven hexadecimal digits are at most 0x0FFFFFFF (268,435,455), so the id
        ' always fits a positive Int32; for example "00001f4" gives 500.
        Return Convert.ToInt32(Db.NouveauNumero().Substring(0, 7), 16)
    End Function

    ''' <summary>A two-character programme code (CdProg is Char(2)); hexadecimal, so never NX or ZZ.</summary>
    Private Shared Function NouveauProgramme() As String
        ' Two hexadecimal characters allow only 256 codes, so the same code can come back between
        ' runs.
        Return Db.NouveauNumero().Substring(0, 2).ToUpperInvariant()
    End Function

    Private Shared Function InsererElement(titre As String) As Integer
        Dim id = NouvelId()
        Db.Ede("INSERT INTO progs.MAJIC_ELEMENTS (IdElement, TypePanel, TitreElement, NumColonne, NumLigne) VALUES ($1, 2, $2, 1, 1)", id, titre)
        Return id
    End Function

    Private Shared Function InsererTable(cdElement As Integer, titre As String) As Integer
        Dim id = NouvelId()
        ' The local table name is 'IC_' plus the title, ModeEffacement 3 reads as EffacementParSql
        ' with its condition, and both procedures sit in the BelterexCpb base, so their full names
        ' read as 'BelterexCpb.public...'.
        Db.Ede("INSERT INTO progs.MAJIC_TABLES (IdTable, CdElement, TitreTable, NomTableLocale, ModeEffacement, SqlEffacement, DtMaj, NbEnr, BDLocale, ProcChargement, ProcDebut)
                VALUES ($1, $2, $3, 'IC_' || $3, 3, 'Annee < 2020', $4, 12, 'BelterexCpb', 'public.sp_SPTBCH_a', 'public.sp_SPTBBE_a')", id, cdElement, titre, #2024-05-06 07:08:09#)
        Return id
    End Function

    Private Shared Function InsererInstruction(cdTable As Integer, ordre As Integer, departement As String, timeOut As Integer) As Integer
        Dim id = NouvelId()
        ' CdConnexion 7 reads as ConnexionRechargement.ICMirroir, the SQL text is 'SELECT ' plus
        ' the order, and AvecDepartement is true only when a department is passed; the ::text cast
        ' gives the NULL parameter a type so IS NOT NULL can be evaluated.
        Db.Ede("INSERT INTO progs.MAJIC_INSTRUCTIONSQL (IdInstructionSql, CdTable, CdConnexion, SqlText, Ordre, AvecDepartement, Departement, TimeOut)
                VALUES ($1, $2, 7, 'SELECT ' || $3, $3, $4::text IS NOT NULL, $4, $5)", id, cdTable, ordre, departement, timeOut)
        Return id
    End Function

    Private Shared Sub InsererLigne(cdProg As String, cdElement As Integer)
        Db.Ede("INSERT INTO progs.MAJIC_PROG (CdProg, CdElement) VALUES ($1, $2)", cdProg, cdElement)
    End Sub

    ''' <summary>Saves the entity, which must refuse, and gives the warning it showed.</summary>
    Private Shared Function Refus(entite As GallaTor.Objets.Core.UpdatableDataEntity) As String
        ' A refused save writes its warning to Console.Error, so the warning is captured in a
        ' StringWriter; the Finally block restores the previous writer even when the assertion
        ' fails.
        Dim sortie As New IO.StringWriter, avant = Console.Error
        Console.SetError(sortie)
        Try
            Assert.False(entite.SaveToDatabase())
        Finally
            Console.SetError(avant)
        End Try
        Dim texte = sortie.ToString().Trim()
        ' Only the text after the first " : " is kept, which drops the prefix written before the
        ' message.
        Return texte.Substring(texte.IndexOf(" : ") + 3)
    End Function

    <Fact>
    Public Sub Element_LoadEtElementCollection()
        Db.Connecter()
        Dim id = NouvelId(), autre = InsererElement("Cheptels")
        ' This element sets every optional column. TpsExec of 900,000,000 ticks is 90 seconds,
        ' which reads as "00:01:30", and ModeRechargement 2 reads as ParLotNonTransactionnel.
        Db.Ede("INSERT INTO progs.MAJIC_ELEMENTS (IdElement, TypePanel, TitreLabel, TitreElement, NumColonne, NumLigne, Description, DtMaj, NbEnr, TpsExec,
                ModeRechargement, BDProcDebut, ProcDebut, BDProcFin, ProcFin) VALUES ($1, 1, 'Bovins', 'BOV', 2, 3, 'Nuit', $2, 40, 900000000, 2, 'BelterexIpg', 'public.sp_SPGLBE_a', NULL, 'public.sp_SPGLAF_a')",
               id, #2024-01-02 03:04:05#)

        Dim elt = Element.Load(id)
        ' With TitreLabel set, Titre reads 'Bovins' from it rather than 'BOV' from TitreElement;
        ' the element that has only TitreElement reads that value instead.
        Assert.Equal("Bovins", elt.Titre)
        Assert.Equal(TypePanel.Titre, elt.TypePanel)
        Assert.Equal(2, elt.NumColonne)
        Assert.Equal(3, elt.NumLigne)
        Assert.Equal("Nuit", elt.Description)
        Assert.Equal(#2024-01-02 03:04:05#, elt.DateMajOk)
        Assert.Equal(40, elt.NombreEnregristrements)
        Assert.Equal("00:01:30", elt.DureeExecution)
        Assert.Equal(ModeRechargement.ParLotNonTransactionnel, elt.ModeRechargement)
        Assert.Equal("BelterexIpg.public.sp_SPGLBE_a", elt.ProcGlobaleDebutFullName)
        ' A NULL BDProcFin leaves the end procedure empty.
        Assert.True(elt.ProcGlobaleFin.IsEmpty)

        Dim vide = Element.Load(autre)
        Assert.Equal("Cheptels", vide.Titre)
        ' Unset columns read as "N/A", Date.MinValue and ModeRechargement.NonDefini.
        Assert.Equal("N/A", vide.DureeExecution)
        Assert.Equal(Date.MinValue, vide.DateMajOk)
        Assert.Equal(ModeRechargement.NonDefini, vide.ModeRechargement)
        Assert.Null(Element.Load(NouvelId()))

        Dim tous = ElementCollection.Load()
        ' Rows from other tests share the table, so the check picks out this element by its id.
        Assert.Equal("Bovins", tous.Single(Function(e) e.IdElement = id).Titre)
        Assert.Contains(tous, Function(e) e.IdElement = autre)
    End Sub

    <Fact>
    Public Sub Table_EtSesInstructionsSql()
        Db.Connecter()
        Dim idElt = InsererElement("Bovins"), idTable = InsererTable(idElt, "BOV")
        ' The instructions are inserted in reverse order of Ordre, which shows the list is sorted
        ' by Ordre and not by insertion.
        Dim second = InsererInstruction(idTable, 2, "67", 5400), premier = InsererInstruction(idTable, 1, Nothing, 90)

        Dim tbl = Element.Load(idElt).Tables.Single()
        Assert.Equal(idTable, tbl.IdTable)
        Assert.Equal("BOV", tbl.TitreTable)
        Assert.Equal("IC_BOV", tbl.NomTableLocale)
        Assert.Equal(ModeEffacement.EffacementParSql, tbl.ModeEffacement)
        Assert.Equal("Annee < 2020", tbl.SqlEffacement)
        Assert.Equal("BelterexCpb.public.sp_SPTBCH_a", tbl.ProcChargementFullName)
        Assert.Equal("BelterexCpb.public.sp_SPTBBE_a", tbl.ProcDebut.Id)
        Assert.True(tbl.ProcFin.IsEmpty)
        ' The label joins the short date and the long time of DtMaj, both in the current culture.
        Assert.Equal(#2024-05-06#.ToShortDateString() & " " & #2024-05-06 07:08:09#.ToLongTimeString(), tbl.LibelleMajOk)
        Assert.Equal("12", tbl.LibelleNombreEnregristrements)
        ' TpsExec is never set on the table, so the duration reads "N/A".
        Assert.Equal("N/A", tbl.DureeExecution)
        Assert.Equal(idElt, tbl.Element.IdElement)
        Assert.Equal("IC_BOV", Table.Load(idTable).NomTableLocale)
        Assert.Contains(TableCollection.Load(), Function(t) t.IdTable = idTable)

        Assert.Equal({premier, second}, tbl.InstructionsSql.Select(Function(i) i.IdInstuctionSql))
        Dim instr = InstructionSql.Load(second)
        Assert.Equal(ConnexionRechargement.ICMirroir, instr.CodeConnexion)
        Assert.Equal("SELECT 2", instr.RequeteSql)
        Assert.True(instr.AvecDepartement)
        Assert.Equal("67", instr.Departement)
        ' TimeOut is in seconds: 5400 reads as "01:30:00" and 90 as "00:01:30".
        Assert.Equal("01:30:00", instr.TimeOutInfo)
        Assert.Equal("00:01:30", tbl.InstructionsSql(0).TimeOutInfo)
        Assert.Equal("N/A", instr.LibelleMajOk)
        Assert.Equal("N/A", instr.LibelleNombreEnregristrements)
        Assert.Equal(idTable, instr.Table.IdTable)
        Dim autreElt = InsererElement("Cheptels"), autreTable = InsererTable(autreElt, "CHE")
        ' Changing the key makes Table, and Element below, follow the new row, so the navigation
        ' does not keep the earlier target.
        instr.CodeTable = autreTable
        Assert.Equal(autreTable, instr.Table.IdTable)
        tbl.CodeElement = autreElt
        Assert.Equal(autreElt, tbl.Element.IdElement)
    End Sub

    <Fact>
    Public Sub Programmes_EtLeursLignes()
        Db.Connecter()
        Dim prog = NouveauProgramme()
        ' The upsert ensures that a code repeated from an earlier run still ends up with the
        ' 'Nuit' description.
        Db.Ede("INSERT INTO progs.MAJIC_PROG_REF (IdProg, Description) VALUES ($1, 'Nuit') ON CONFLICT (IdProg) DO UPDATE SET Description = 'Nuit'", prog)
        Dim e1 = InsererElement("Bovins"), e2 = InsererElement("Cheptels"), eNX = InsererElement("Chaque fois")
        InsererLigne(prog, e1)
        InsererLigne(prog, e2)
        ' Elements on the 'NX' line are included in a load only when asked for.
        InsererLigne("NX", eNX)

        Dim ref = RefProgramme.Load(prog)
        Assert.Equal("Nuit", ref.Description)
        ' '--' is not hexadecimal, so no test ever creates it.
        Assert.Null(RefProgramme.Load("--"))
        Assert.Contains(RefProgrammeCollection.Load(), Function(p) p.IdProgramme = prog)
        Assert.Equal("Nuit", RefProgrammeDictionary.Load()(prog).Description)

        ' False leaves out the 'NX' element and True adds it to the programme's own lines.
        Dim sansNX = ProgrammationCollection.Load(prog, False).Select(Function(l) l.CodeElement).ToList()
        Assert.Contains(e1, sansNX)
        Assert.Contains(e2, sansNX)
        Assert.DoesNotContain(eNX, sansNX)
        Assert.Contains(eNX, ProgrammationCollection.Load(prog, True).Select(Function(l) l.CodeElement))
        Assert.Equal("Cheptels", ref.Programmations.Single(Function(l) l.CodeElement = e2).Element.Titre)
        Dim ligne = Element.Load(e1).Programmations.Single()
        Assert.Equal(prog, ligne.CodeProgramme)
        Assert.Equal("Bovins", ligne.Element.Titre)
        ligne.CodeElement = e2
        Assert.Equal("Cheptels", ligne.Element.Titre)
    End Sub

    <Fact>
    Public Sub Programmation_EnregistreAjoutModificationSuppression()
        Db.Connecter()
        Dim prog = NouveauProgramme()
        Dim e1 = InsererElement("Bovins"), e2 = InsererElement("Cheptels")

        Dim ligne As New Programmation With {.CodeProgramme = prog, .CodeElement = e1}
        Assert.True(ligne.SaveToDatabase())
        ' The state is Clean after the insert, Modified after a key change, Clean again after the
        ' update, and Removed once a deleted line is saved.
        Assert.Equal(GallaTor.Objets.Core.DataState.Clean, ligne.DataState)
        ligne = Programmation.Load(e1, prog)
        Assert.Equal(prog, ligne.CodeProgramme)

        ligne.CodeElement = e2
        Assert.Equal(GallaTor.Objets.Core.DataState.Modified, ligne.DataState)
        Assert.True(ligne.SaveToDatabase())
        Assert.Equal(GallaTor.Objets.Core.DataState.Clean, ligne.DataState)
        Assert.NotNull(Programmation.Load(e2, prog))

        ligne.Delete()
        Assert.True(ligne.SaveToDatabase())
        Assert.Equal(GallaTor.Objets.Core.DataState.Removed, ligne.DataState)
        Assert.Null(Programmation.Load(e2, prog))

        ' Each missing key gives its own message, and the save returns False.
        Assert.Equal("Le code du programme est obligatoire !", Refus(New Programmation With {.CodeElement = e1}))
        Assert.Equal("Le code de l'élément rattaché est obligatoire !", Refus(New Programmation With {.CodeProgramme = prog}))
    End Sub

    <Fact>
    Public Sub Validations_ElementTableInstructionSql()
        Db.Connecter()
        ' Each block fixes one fault at a time, so the messages show the order in which the checks
        ' run; moving a check changes which message appears first.
        Dim elt As New Element
        Assert.Equal("Le titre de l'élément est obligatoire !", Refus(elt))
        elt.Titre = "Bovins"
        Assert.Equal("Le numéro de colonne est obligatoire !", Refus(elt))
        elt.NumColonne = 1
        Assert.Equal("Le numéro de ligne est obligatoire !", Refus(elt))

        Dim tbl As New Table
        Assert.Equal("Le code de l'élément rattaché est obligatoire !", Refus(tbl))
        ' Any non-zero code passes here, because the check is on presence only and nothing is
        ' saved.
        tbl.CodeElement = 1
        Assert.Equal("Le nom de la table est obligatoire !", Refus(tbl))
        tbl.TitreTable = "BOV"
        Assert.Equal("Le mode d'effacement doit être défini !", Refus(tbl))
        tbl.ModeEffacement = ModeEffacement.EffacementParSql
        Assert.StartsWith("Les conditions d'effacement de la table locale sont obligatoire si l'effacement de la table locale est réglé", Refus(tbl))
        ' A condition starting with DELETE, FROM or WHERE is refused; only the body of the WHERE
        ' clause is accepted.
        For Each clause In {"DELETE", "FROM", "WHERE"}
            tbl.SqlEffacement = clause & " Annee < 2020"
            Assert.StartsWith("Les conditions d'effacement doivent se limiter aux conditions de la clause 'WHERE'", Refus(tbl))
        Next
        tbl.SqlEffacement = "Annee < 2020"
        Assert.Equal("Le nom de la table locale est obligatoire !", Refus(tbl))
        tbl.NomTableLocale = "IC_BOV"
        Assert.Equal("La procédure de chargement obligatoire !", Refus(tbl))
        tbl.ProcChargementFullName = "BelterexCpb.public.sp_SPTBCH_a"
        ' The start procedure is in BelterexIpg while the load procedure is in BelterexCpb.
        tbl.ProcDebutFullName = "BelterexIpg.public.sp_SPTBBE_a"
        Assert.StartsWith("La procédure à traiter avant le chargement doit figurer dans la même base", Refus(tbl))
        ' Clearing the start procedure lets the end-procedure check be reached.
        tbl.ProcDebutFullName = Nothing
        tbl.ProcFinFullName = "BelterexIpg.public.sp_SPTBAF_a"
        Assert.StartsWith("La procédure à traiter après le chargement doit figurer dans la même base", Refus(tbl))

        Dim instr As New InstructionSql
        Assert.Equal("Le type de connexion est obligatoire !", Refus(instr))
        instr.CodeConnexion = ConnexionRechargement.Ede67
        Assert.Equal("La requête SQL est obligatoire !", Refus(instr))
        instr.RequeteSql = "SELECT 1"
        Assert.Equal("L'ordre d'éxecution de cette instruction est obligatoire !", Refus(instr))
        instr.Ordre = 1
        instr.AvecDepartement = True
        Assert.StartsWith("Le département est obligatoire", Refus(instr))
        instr.AvecDepartement = False
        instr.Departement = "67"
        Assert.StartsWith("Le département ne doit pas être renseigné", Refus(instr))
        ' After Delete, the department check no longer reports, and the missing table code is what
        ' refuses the save.
        instr.Delete()
        Assert.Equal("Le code de la table rattachée est obligatoire !", Refus(instr))
    End Sub

    <Fact>
    Public Sub Element_ModifierEtSupprimerAvecSesTablesEtLignes()
        Db.Connecter()
        ' 'ZZ' is not hexadecimal, so NouveauProgramme never returns it.
        Dim p1 = NouveauProgramme(), p2 = "ZZ"
        Dim idElt = InsererElement("Bovins")
        InsererInstruction(InsererTable(idElt, "BOV"), 1, Nothing, 60)
        InsererLigne(p1, idElt)
        InsererLigne(p2, idElt)

        Dim elt = Element.Load(idElt)
        elt.Titre = "Bovins lait"
        elt.Programmations.First(Function(l) l.CodeProgramme = p1).Delete()
        ' The programme line is saved before the element, which has no save procedure.
        Assert.Throws(Of NotSupportedException)(Function() elt.SaveToDatabase())
        ' The deleted line stays deleted even though the element save then throws, and the other
        ' line is left untouched.
        Assert.Null(Programmation.Load(idElt, p1))
        Assert.NotNull(Programmation.Load(idElt, p2))

        elt.Delete()
        ' Delete marks the element, its programme lines, its tables and their SQL instructions as
        ' Deleted.
        Assert.Equal(GallaTor.Objets.Core.DataState.Deleted, elt.DataState)
        Assert.All(elt.Programmations, Sub(l) Assert.Equal(GallaTor.Objets.Core.DataState.Deleted, l.DataState))
        Dim tbl = elt.Tables.Single()
        Assert.Equal(GallaTor.Objets.Core.DataState.Deleted, tbl.DataState)
        Assert.Equal(GallaTor.Objets.Core.DataState.Deleted, tbl.InstructionsSql.Single().DataState)
    End Sub

    <Fact>
    Public Sub StoredProcsCollection_ListeLesProceduresDesQuatreBases()
        Db.Connecter()
        Dim n = Db.NouveauNumero()
        ' The CType fixes the tuple's delegate type, so every AddressOf in the array becomes a
        ' Func(Of StoredProcsCollection).
        Dim cas = {("BelterexCpb", "SPTBBE", CType(AddressOf StoredProcsCollection.LoadProcsTableBefore, Func(Of StoredProcsCollection))),
                   ("BelterexIpg", "SPTBCH", AddressOf StoredProcsCollection.LoadProcsTableCharge),
                   ("BelterexIpg2", "SPTBAF", AddressOf StoredProcsCollection.LoadProcsTableAfter),
                   ("BelterexPerf", "SPGLBE", AddressOf StoredProcsCollection.LoadProcsGlobalBefore),
                   ("BelterexCpb", "SPGLAF", AddressOf StoredProcsCollection.LoadProcsGlobalAfter)}
        For Each c In cas
            Db.Executer(c.Item1, $"CREATE FUNCTION public.sp_{c.Item2}_{n}() RETURNS integer LANGUAGE sql AS 'SELECT 1'")
        Next
        ' The SPTBCH prefix is also created in BelterexPerf, so the load list has to span two
        ' bases.
        Db.Executer("BelterexPerf", $"CREATE FUNCTION public.sp_SPTBCH_{n}() RETURNS integer LANGUAGE sql AS 'SELECT 1'")

        For Each c In cas
            Dim liste = c.Item3()
            ' Each list starts with an empty entry.
            Assert.True(liste(0).IsEmpty)
            ' Only procedures ending in this run's suffix are kept; ids are compared in lower
            ' case, as PostgreSQL folds unquoted names to lower case.
            Dim trouves = liste.Where(Function(p) p.ProcedureName.EndsWith(n)).Select(Function(p) p.Id.ToLowerInvariant()).ToList()
            Assert.Contains($"{c.Item1}.public.sp_{c.Item2}_{n}".ToLowerInvariant(), trouves)
            ' Every procedure a loader returns has the prefix of its own kind in its name.
            Assert.All(trouves, Sub(id) Assert.Contains(c.Item2.ToLowerInvariant(), id))
        Next

        Dim charge = StoredProcsCollection.LoadProcsTableCharge().Where(Function(p) p.IsEmpty OrElse p.ProcedureName.EndsWith(n)).ToList()
        ' The empty entry comes first, then one procedure per base, with BelterexIpg before
        ' BelterexPerf.
        Assert.Equal({"", "BelterexIpg", "BelterexPerf"}, charge.Select(Function(p) p.DBName))
        Dim combos As New Lordaren.UI.MajIC.StoredProcComboItemCollection
        charge.ForEach(AddressOf combos.Add)
        ' The empty entry is shown as "[Non défini]", and each item keeps its procedure instance
        ' as its Tag.
        Assert.Equal("[Non défini]", combos(0).Description)
        Assert.Equal(charge(2).Id, combos(2).Id)
        Assert.Same(charge(2), combos(2).Tag)
    End Sub

    <Fact>
    Public Sub StoredProcs_LitEtEcritUnNomComplet()
        ' The full name splits at the dots into base, schema and procedure, and Id joins the parts
        ' back together.
        Dim sp As New StoredProcs("BelterexCpb.belterex.sp_SPTBCH_Charge")
        Assert.Equal("BelterexCpb", sp.DBName)
        Assert.Equal("belterex", sp.SchemaName)
        Assert.Equal("sp_SPTBCH_Charge", sp.ProcedureName)
        Assert.Equal("BelterexCpb.belterex.sp_SPTBCH_Charge", sp.Id)
        ' Two StoredProcs with the same parts are equal, but a StoredProcs never equals a string
        ' of its Id.
        Assert.Equal(sp, New StoredProcs("BelterexCpb", "belterex.sp_SPTBCH_Charge"))
        Assert.False(sp.Equals("BelterexCpb.belterex.sp_SPTBCH_Charge"))
        ' An empty name gives an empty procedure with an empty Id.
        Dim vide As New StoredProcs(String.Empty)
        Assert.True(vide.IsEmpty)
        Assert.Equal(String.Empty, vide.Id)
    End Sub

End Class

Public Class BilanTraitementTests

    <Fact>
    Public Sub Bilan_CompteLesElementsEtEcritLeMessageDeFin()
        Dim prog As New RefProgramme With {.IdProgramme = "P1", .Description = "Nuit"}
        Dim bilan As New Lordaren.Elevage.Process.MajIC.BilanTraitement(prog)
        ' Elements never loaded from the database show ID 0 in the messages.
        Dim ok As New Lordaren.Elevage.Process.MajIC.ElementTraite(New Element With {.Titre = "Bovins"})
        ' A processed element records its time and record count; the element never processed
        ' counts as an error.
        ok.ProcessTraitementOk(TimeSpan.FromSeconds(90), 12)
        bilan.Elements.Add(ok)
        bilan.Elements.Add(New Lordaren.Elevage.Process.MajIC.ElementTraite(New Element With {.Titre = "Cheptels"}))

        Assert.Equal("P1 - Nuit", bilan.Titre)
        ' Before FinTraitement, the end message starts with ERREUR.
        Assert.StartsWith("ERREUR", bilan.MessageFinTraitement)
        ' An end date two minutes after DateDebut gives the duration "00:02:00".
        bilan.FinTraitement(bilan.DateDebut.AddMinutes(2))

        Assert.Equal(2, bilan.NombreTotal)
        Assert.Equal(1, bilan.NombreOk)
        Assert.Equal(1, bilan.NombreErreur)
        Assert.Contains("=> Durée 00:02:00", bilan.MessageFinTraitement)
        Assert.Contains("Bovins (ID:0) - OK [Tps: 00:01:30 / Enr: 12]", bilan.MessageListeElementsTraites)
        Assert.Contains("Cheptels (ID:0) - ERREUR", bilan.MessageListeElementsTraites)
        ' The HTML table has exactly one '<tr>' per element added.
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(bilan.MessageTableauHtmlElementsTraites, "<tr>").Count)
    End Sub

End Class
