Imports Lordaren.Elevage.Objets.Belterex
Imports Lordaren.Elevage.Objets.Belterex.DictionarySpecialized
Imports Lordaren.Elevage.UI
Imports Xunit

''' <summary>
''' Milk recording (CL). The sector T01 (agent 67T01) is put in by Db.Connecter, before the sector
''' list is read once per process; herd numbers start with 67 as department numbers do.
''' </summary>
Public Class CLTests

    Private Shared Function NouveauCheptel() As IdentifiantCheptel
        ' The herd number is 67 followed by six characters of a fresh number, so it reads as a
        ' department 67 herd, the Departement.OBasRhin that the contract tests expect.
        Return New IdentifiantCheptel("FR", "67" & Db.NouveauNumero().Substring(0, 6))
    End Function

    ''' <summary>The herd in InterServices' TIERS and its active dairy unit (herd number and 01) in sector T01.</summary>
    Private Shared Sub InsererCheptelEtUL(ch As IdentifiantCheptel, clef As Boolean)
        Db.Executer("InterServices", "INSERT INTO dbo.TIERS (TypeTiers, CpTiers, NumeroTiers, NumDetenteur, DateDebutActivite) VALUES (1, 'FR', $1, $1, '2000-01-01')", ch.Numero)
        ' The dairy unit number is the herd number followed by 01, and clef is stored as CodeClef.
        Db.Ede("INSERT INTO belterex.CL_UL (CpUL, UL, Cheptel, SectCL, CodeClef) VALUES ('FR', $1 || '01', $1, 'T01', $2)", ch.Numero, clef)
    End Sub

    Private Shared Function D(annee As Integer, mois As Integer, jour As Integer) As DateOnly
        Return New DateOnly(annee, mois, jour)
    End Function

    <Fact>
    Public Sub Secteur_GetSecteurEtSecteurExists()
        Db.Connecter()
        ' The trailing space in "T01 " still finds the sector, while an empty or unknown code
        ' gives False and Nothing.
        Dim sect = Secteur.GetSecteur("T01 ")
        Assert.Equal("67T01", sect.NumeroControleur)
        Assert.Equal("DURAND P", sect.NomControleur)
        Assert.Equal("DURAND Paul", sect.NomControleurComplet)
        Assert.True(Secteur.SecteurExists("T01"))
        Assert.False(Secteur.SecteurExists("ZZZ"))
        Assert.False(Secteur.SecteurExists(""))
        Assert.Null(Secteur.GetSecteur("ZZZ"))
        Dim ch = NouveauCheptel()
        InsererCheptelEtUL(ch, False)
        ' The unit and the herd both reach sector T01 through the CL_UL row, so the controller's
        ' full name and the sector code come back through them.
        Assert.Equal("DURAND Paul", UniteLaitiere.Load(ch).NomControleurComplet)
        Assert.Equal("T01", Cheptel.Load(ch).SecteurCL)
    End Sub

    <Fact>
    Public Sub ActiviteCL_ParIdEtListesDuSecteur()
        Db.Connecter()
        ' Random.Next excludes its upper bound, so id is at most Integer.MaxValue - 4 and id + 3
        ' below cannot overflow.
        Dim id = Random.Shared.Next(1, Integer.MaxValue - 3), ch = NouveauCheptel()
        InsererCheptelEtUL(ch, False)
        ' Three activities. Offset 0 is an A2 on 5 March with unit, herd, mileage and start time,
        ' offset 1 is an A4 on 20 March without them, and offset 2 is an A2 on 2 April.
        Db.Ede("INSERT INTO belterex.CL_ACTIVITE (IdActivite, Controleur, Type, Date, HeureDebut, Km, UL, Cheptel, Annee, Mois, AnneeMois, OrdreDeMission)
                VALUES ($1, '67T01', 'A2', '2024-03-05', '2024-03-05 08:30', 42, $2 || '01', $2, 2024, 3, '202403', true),
                       ($1 + 1, '67T01', 'A4', '2024-03-20', NULL, NULL, NULL, NULL, 2024, 3, '202403', false),
                       ($1 + 2, '67T01', 'A2', '2024-04-02', NULL, NULL, NULL, NULL, 2024, 4, '202404', false)",
               id, ch.Numero)
        Dim sect = Secteur.GetSecteur("T01")
        ' Other tests' activities share the sector, so ids are reduced to offsets from id and only
        ' 0 to 2 are kept.
        Dim ids = Function(col As ActiviteCLCollection) col.Select(Function(a) a.IdActivite - id).Where(Function(n) n >= 0 AndAlso n < 3).ToArray()

        Dim act = ActiviteCL.Load(id)
        Assert.Equal("T01", act.NumeroSecteur)
        Assert.Equal("DURAND P", act.NomControleur)
        Assert.Equal("DURAND Paul", act.NomControleurComplet)
        Assert.Equal(D(2024, 3, 5), act.DateActivite)
        ' The start timestamp is read as its time of day, 08:30; kilometres and month come back as
        ' Short.
        Assert.Equal(New TimeOnly(8, 30), act.HeureDebut)
        Assert.Equal(42S, act.KM)
        Assert.Equal(3S, act.Mois)
        Assert.True(act.OrdreMission)
        Assert.Equal(ch.Numero & "01", act.UniteLaitiere.NumeroUL)
        Assert.Equal(ch.Numero, act.Cheptel.NumeroCheptel.Numero)
        Assert.Equal({0, 1, 2}, ids(ActiviteCLCollection.Load(sect)))
        ' Both date bounds are inclusive: 5 March to 2 April with type A2 takes offsets 0 and 2.
        ' The string overloads filter on AnneeMois, such as 202403.
        Assert.Equal({0, 1}, ids(ActiviteCLCollection.Load(sect, D(2024, 3, 1), D(2024, 3, 31))))
        Assert.Equal({0, 2}, ids(ActiviteCLCollection.Load(sect, D(2024, 3, 5), D(2024, 4, 2), "A2")))
        Assert.Equal({0, 1}, ids(ActiviteCLCollection.Load(sect, "202403")))
        Assert.Equal({1}, ids(ActiviteCLCollection.Load(sect, "202403", "A4")))
        ' Offset 1 has no unit or herd, so both links are Nothing. id + 3 was never inserted, so
        ' Load gives Nothing.
        Assert.Null(ActiviteCL.Load(id + 1).UniteLaitiere)
        Assert.Null(ActiviteCL.Load(id + 1).Cheptel)
        Assert.Null(ActiviteCL.Load(id + 3))
        ' A missing start date is refused with ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() ActiviteCLCollection.Load(sect, Nothing, D(2024, 1, 1)))
    End Sub

    <Fact>
    Public Sub TauxActiviteAgentCL_ParCleDateEtListes()
        Db.Connecter()
        Dim ocl = Db.NouveauNumero(), sect = Secteur.GetSecteur("T01")
        ' Two rates for agent 67T01, 80 over 2023 and 50 open from 2024, plus 100 for agent 9999,
        ' which belongs to no sector.
        Db.Ede("INSERT INTO belterex.CL_RFTXACTI (NUMOCL, NAGENT, DATEDEB, DATEFIN, TXACTI) VALUES
                ($1, '67T01', '2023-01-01', '2023-12-31', 80), ($1, '67T01', '2024-01-01', NULL, 50), ($1, '9999', '2024-01-01', NULL, 100)", ocl)

        ' Load matches the start date exactly and returns the stored percentage as a fraction, so
        ' 80 becomes 0.8. No row starts on 2023-01-02, which gives Nothing.
        Dim taux = TauxActiviteAgentCL.Load(ocl, sect, D(2023, 1, 1))
        Assert.Equal(0.8, taux.TauxActivite, 6)
        Assert.Equal("T01", taux.NumeroSecteur)
        Assert.Equal("DURAND P", taux.NomControleur)
        Assert.Equal(D(2023, 12, 31), taux.DateFin)
        ' LoadDateRech finds the row whose period covers the date, end date included. 31 December
        ' 2023 still gives 0.8, and no row covers 2022.
        Assert.Equal(0.5, TauxActiviteAgentCL.LoadDateRech(ocl, sect, D(2024, 6, 1)).TauxActivite, 6)
        Assert.Equal(0.8, TauxActiviteAgentCL.LoadDateRech(ocl, sect, D(2023, 12, 31)).TauxActivite, 6)
        Assert.Null(TauxActiviteAgentCL.LoadDateRech(ocl, sect, D(2022, 1, 1)))
        Assert.Null(TauxActiviteAgentCL.Load(ocl, sect, D(2023, 1, 2)))
        Assert.Equal(3, TauxActiviteAgentCLCollection.Load().Where(Function(t) t.NumeroOcl = ocl).Count())
        Assert.Equal(3, TauxActiviteAgentCLCollection.Load(ocl).Count)
        ' Agent 9999 matches no sector, so its sector number is an empty string.
        Dim sansSecteur = TauxActiviteAgentCLCollection.Load(ocl, D(2024, 2, 1)).Single(Function(t) t.NumeroControleur = "9999")
        Assert.Equal("", sansSecteur.NumeroSecteur)
        ' Reload reads the row again, so the updated 90 shows up as 0.9 on the object already
        ' loaded.
        Db.Ede("UPDATE belterex.CL_RFTXACTI SET TXACTI = 90 WHERE NUMOCL = $1 AND NAGENT = '9999'", ocl)
        sansSecteur.Reload()
        Assert.Equal(0.9, sansSecteur.TauxActivite, 6)
        ' Loading by sector keeps only the two rows of the sector's agent 67T01.
        Assert.Equal(2, TauxActiviteAgentCLCollection.Load(sect).Where(Function(t) t.NumeroOcl = ocl).Count())
    End Sub

    <Fact>
    Public Sub ContratConseilCL_ALaDateEtHistorique()
        Db.Connecter()
        Dim ch = NouveauCheptel()
        ' A closed ELITE+11 membership for 2020 and 2021, then an open PRO 9 membership from 2022
        ' with no label.
        Db.Ede("INSERT INTO belterex.CL_HIS_ADHCL (UL, Cheptel, CodTypAdh, LibTypAdh, DaDeb, DaFin) VALUES
                ($1 || '01', $1, 'ELITE+11', 'Elite plus', '2020-01-01', '2021-12-31'), ($1 || '01', $1, 'PRO 9', NULL, '2022-01-01', NULL)", ch.Numero)

        Dim c = ContratConseilCL.Load(ch, D(2021, 6, 1))
        Assert.Equal(ch.Numero & "01", c.NumeroUL)
        ' The stored code gives both a detailed type and a simplified one, each with its own
        ' label. LibelleTypeAdhesion is the stored label, and an end date makes the contract
        ' closed.
        Assert.Equal(TypageConseilCL.ElitePlus11, c.TypeConseilCL)
        Assert.Equal("Élite Plus 11", c.LibelleTypeConseilCL)
        Assert.Equal(TypageConseilCL.Elite, c.TypeConseilCLSimplifie)
        Assert.Equal("Élite", c.LibelleTypeConseilCLSimplifie)
        Assert.Equal("Elite plus", c.LibelleTypeAdhesion)
        Assert.True(c.ContratClos)
        ' The department comes from the herd number's leading 67.
        Assert.Equal(GallaTor.Objets.References.Departement.OBasRhin, c.Departement)
        Assert.Null(ContratConseilCL.Load(ch, D(2019, 1, 1)))
        Assert.Equal(2, ContratConseilCLCollection.Load(ch).Count)
        ' The 2022 to 2023 period overlaps only the open contract. Its PRO 9 code simplifies to
        ' Pro, and its missing label reads as an empty string.
        Dim recent = ContratConseilCLCollection.Load(ch, D(2022, 6, 1), D(2023, 1, 1)).Single()
        Assert.Equal(TypageConseilCL.Pro, recent.TypeConseilCLSimplifie)
        Assert.False(recent.ContratClos)
        Assert.Equal("", recent.LibelleTypeAdhesion)
    End Sub

    <Fact>
    Public Sub ContratPeseeCL_ALaDateEtContratsDuCheptel()
        Db.Connecter()
        Dim ch = NouveauCheptel()
        ' Cheptel.Load further down needs the TIERS row that this helper adds.
        InsererCheptelEtUL(ch, True)
        Db.Ede("INSERT INTO belterex.CL_CONTRAT (UL, Cheptel, AdhCLDeb, AdhCLFin, CodRespMesur, CodRobTrai, FRPACL, LibRobTrai, CodPreRobTrai, SectCL) VALUES
                ($1 || '01', $1, '2020-01-01', '2021-12-31', 'A', 'R', '9 ', 'Robot', true, 'T01'), ($1 || '01', $1, '2022-01-01', NULL, 'C', 'Z', '11', NULL, false, NULL)", ch.Numero)

        Dim c = ContratPeseeCL.Load(ch, D(2021, 1, 1))
        Assert.Equal(TypageProtocolePeseeCL.AR9, c.TypeProtocolePeseeCL)
        Assert.Equal("AR9", c.LibelleTypeProtocolePeseeCL)
        Assert.Equal("Robot", c.LibelleNombreTraiteObserve)
        Assert.True(c.PresenceRobot)
        Assert.True(c.ContratClos)
        Assert.Null(ContratPeseeCL.Load(ch, D(2019, 1, 1)))
        ' The herd's contracts list the open 2022 contract first. With no sector in its row,
        ' Secteur is an empty string.
        Dim contrats = Cheptel.Load(ch).ContratsCL
        Assert.Equal(2, contrats.Count)
        Assert.Equal("CZ11 Compteur", contrats(0).LibelleTypeProtocolePeseeCL)
        Assert.Equal("", contrats(0).Secteur)
        Assert.False(contrats(0).ContratClos)
    End Sub

    <Fact>
    Public Sub ContratCLSig_ALaDateEtListeDuCheptel()
        Db.Connecter()
        Dim ch = NouveauCheptel()
        ' Unlike the other contracts, the department is read from each row, so the old row with 68
        ' is Departement.OHautRhin although the herd number starts with 67. The ' 11 ' frequency
        ' is trimmed.
        Db.Ede("INSERT INTO belterex.ULTYCO (NUMEUL, Cheptel, Departement, DACOCL, DAFICL, REMESU, TROBCL, FRPACL, PRROTR, SECHCL, COSICO) VALUES
                ($1 || '01', $1, '68', '2020-01-01', '2021-12-31', 'B', 'R', '11', false, NULL, false), ($1 || '01', $1, '67', '2022-01-01', NULL, 'C', 'Z', ' 11 ', true, 'T01', true)", ch.Numero)

        Dim c = ContratCLSig.Load(ch, D(2023, 1, 1))
        ' The current row's C, Z and 11 map to CZ11Lacto here, whereas the same letters in
        ' CL_CONTRAT gave the Compteur label. The open row is the current situation.
        Assert.Equal(TypageProtocolePeseeCL.CZ11Lacto, c.TypeContratCL)
        Assert.Equal("CZ11 Lactocorder", c.LibelleTypeContratCL)
        Assert.Equal(GallaTor.Objets.References.Departement.OBasRhin, c.Departement)
        Assert.True(c.EstSituationCourante)
        Assert.False(c.ContratClos)
        Assert.Null(ContratCLSig.Load(ch, D(2019, 1, 1)))
        ' Index 1 is the older, closed contract, so the list puts the latest first.
        Dim ancien = ContratCLSigCollection.Load(ch)(1)
        Assert.Equal(TypageProtocolePeseeCL.BR11, ancien.TypeContratCL)
        Assert.Equal(GallaTor.Objets.References.Departement.OHautRhin, ancien.Departement)
        Assert.True(ancien.ContratClos)
    End Sub

    <Fact>
    Public Sub ContratCpb_ParCleEtContratsDuCheptel()
        Db.Connecter()
        Dim ch = NouveauCheptel()
        ' Two CPB contracts for race 66 and type C: one ending 2021-01-31 with a padded ' P1 '
        ' programme, then an open one.
        Db.Ede("INSERT INTO belterex.ECB (CpCheptel, Cheptel, TDDebCon, CodeRace, TypeContrat, TypeProg, TDFinCon) VALUES
                ('FR', $1, '2020-02-01', '66', 'C', ' P1 ', '2021-01-31'), ('FR', $1, '2021-02-01', '66', 'C', NULL, NULL)", ch.Numero)

        ' The signature date comes from CHS, not from the contract rows.
        Db.Ede("INSERT INTO belterex.CHS (CpCheptel, Cheptel, TDContratCPB) VALUES ('FR', $1, '2019-12-15')", ch.Numero)

        ' The key is herd, start date, race and contract type; type X matches none.
        Dim c = ContratCpb.Load(ch, D(2020, 2, 1), "66", "C")
        Assert.Equal(D(2019, 12, 15), c.DateSignatureContratCpb)
        Assert.Equal("P1", c.TypeProg)
        Assert.Equal(D(2021, 1, 31), c.DateFinContrat)
        Assert.True(c.ContratClos)
        Assert.Null(ContratCpb.Load(ch, D(2020, 2, 1), "66", "X"))
        Assert.Equal(2, ContratCpbCollection.Load(ch).Count)
        ' Only the contract without an end date is active; its missing code reads as an empty
        ' string.
        Dim actif = ContratCpbCollection.LoadActif(ch).Single()
        Assert.Equal(D(2021, 2, 1), actif.DateDebutContrat)
        Assert.Equal("", actif.CodeCps)
    End Sub

    <Fact>
    Public Sub OptionAboCL_ToutesALaDateSurUnePeriode()
        Db.Connecter()
        Dim ch = NouveauCheptel()
        ' ON CONFLICT DO NOTHING lets the reference row survive repeated runs. The dictionary is
        ' then reloaded so it holds TS even if another test loaded it earlier.
        Db.Ede("INSERT INTO belterex.REF_BELTEREX_DIVERS (CodeRef, ValRef, LibRef) VALUES ('SERECE', 'TS', 'Test service') ON CONFLICT DO NOTHING")
        ServiceEcelDictionary.NewInstance().ReloadFromDatabase()
        ' TS covers 2020 with sector T01 and pilot flag 'O'. XX starts in 2021 with no end, no
        ' sector and a code absent from the reference.
        Db.Ede("INSERT INTO belterex.CL_OPTABO (NUCHEP, OPTSER, DADEAD, DAFIAD, FERPIL, SECHCL, DCRE, DMAJ, COOC, COSI, COSU) VALUES
                ($1, 'TS', '2020-01-01', '2020-12-31', 'O', 'T01', '2019-12-01 10:00', '2020-01-02', 'OC1', 'S1', true),
                ($1, 'XX', '2021-01-01', NULL, NULL, NULL, '2020-12-01', '2020-12-01', NULL, NULL, false)", ch.Numero)

        ' On 1 June 2020 only TS is running. Its agent name is the sector controller's short name,
        ' and its creation date keeps the time of day.
        Dim o = OptionAboCLCollection.Load(ch, D(2020, 6, 1)).Single()
        Assert.Equal("Test service", o.LibelleService)
        Assert.Equal("DURAND P", o.LibelleNomAgentCL)
        Assert.True(o.EstCetomir)
        Assert.True(o.FermePilote)
        Assert.Equal(#2019-12-01 10:00#, o.DateCreationSig)
        Assert.Equal(#2020-01-02#, o.DateMiseAJourSig)
        Assert.Equal("OC1", o.CodeOrganismeCollecteurSig)
        Assert.Equal("S1", o.CodeSiteSig)
        Assert.True(o.CodeSuppressionSig)
        Dim tout = OptionAboCLCollection.Load(ch)
        Assert.Equal(2, tout.Count)
        ' The XX option has neither a service label nor a sector, so both read N/A; its missing
        ' end date gives an empty label.
        Assert.Equal("N/A", tout(1).LibelleService)
        Assert.Equal("N/A", tout(1).LibelleNomAgentCL)
        Assert.Equal("", tout(1).LibelleDateFinAbonnement)
        ' Over 2021 to 2030 only XX is active.
        Assert.Equal("XX", OptionAboCLCollection.Load(ch, D(2021, 1, 1), D(2030, 1, 1)).Single().CodeService)
    End Sub

    <Fact>
    Public Sub ListesDeChoix_ChaqueValeurAvecSonLibelle()
        ' No database is needed: the lists are filled in memory from the two dictionaries and two
        ' fixed sexes.
        Dim conseil As New TypageConseilCLComboItemCollection, pesee As New TypageProtocolePeseeCLComboItemCollection, sexes As New SexeComboItemCollection
        For Each kv In New TypeConseilCLDictionary
            conseil.Add(kv.Key, kv.Value)
        Next
        For Each kv In New TypeProtocolePeseeCLDictionary
            pesee.Add(kv.Key, kv.Value)
        Next
        sexes.Add(Sexe.Male, "Mâle")
        sexes.Add(Sexe.Femelle, "Femelle")

        ' Each dictionary yields its keys in the enumeration's declared order, so the combo lists
        ' match GetValues item for item.
        Assert.Equal([Enum].GetValues(Of TypageConseilCL)(), conseil.Select(Function(i) i.Id))
        Assert.Equal([Enum].GetValues(Of TypageProtocolePeseeCL)(), pesee.Select(Function(i) i.Id))
        Assert.Equal("A6 Tru-Test", pesee.Single(Function(i) i.Id = TypageProtocolePeseeCL.A6TruTest).Description)
        ' An item's ToString returns its description; index 28 follows that same enumeration
        ' order.
        Assert.Equal("Forfait 40 h", conseil(28).ToString())
        Assert.Equal({"Mâle", "Femelle"}, sexes.Select(Function(i) i.Description))
    End Sub

End Class
