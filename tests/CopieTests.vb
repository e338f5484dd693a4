Imports System.IO
Imports System.Runtime.Serialization
Imports GallaTor.Objets.Core
Imports Lordaren.Elevage.Objets.Belterex
Imports Lordaren.Elevage.Objets.MajIC
Imports Xunit

''' <summary>
''' Copy (CopyCore) and serialization (the InternalSerializeOwnedData / InternalDeserializeOwnedData
''' pairs, GetObjectData and the serialization constructor) of entities and collections. The rows
''' of the sub-data are deleted once read, so what a copy shows was carried, not read again.
''' </summary>
Public Class CopieTests

    Private Shared Function D(y As Integer, m As Integer, j As Integer) As DateOnly
        Return New DateOnly(y, m, j)
    End Function

    ''' <summary>
    ''' Writes obj with a DataContractSerializer, which goes through GetObjectData and the
    ''' serialization constructor, and reads it back.
    ''' </summary>
    Private Shared Function AllerRetour(Of T)(obj As T) As T
        ' The serializer is built on the declared type T, so the root contract written and read
        ' back is T's, whatever the argument holds.
        Dim dcs As New DataContractSerializer(GetType(T))
        Using ms As New MemoryStream
            dcs.WriteObject(ms, obj)
            ' WriteObject leaves the stream at its end, so without rewinding, ReadObject would
            ' find nothing to read.
            ms.Position = 0
            Return DirectCast(dcs.ReadObject(ms), T)
        End Using
    End Function

    ''' <summary>An animal with its genealogy, one movement in herd chept and one lactation, all read.</summary>
    Private Shared Function BovinCharge(num As String, mere As String, chept As String) As Bovin
        ' Every row below keys on the same num, so the deletes that follow can target the sub-data
        ' by Bovin alone while the BOV row stays.
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, Nom, DtNaissance) VALUES ('FR', $1, 'F', 'BELLE', '2021-02-03')", num)
        Db.Ede("INSERT INTO belterex.GEN (CpBovin, Bovin, Race, CPNumMere, NumMere) VALUES ('FR', $1, 'T1', 'FR', $2)", num, mere)
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, Sexe, TDNais) VALUES ('FR', $1, 'FR', $2, '2021-02-03', '2', '2021-02-03')", num, chept)
        Db.Ede("INSERT INTO belterex.CL_LACT (Pays, Bovin, NuLact, LaToLa, Velage) VALUES ('FR', $1, 1, 9100, '2023-03-01')", num)
        ' The three assertions touch Genealogie, Mouvements and Lactations while their rows still
        ' exist; the last test shows that Lactations is read only when first asked, so without
        ' them the later deletes would leave empty sub-data.
        Dim bov = Bovin.Load(New IdentifiantBovin("FR", num))
        Assert.NotNull(bov.Genealogie)
        Assert.Single(bov.Mouvements)
        Assert.Single(bov.Lactations)
        ' Once these rows are gone, a copy or round trip can show genealogy, movement and
        ' lactation only if it carried the loaded values.
        Db.Ede("DELETE FROM belterex.GEN WHERE Bovin = $1", num)
        Db.Ede("DELETE FROM belterex.MVT WHERE Bovin = $1", num)
        Db.Ede("DELETE FROM belterex.CL_LACT WHERE Bovin = $1", num)
        Return bov
    End Function

    ''' <summary>Asserts the values BovinCharge put in.</summary>
    Private Shared Sub VerifierBovin(bov As Bovin, num As String, mere As String, chept As String)
        Assert.Equal(num, bov.Numero.NumeroNational)
        Assert.Equal("BELLE", bov.Nom)
        Assert.Equal(Sexe.Femelle, bov.Sexe)
        Assert.Equal(D(2021, 2, 3), bov.DateNaissance)
        ' The mother comes from GEN's NumMere, the herd from MVT's Cheptel, the entry date from
        ' TDentree and BrutLait from LaToLa 9100.
        Assert.Equal(mere, bov.Genealogie.MereGenetique.NumeroNational)
        Assert.Equal(chept, bov.Mouvements.Single().NumeroCheptel.Numero)
        Assert.Equal(D(2021, 2, 3), bov.MouvementCourant.DateEntree)
        Assert.Equal(9100, bov.Lactations.Single().BrutLait)
    End Sub

    ''' <summary>An element with one table, both read.</summary>
    Private Shared Function ElementCharge() As Element
        ' Seven hex digits give at most 0xFFFFFFF = 268435455, which fits in Int32, so neither
        ' this conversion nor id + 1 for the table can overflow.
        Dim id = Convert.ToInt32(Db.NouveauNumero().Substring(0, 7), 16)
        Db.Ede("INSERT INTO progs.MAJIC_ELEMENTS (IdElement, TypePanel, TitreElement, NumColonne, NumLigne, BDProcDebut, ProcDebut)
                VALUES ($1, 2, 'Bovins', 1, 1, 'BelterexIpg', 'public.sp_SPGLBE_a')", id)
        ' The table takes id + 1 as its own key and points back to the element through CdElement =
        ' id.
        Db.Ede("INSERT INTO progs.MAJIC_TABLES (IdTable, CdElement, TitreTable, NomTableLocale, ModeEffacement) VALUES ($1 + 1, $1, 'BOV', 'IC_BOV', 1)", id)
        Dim elt = Element.Load(id)
        Assert.Single(elt.Tables)
        ' Only the table row is removed, so Tables in a copy must be carried from the loaded
        ' element.
        Db.Ede("DELETE FROM progs.MAJIC_TABLES WHERE CdElement = $1", id)
        Return elt
    End Function

    <Fact>
    Public Sub Copy_Bovin_CopieIndependanteAvecSesDonneesChargees()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), mere = Db.NouveauNumero(), chept = Db.NouveauNumero()
        Dim bov = BovinCharge(num, mere, chept)

        Dim copie = bov.Copy()
        VerifierBovin(copie, num, mere, chept)
        ' NotSame on the identifier, the genealogy, the movement and the lactation collection
        ' shows that each reference member is duplicated rather than shared with the source.
        Assert.NotSame(bov.Numero, copie.Numero)
        Assert.NotSame(bov.Genealogie, copie.Genealogie)
        Assert.NotSame(bov.Mouvements.Single(), copie.Mouvements.Single())
        Assert.NotSame(bov.Lactations, copie.Lactations)
    End Sub

    <Fact>
    Public Sub Copy_CheptelsContratEtOption()
        Db.Connecter()
        ' "67" plus six hex characters makes an eight-character herd number; it also serves as the
        ' tiers and holder number, and with '01' appended, as the UL.
        Dim num = "67" & Db.NouveauNumero().Substring(0, 6), id As New IdentifiantCheptel("FR", num)
        ' The TIERS row goes to the InterServices database, not EDE; its 2015-01-01 start is what
        ' copie.DateDebutActivite is checked against.
        Db.Executer("InterServices", "INSERT INTO dbo.TIERS (TypeTiers, CpTiers, NumeroTiers, NumDetenteur, DateDebutActivite) VALUES (1, 'FR', $1, $1, '2015-01-01')", num)
        Db.Ede("INSERT INTO belterex.RVG_CHEPTEL (TypeTiers, CpTiers, NumeroTiers, NumDetenteur, DateDebutActivite, DateFinActivite) VALUES (16, 'FR', $1, $1, '2012-01-01', '2020-06-30')", num)
        Db.Ede("INSERT INTO belterex.CHEPAC (COPACH, NUCHEP, DACRCH, DACECH) VALUES ('FR', $1, '2001-01-01', '2005-01-01')", num)
        Db.Ede("INSERT INTO belterex.CL_UL (CpUL, UL, Cheptel, SectCL, CodeClef) VALUES ('FR', $1 || '01', $1, 'T01', true)", num)
        Db.Ede("INSERT INTO belterex.CL_CONTRAT (UL, Cheptel, AdhCLDeb, AdhCLFin, CodRespMesur, CodRobTrai, FRPACL, LibRobTrai, CodPreRobTrai)
                VALUES ($1 || '01', $1, '2020-01-01', '2021-12-31', 'A', 'R', '9 ', 'Robot', true)", num)
        ' SECHCL 'T01' links the option to the CL sector that Connecter inserts, whose controller
        ' name is what LibelleNomAgentCL is expected to equal.
        Db.Ede("INSERT INTO belterex.CL_OPTABO (NUCHEP, OPTSER, DADEAD, FERPIL, SECHCL, DCRE, COOC) VALUES ($1, 'XX', '2020-01-01', 'O', 'T01', '2019-12-01 10:00', 'OC1')", num)
        Dim chept = Cheptel.Load(id)
        Assert.Single(chept.PeriodesActivite)
        ' Only CHEPAC is deleted, so the single period with end 2005-01-01 must come through the
        ' copy; the other entities are loaded afterwards from rows still present.
        Db.Ede("DELETE FROM belterex.CHEPAC WHERE NUCHEP = $1", num)

        Dim copie = chept.Copy()
        Assert.NotSame(chept, copie)
        Assert.Equal(num, copie.NumeroCheptel.Numero)
        Assert.Equal(D(2015, 1, 1), copie.DateDebutActivite)
        Assert.Equal(D(2005, 1, 1), copie.PeriodesActivite.Single().DateFinActivite)
        Dim vosg = CheptelVosgienne.Load(id).Copy()
        Assert.Equal(num, vosg.NumeroCheptel.Numero)
        Assert.Equal(D(2020, 6, 30), vosg.DateFinActivite)
        ' The contract runs 2020-01-01 to 2021-12-31, so the date 2021-01-01 falls inside it.
        Dim contrat = ContratPeseeCL.Load(id, D(2021, 1, 1)).Copy()
        Assert.Equal(TypageProtocolePeseeCL.AR9, contrat.TypeProtocolePeseeCL)
        Assert.Equal("Robot", contrat.LibelleNombreTraiteObserve)
        Assert.True(contrat.ContratClos)
        Dim opt = OptionAboCLCollection.Load(id).Single().Copy()
        Assert.Equal("XX", opt.CodeService)
        Assert.Equal(D(2020, 1, 1), opt.DateDebutAbonnement)
        Assert.True(opt.FermePilote)
        Assert.Equal("DURAND P", opt.LibelleNomAgentCL)
        Assert.Equal(#2019-12-01 10:00#, opt.DateCreationSig)
        Assert.Equal("OC1", opt.CodeOrganismeCollecteurSig)
    End Sub

    <Fact>
    Public Sub Copy_ElementAvecSesTablesEtSesProcedures()
        Db.Connecter()
        Dim elt = ElementCharge()

        Dim copie = elt.Copy()
        ' A fresh copy is Clean; editing one of its tables turns the copy Modified while the
        ' original stays Clean with its old title, so the tables and their change tracking belong
        ' to the copy alone.
        Assert.Equal(DataState.Clean, copie.DataState)
        Assert.Equal("IC_BOV", copie.Tables.Single().NomTableLocale)
        ' The procedure Id joins BDProcDebut and ProcDebut with a dot.
        Assert.Equal("BelterexIpg.public.sp_SPGLBE_a", copie.ProcGlobaleDebut.Id)
        Assert.NotSame(elt.ProcGlobaleDebut, copie.ProcGlobaleDebut)
        copie.Tables.Single().TitreTable = "VACHES"
        Assert.Equal(DataState.Modified, copie.DataState)
        Assert.Equal(DataState.Clean, elt.DataState)
        Assert.Equal("BOV", elt.Tables.Single().TitreTable)
    End Sub

    <Fact>
    Public Sub Serialisation_EntitesEtCollection_RelusAvecLeursValeurs()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), mere = Db.NouveauNumero(), chept = Db.NouveauNumero()
        ' The sub-data rows are already deleted when AllerRetour runs, so VerifierBovin passing
        ' means GetObjectData wrote them and the serialization constructor restored them.
        VerifierBovin(AllerRetour(BovinCharge(num, mere, chept)), num, mere, chept)

        Dim elt = AllerRetour(ElementCharge())
        Assert.Equal(DataState.Clean, elt.DataState)
        Assert.Equal("Bovins", elt.Titre)
        Assert.Equal("IC_BOV", elt.Tables.Single().NomTableLocale)

        Dim races = RaceCollection.Load(True)
        Dim relues = AllerRetour(races)
        ' Each race is compared as code, label and gestation concatenated, so the order and all
        ' three values must survive the round trip.
        Assert.Equal(races.Select(Function(r) r.CodeRace & r.Libelle & r.DureeGestation), relues.Select(Function(r) r.CodeRace & r.Libelle & r.DureeGestation))
        Assert.True(relues(0).EstToutesRaces)
    End Sub

    <Fact>
    Public Sub Copy_ValeursQuiEprouventLOrdreDesChamps()
        Db.Connecter()
        ' NumColonne 200 and NumLigne 130 differ, and 6000000000 exceeds Int32.MaxValue
        ' 2147483647, so a value copied into the wrong field or narrowed would fail an assertion.
        Dim elt As New Element With {.Titre = "Bovins", .NumColonne = 200, .NumLigne = 130, .DateMajOk = #2024-05-06 07:08:09#, .TicksExecution = 6000000000L}
        Dim eltCopie = elt.Copy()
        eltCopie.Titre = "Cheptels"
        Assert.Equal("Bovins", elt.Titre)
        Assert.Equal(200, eltCopie.NumColonne)
        Assert.Equal(130, eltCopie.NumLigne)
        ' Description and ProcGlobaleFin were never set; the copy must keep them as Nothing and
        ' empty.
        Assert.Null(eltCopie.Description)
        Assert.Equal(#2024-05-06 07:08:09#, eltCopie.DateMajOk)
        Assert.Equal(6000000000L, eltCopie.TicksExecution)
        Assert.True(eltCopie.ProcGlobaleFin.IsEmpty)

        ' Next(1, Integer.MaxValue) yields 1 through 2147483646.
        Dim id = Random.Shared.Next(1, Integer.MaxValue)
        ' Mois 12 and AnneeMois '202412' disagree with the 2024-03-05 date, so the assertions show
        ' that the copy keeps the stored columns; NbMinutes 100000 is above Int16's 32767.
        Db.Ede("INSERT INTO belterex.CL_ACTIVITE (IdActivite, Controleur, Type, Date, HeureDebut, Annee, Mois, AnneeMois, NbMinutes)
                VALUES ($1, '67T01', 'A2', '2024-03-05', '2024-03-05 08:30', 2024, 12, '202412', 100000)", id)
        Dim act = ActiviteCL.Load(id).Copy()
        Assert.Equal(100000, act.NombreMinutes)
        Assert.Equal(D(2024, 3, 5), act.DateActivite)
        Assert.Equal(New TimeOnly(8, 30), act.HeureDebut)
        Assert.Equal(12, act.Mois)
        Assert.Equal("202412", act.AnneeMois)

        ' T1 was put in by Connecter with DUGEST 283 and TypeProduction 1, which is expected to
        ' read as Viande.
        Dim t1 = Race.GetRace("T1").Copy()
        Assert.Equal(283S, t1.DureeGestation)
        Assert.Equal(TypeProduction.Viande, t1.TypeProductionSig)

        ' Lactations never read: the copy carries Nothing and reads them when first asked.
        Dim num = Db.NouveauNumero()
        ' The bovine has no lactation row yet, so Lactations is never read before the copy.
        Db.Ede("INSERT INTO belterex.BOV (CpBovin, NumBovin, Sexe, DtNaissance) VALUES ('FR', $1, 'F', '2020-01-01')", num)
        Dim copie = Bovin.Load(New IdentifiantBovin("FR", num)).Copy()
        ' This row is inserted after the copy, so 7000 can only appear if the copy reads
        ' lactations on first access.
        Db.Ede("INSERT INTO belterex.CL_LACT (Pays, Bovin, NuLact, LaToLa) VALUES ('FR', $1, 1, 7000)", num)
        Assert.Equal(7000, copie.Lactations.Single().BrutLait)
    End Sub

End Class
