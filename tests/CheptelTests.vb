Imports GallaTor.Domain.Entities
Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Belterex
Imports Xunit

Public Class CheptelTests

    Private Shared Function D(y As Integer, m As Integer, j As Integer) As DateOnly
        Return New DateOnly(y, m, j)
    End Function

    ''' <summary>A herd's link with a holder in InterServices' TIERS, with the herd's own address.</summary>
    Private Shared Sub InsererTiers(num As String, det As String, debut As Date, fin As Date?)
        ' The herd's TIERS row carries the name 'TIERS ' plus its number, which becomes the herd's
        ' name when no address row exists. Its commune is never used by the labels below.
        Db.Executer("InterServices", "INSERT INTO dbo.TIERS (TypeTiers, CpTiers, NumeroTiers, NumDetenteur, DateDebutActivite, DateFinActivite, Nom, Commune)
                     VALUES (1, 'FR', $1, $2, $3, $4, 'TIERS ' || $1, 'Sélestat')", num, det, debut, fin)
    End Sub

    Private Shared Sub InsererDetenteur(table As String, det As String, nom As String)
        ' The table name is put into the SQL text so the same holder can go to DETENTEUR or
        ' RVG_DETENTEUR. The civility is always 'M.', and the mail is built from the name.
        Db.Ede($"INSERT INTO belterex.{table} (PaysDetenteur, NumDetenteur, Civil, Nom, Adresse, CPostal, Commune, Mail)
                VALUES ('FR', $1, 'M.', $2, '1 rue Haute', '67000', 'Colmar', $2 || '@ede.fr')", det, nom)
    End Sub

    ''' <summary>
    ''' The species, document types and elementary species the labels read; the
    ''' dictionaries are read again so they hold them whatever test loaded them first.
    ''' </summary>
    Private Shared Sub References()
        ' ON CONFLICT DO NOTHING keeps these inserts from failing when an earlier run already
        ' added the codes.
        Db.Ede("INSERT INTO belterex.REF_SIG_DIVERS (CodeParam, ValParam, LibParam) VALUES
                ('COESPE', 'P', 'Porcins'), ('COESPE', 'V', 'Volailles'), ('COESPE', 'O', 'Ovins'), ('COESPE', 'Z7', 'Espèce Z7') ON CONFLICT DO NOTHING")
        Db.Ede("INSERT INTO belterex.REF_BELTEREX_DIVERS (CodeRef, ValRef, LibRef) VALUES
                ('TYPDOC', 'B', 'Livre bovin'), ('TYPDOC', 'O', 'Livre bovin unitaire'), ('ESPELE', 'Z7', 'Poulet Z7') ON CONFLICT DO NOTHING")
        DictionarySpecialized.EspeceDictionary.NewInstance().ReloadFromDatabase()
        DictionarySpecialized.TypeDocumentDictionary.NewInstance().ReloadFromDatabase()
        DictionarySpecialized.EspeceElementaireDictionary.NewInstance().ReloadFromDatabase()
        PeriodeProduction.ResetReferences()
    End Sub

    <Fact>
    Public Sub Cheptel_Load_DernierLienLienDuDetenteurDateEtLibelles()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), d1 = Db.NouveauNumero(), d2 = Db.NouveauNumero()
        ' Two successive holders of the same herd: d1 until the end of 2019, and d2 open from
        ' 2020.
        InsererTiers(num, d1, #2015-01-01#, #2019-12-31#)
        InsererTiers(num, d2, #2020-01-01#, Nothing)
        InsererDetenteur("DETENTEUR", d1, "ANCIEN")
        InsererDetenteur("DETENTEUR", d2, "MARTIN")
        Dim id As New IdentifiantCheptel("FR", num)
        ' Dates are rendered with ToShortDateString, as the labels do, so the expected strings
        ' follow the current culture.
        Dim debut = D(2020, 1, 1).ToShortDateString, debutAncien = D(2015, 1, 1).ToShortDateString, fin = D(2019, 12, 31).ToShortDateString

        ' Without a holder or a date, the latest link is loaded, that of d2.
        Dim chept = Cheptel.Load(id)
        Assert.Equal(d2, chept.NumeroDetenteurActuel)
        ' The full label is the herd, then the holder in brackets, then civility, name and the
        ' holder's commune, then the period. An open end reads Pas de fin.
        Assert.Equal($"FR {num} [FR {d2}] - M. MARTIN Colmar ({debut}- Pas de fin)", chept.LibelleTiersComplet)
        Assert.Equal($"FR {d2}", chept.LibelleNumeroDetenteurSeul)
        Assert.Equal($"FR {d2} ({debut}- Pas de fin)", chept.LibelleNumeroDetenteurDate)
        Assert.Equal($"FR {d2} - M. MARTIN", chept.LibelleNumeroDetenteurNom)
        Assert.Equal($"FR {d2} - M. MARTIN ({debut}- Pas de fin)", chept.LibelleNumeroDetenteurNomDate)
        Assert.Equal("M. MARTIN", chept.LibelleDenominationSeul)
        Assert.Equal($"M. MARTIN ({debut}- Pas de fin)", chept.LibelleDenominationDate)

        ' Asking by holder number loads d1's closed link, whose labels show both dates.
        Dim ancien = Cheptel.Load(id, d1)
        Assert.Equal(D(2019, 12, 31), ancien.DateFinActivite)
        Assert.Equal($"FR {num} [FR {d1}] - M. ANCIEN Colmar ({debutAncien}-{fin})", ancien.LibelleTiersComplet)
        Assert.Equal($"FR {d1} ({debutAncien}-{fin})", ancien.LibelleNumeroDetenteurDate)
        Assert.Equal($"FR {d1} - M. ANCIEN ({debutAncien}-{fin})", ancien.LibelleNumeroDetenteurNomDate)
        Assert.Equal($"M. ANCIEN ({debutAncien}-{fin})", ancien.LibelleDenominationDate)
        ' By date, the link active on 1 June 2018 is d1's. 2010 precedes every link and an unknown
        ' herd has none, so both give Nothing.
        Assert.Equal(d1, Cheptel.Load(id, D(2018, 6, 1)).NumeroDetenteurActuel)
        Assert.Null(Cheptel.Load(id, D(2010, 1, 1)))
        Assert.Null(Cheptel.Load(New IdentifiantCheptel("FR", Db.NouveauNumero())))
    End Sub

    <Fact>
    Public Sub GetMaxDateSortieBovin_DerniereSortieEtSansSortie()
        Db.Connecter()
        Dim num = Db.NouveauNumero()
        InsererTiers(num, num, #2015-01-01#, Nothing)
        Dim chept = Cheptel.Load(New IdentifiantCheptel("FR", num))
        ' With no movement the latest exit date is Nothing. After two exits the later one,
        ' 2022-05-06, is returned through the overload taking the herd number.
        Assert.Equal(Nothing, Cheptel.GetMaxDateSortieBovin(chept))
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, TDSortie, Sexe, TDNais) VALUES
                ('FR', $2, 'FR', $1, '2020-01-01', '2021-03-04', '2', '2019-01-01'), ('FR', $3, 'FR', $1, '2020-01-01', '2022-05-06', '1', '2019-01-01')",
               num, Db.NouveauNumero(), Db.NouveauNumero())
        Assert.Equal(#2022-05-06#, Cheptel.GetMaxDateSortieBovin(chept.NumeroCheptel))
    End Sub

    <Fact>
    Public Sub Cheptel_SousDonneesParesseuses()
        Db.Connecter()
        References()
        ' One herd with every kind of related data: addresses, unit, holder, activity,
        ' productions, entities, movements, editions, stock and notification statistics.
        Dim num = Db.NouveauNumero(), det = Db.NouveauNumero(), ent = Db.NouveauNumero(), ul = Db.NouveauNumero()
        InsererTiers(num, det, #2015-01-01#, Nothing)
        InsererDetenteur("DETENTEUR", det, "MULLER")
        Db.Ede("INSERT INTO belterex.ADR (CpCheptel, Cheptel, Nom, Adresse, CPostal, Commune, Departement, AdrSpec) VALUES ('FR', $1, 'GAEC*', '2 rue Basse', '68000', 'Colmar', '68', true)", num)
        Db.Ede("INSERT INTO belterex.CHEPID (COPACH, NUCHEP, ADRES1, COPOST, Commune, COTYEI) VALUES ('FR', $1, 'Lieu-dit Site', '68100', 'Mulhouse', 'L')", num)
        Db.Ede("INSERT INTO belterex.CHS (CpCheptel, Cheptel, Categorie, GrBovins) VALUES ('FR', $1, 'LAIT', true)", num)
        ' Two dairy units: the active one has no cessation date, and the other ceased in 2010 and
        ' is ignored.
        Db.Ede("INSERT INTO belterex.CL_UL (CpUL, UL, Cheptel, SectCL, DtCessation) VALUES ('FR', $1, $2, 'T01', NULL), ('FR', $3, $2, 'T01', '2010-01-01')", ul, num, Db.NouveauNumero())
        Db.Ede("INSERT INTO belterex.CONDUITE_CHEPTEL (PaysCheptel, NumCheptel, PaysDetenteur, NumDetenteur, DtDebut) VALUES ('FR', $1, 'FR', $2, '2015-01-01')", num, det)
        Db.Ede("INSERT INTO belterex.CHEPAC (COPACH, NUCHEP, DACRCH, DACECH) VALUES ('FR', $1, '2001-01-01', '2005-01-01'), ('FR', $1, '2015-01-01', NULL)", num)
        Db.Ede("INSERT INTO belterex.PRD (CpCheptel, Cheptel, Espece, TDDebPr, TDFinPr) VALUES ('FR', $1, 'O', '2015-01-01', '2016-01-01'), ('FR', $1, 'O', '2018-01-01', NULL)", num)
        Db.Ede("INSERT INTO belterex.ENT (CpEntite, Entite, Espece, NomEntite) VALUES ('FR', $1, 'P', 'Porcherie')", ent)
        ' Two attachments to the same pig entity, one closed in 2016 and one open. The entity is
        ' active once and appears twice among all attachments.
        Db.Ede("INSERT INTO belterex.RAT (CpCheptel, Cheptel, CpEntite, Entite, Espece, TDDebRa, TDFinRa) VALUES ('FR', $1, 'FR', $2, 'P', '2015-01-01', '2016-01-01'), ('FR', $1, 'FR', $2, 'P', '2017-01-01', NULL)", num, ent)
        ' The second indicative starts on the day the first ends, and the open one, 222222, is the
        ' active one.
        Db.Ede("INSERT INTO belterex.INDICATIF_OC (CpCheptel, Cheptel, Indicatif, TDDebAff, TDFinAff) VALUES ('FR', $1, '111111', '2015-01-01', '2016-01-01'), ('FR', $1, '222222', '2016-01-01', NULL)", num)
        Db.Ede("INSERT INTO belterex.MVT (CpBovin, Bovin, CpCheptel, Cheptel, TDentree, TDSortie, Sexe, TDNais) VALUES
                ('FR', $2, 'FR', $1, '2020-01-01', NULL, '2', '2019-01-01'), ('FR', $3, 'FR', $1, '2020-01-01', '2021-01-01', '1', '2019-01-01')", num, Db.NouveauNumero(), Db.NouveauNumero())
        Db.Ede("INSERT INTO belterex.EDI (Cheptel, TDaEdit, NbPages, TypDoc, TDaDebPer, TDaFinPer) VALUES
                ($1, '2024-01-10 10:00', 3, 'B', '2023-01-01', '2023-12-31'), ($1, '2024-02-10 10:00', 1, 'O', '2023-01-01', '2023-12-31')", num)
        Db.Ede("INSERT INTO stats.ETAT_STOCK_N98 (CpCheptel, NumCheptel, NbDisponibles, NbUtilisees, DMAJ) VALUES ('FR', $1, 7, 3, '2024-01-01')", num)
        ' Type-4 tags with CodUtil 0 make up the available stock, so one of these two rows shows
        ' up. The count of 7 comes from ETAT_STOCK_N98 instead.
        Db.Ede("INSERT INTO belterex.SKB (Cheptel, TypeBou, CodUtil, CpBovin, Bovin) VALUES ($1, '4', 0, 'FR', $2), ($1, '4', 1, 'FR', $3)", num, Db.NouveauNumero(), Db.NouveauNumero())
        Db.Ede("INSERT INTO stats.STAT_TYPE_NOTIF (CpCheptel, NumCheptel, TypeNotif, LibTypeNotif, NbNotif) VALUES ('FR', $1, 'WEB', 'Internet', 12)", num)

        Dim chept = Cheptel.Load(New IdentifiantCheptel("FR", num))
        Assert.Equal("Lieu-dit Site", chept.AdresseSite.Adresse1)
        ' Read through IAdresse, the ADR name keeps its star, whereas AdresseCourrier in the
        ' address test removes stars.
        Assert.Equal("GAEC*", DirectCast(chept, IAdresse).Nom)
        ' The billing address and current holder both come from the DETENTEUR row, giving civility
        ' plus name.
        Assert.Equal("M. MULLER", DirectCast(chept.AdresseFacturation, ISimpleAdresse).NomComplet)
        Assert.Equal("LAIT", chept.InfoCheptelCategorie)
        Assert.True(chept.InfoCheptel.EstActifBovins)
        ' The active unit gives sector T01, and the sector gives the agent's full name.
        Assert.Equal(ul, chept.UniteLaitiereActive.NumeroUL)
        Assert.Equal("T01", chept.SecteurCL)
        Assert.Equal("DURAND Paul", chept.NomAgentCL)
        Assert.Equal("M. MULLER", chept.DetenteurActuel.NomComplet)
        Assert.Equal("MULLER@ede.fr", chept.Mail)
        Assert.Equal(det, Assert.Single(chept.PeriodesConduite).NumDetenteur)
        Assert.Equal(2, chept.PeriodesActivite.Count)
        ' Of the two sheep productions, the open one from 2018 is active; the herd has none for
        ' species P.
        Assert.Equal(D(2018, 1, 1), chept.GetProductionActive("O").DateDebutProduction)
        Assert.Null(chept.GetProductionActive("P"))
        Assert.Equal("Porcherie", Assert.Single(chept.GetEntitesActives("P")).Nom)
        Assert.Equal(2, chept.GetEntites("P").Count)
        Assert.Equal("222222", chept.IndicatifOvinCaprinActif.Indicatif)
        ' Only the animal without an exit date is present.
        Assert.Equal(1, chept.NombreBovinsPresents)
        Assert.Single(chept.InventaireBovinsPresents)
        ' Both editions cover 2023; the boolean selects between the B and O document types.
        Assert.Equal("B", chept.EditionsBelterex.GetLastEditionLivreBovin(New Annee(2023), True).TypeDocument)
        Assert.Equal("O", chept.EditionsBelterex.GetLastEditionLivreBovin(New Annee(2023), False).TypeDocument)
        Assert.Equal(7, chept.EtatStockN98.NombreDisponibles)
        Assert.Single(chept.StockN98Disponible)
        Assert.Equal(12, Assert.Single(chept.StatsTypeNotification).NombreNotifications)
    End Sub

    <Fact>
    Public Sub Cheptel_SansSousDonnees_ValeursVidesSansErreur()
        Db.Connecter()
        ' Only a TIERS row and a unit ceased in 2010: every related item must come back empty,
        ' Nothing or zero without raising.
        Dim num = Db.NouveauNumero()
        InsererTiers(num, Db.NouveauNumero(), #2015-01-01#, Nothing)
        Db.Ede("INSERT INTO belterex.CL_UL (CpUL, UL, Cheptel, SectCL, DtCessation) VALUES ('FR', $1, $2, 'T01', '2010-01-01')", Db.NouveauNumero(), num)

        Dim chept = Cheptel.Load(New IdentifiantCheptel("FR", num))
        Assert.Null(chept.UniteLaitiereActive)
        Assert.Equal("", chept.SecteurCL)
        Assert.Null(chept.DetenteurActuel)
        Assert.Equal("", chept.Mail)
        Assert.Equal(0, chept.NombreBovinsPresents)
        ' The inventory is Nothing while the periods and editions are empty collections, so
        ' callers must handle both forms.
        Assert.Null(chept.InventaireBovinsPresents)
        Assert.Empty(chept.PeriodesConduite)
        Assert.Empty(chept.EditionsBelterex)
        Assert.Null(chept.IndicatifOvinCaprinActif)
        Assert.False(chept.EstAbonneNotifElec)
        Assert.Equal("", chept.InfoCheptelCategorie)
        ' With no ADR row the name falls back to the TIERS name.
        Assert.Equal("TIERS " & num, DirectCast(chept, IAdresse).Nom)
        Dim det = chept.NumeroDetenteurActuel, debut = D(2015, 1, 1).ToShortDateString
        ' No holder row leaves an empty denomination and commune. Three spaces then separate the
        ' dash from the bracket: ' - ', the empty denomination, a space, the empty commune and '
        ' ('.
        Assert.Equal($"FR {num} [FR {det}] -   ({debut}- Pas de fin)", chept.LibelleTiersComplet)
        Assert.Equal($"FR {det} - ", chept.LibelleNumeroDetenteurNom)
        Assert.Equal($"FR {det} -  ({debut}- Pas de fin)", chept.LibelleNumeroDetenteurNomDate)
        Assert.Equal("", chept.LibelleDenominationSeul)
        ' An empty denomination still carries the space before the period.
        Assert.Equal($" ({debut}- Pas de fin)", chept.LibelleDenominationDate)
    End Sub

    <Fact>
    Public Sub CheptelVosgienne_Load_SonDetenteurRvgEtSesLibelles()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), det = Db.NouveauNumero(), autre = Db.NouveauNumero(), sansDet = Db.NouveauNumero()
        ' TypeTiers 16 rows are read as Vosgienne herds: num is linked to det until mid-2020, and
        ' sansDet is its own holder with no RVG_DETENTEUR row. autre's row has TypeTiers 1 and is
        ' not found.
        Db.Ede("INSERT INTO belterex.RVG_CHEPTEL (TypeTiers, CpTiers, NumeroTiers, NumDetenteur, DateDebutActivite, DateFinActivite) VALUES
                (16, 'FR', $1, $2, '2012-01-01', '2020-06-30'), (1, 'FR', $3, $2, '2012-01-01', NULL), (16, 'FR', $4, $4, '2012-01-01', NULL)", num, det, autre, sansDet)
        InsererDetenteur("RVG_DETENTEUR", det, "VOSGES")

        Dim chept = CheptelVosgienne.Load(New IdentifiantCheptel("FR", num))
        ' The holder, mail and names are read from RVG_DETENTEUR, and the closed link still gives
        ' the current holder.
        Assert.Equal("M. VOSGES", chept.DetenteurActuel.NomComplet)
        Assert.Equal("VOSGES@ede.fr", chept.Mail)
        Assert.Equal("M. VOSGES", chept.LibelleDenominationSeul)
        Assert.Equal($"FR {num} [FR {det}] - M. VOSGES Colmar ({D(2012, 1, 1).ToShortDateString}-{D(2020, 6, 30).ToShortDateString})", chept.LibelleTiersComplet)
        Assert.Equal($"FR {det} - M. VOSGES", chept.LibelleNumeroDetenteurNom)
        Assert.Equal("", chept.InfoCheptelCategorie)
        Assert.Null(CheptelVosgienne.Load(New IdentifiantCheptel("FR", autre)))
        ' Without a holder row the labels keep their separators around empty parts, as for
        ' ordinary herds.
        Dim orphelin = CheptelVosgienne.Load(New IdentifiantCheptel("FR", sansDet))
        Assert.Equal($"FR {sansDet} [FR {sansDet}] -   ({D(2012, 1, 1).ToShortDateString}- Pas de fin)", orphelin.LibelleTiersComplet)
        Assert.Equal("", orphelin.LibelleDenominationSeul)
        Assert.Equal($"FR {sansDet} - ", orphelin.LibelleNumeroDetenteurNom)
    End Sub

    <Fact>
    Public Sub Detenteurs_PeriodesDeConduiteEtActives()
        Db.Connecter()
        Dim det = Db.NouveauNumero(), c1 = Db.NouveauNumero(), c2 = Db.NouveauNumero()
        InsererDetenteur("DETENTEUR", det, "DUPONT")
        InsererDetenteur("RVG_DETENTEUR", det, "DUPONT")
        ' The same two conduct periods go to both the ordinary and the Vosgienne tables: c1 closed
        ' at the end of 2014, and c2 open.
        For Each table In {"CONDUITE_CHEPTEL", "RVG_CONDUITE_CHEPTEL"}
            Db.Ede($"INSERT INTO belterex.{table} (PaysCheptel, NumCheptel, PaysDetenteur, NumDetenteur, DtDebut, DtFin) VALUES
                    ('FR', $1, 'FR', $3, '2010-01-01', '2014-12-31'), ('FR', $2, 'FR', $3, '2015-01-01', NULL)", c1, c2, det)
        Next
        ' A further ordinary period without a herd, from 2000, gives the ordinary holder a third
        ' period that the Vosgienne one lacks.
        Db.Ede("INSERT INTO belterex.CONDUITE_CHEPTEL (PaysDetenteur, NumDetenteur, DtDebut, DtFin) VALUES ('FR', $1, '2000-01-01', '2001-01-01')", det)

        Dim holder = Detenteur.Load("FR", det)
        Assert.Equal("Colmar", holder.Commune)
        Assert.Equal(3, holder.PeriodesConduite.Count)
        ' The herd-less 2000 period comes first. Its identity is the empty herd label followed by
        ' its start date in brackets.
        Assert.Equal($" ({D(2000, 1, 1).ToShortDateString})", holder.PeriodesConduite(0).IdentiteEntiteMetier)
        ' Only c2's open period is active.
        Assert.Equal(c2, Assert.Single(holder.PeriodesConduiteActives).NumeroCheptel.Numero)
        Dim vosgien = DetenteurVosgienne.Load("FR", det)
        Assert.Equal(2, vosgien.PeriodesConduite.Count)
        Assert.Equal(c2, Assert.Single(vosgien.PeriodesConduiteActives).NumeroCheptel.Numero)
        ' Loading by herd gives that herd's period alone, with c1's end on 31 December 2014.
        Assert.Equal(D(2014, 12, 31), Assert.Single(PeriodeConduiteCheptelCollection.Load(New IdentifiantCheptel("FR", c1))).DateFinConduite)
        Assert.Equal(det, Assert.Single(PeriodeConduiteCheptelVosgienneCollection.Load(New IdentifiantCheptel("FR", c2))).NumDetenteur)
        ' An unknown holder gives Nothing.
        Assert.Null(Detenteur.Load("FR", Db.NouveauNumero()))
    End Sub

    <Fact>
    Public Sub Adresses_CourrierEtSite_SansEtoile()
        Db.Connecter()
        Dim num = Db.NouveauNumero()
        ' The name and the site's first address line are stored between stars, which the address
        ' objects strip.
        Db.Ede("INSERT INTO belterex.ADR (CpCheptel, Cheptel, Civil, Nom, Adresse, CPostal, Commune, Departement, AdrSpec) VALUES ('FR', $1, 'M.', '*SCHMITT*', '3 rue Neuve', '67000', 'Strasbourg', '67', false)", num)
        Db.Ede("INSERT INTO belterex.CHEPID (COPACH, NUCHEP, ADRES1, COPOST, Commune, NUDEPA, NUCOMM, COTYEI) VALUES ('FR', $1, '*Ferme*', '67100', 'Illkirch', '67', '218', 'L')", num)
        Dim id As New IdentifiantCheptel("FR", num)

        Dim courrier = AdresseCourrier.Load(id)
        Assert.Equal("SCHMITT", courrier.Nom)
        Assert.Equal("M. SCHMITT", courrier.NomComplet)
        ' The formatted courrier address puts full name, street, and postcode with commune on
        ' separate lines joined by Environment.NewLine.
        Assert.Equal(String.Join(Environment.NewLine, "M. SCHMITT", "3 rue Neuve", "67000 Strasbourg"), courrier.AdresseCompleteFormatted)
        Dim site = AdresseSite.Load(id)
        ' The site address has no name line, only its stripped first line and the postcode with
        ' commune.
        Assert.Equal(String.Join(Environment.NewLine, "Ferme", "67100 Illkirch"), site.AdresseCompleteFormatted)
        Assert.Equal("218", site.NumCommune)
        ' A herd with no CHEPID row has no site address.
        Assert.Null(AdresseSite.Load(New IdentifiantCheptel("FR", Db.NouveauNumero())))
    End Sub

    <Fact>
    Public Sub EntiteTracabilite_PeriodesLibellesEtRattachements()
        Db.Connecter()
        References()
        Dim ent = Db.NouveauNumero(), vide = Db.NouveauNumero(), num = Db.NouveauNumero()
        ' ent has species Z7, a starred name and a capacity; vide has species P and nothing else.
        Db.Ede("INSERT INTO belterex.ENT (CpEntite, Entite, Espece, NomEntite, Capacite, NomCommune) VALUES ('FR', $1, 'Z7', '*Poulailler*', 5000, 'Erstein'), ('FR', $2, 'P', NULL, NULL, NULL)", ent, vide)
        ' ent's elementary species changes from P to Z7 at the start of 2018.
        Db.Ede("INSERT INTO belterex.ENT_PRD (CpEntite, Entite, EspeceElem, TDDebPrd, TDFinPrd) VALUES ('FR', $1, 'P', '2015-01-01', '2018-01-01'), ('FR', $1, 'Z7', '2018-01-01', NULL)", ent)
        Db.Ede("INSERT INTO belterex.RAT (CpCheptel, Cheptel, CpEntite, Entite, Espece, TDDebRa) VALUES ('FR', $1, 'FR', $2, 'P', '2015-01-01'), ('FR', $1, 'FR', $3, 'V', '2016-01-01')", num, vide, ent)

        Dim unite = EntiteTracabilite.Load("FR", ent)
        Assert.Equal("Poulailler", unite.Nom)
        ' The species and elementary species labels come from the references inserted by
        ' References; the capacity is read as a Long.
        Assert.Equal("Espèce Z7", unite.LibelleEspece)
        Assert.Equal(5000L, unite.Capacite)
        Assert.Equal("Porc", unite.Periodes(0).LibelleEspeceElementaire)
        Assert.Equal("Poulet Z7", unite.DernierePeriode.LibelleEspeceElementaire)
        Assert.Equal(D(2018, 1, 1), unite.DernierePeriode.DateDebutPeriode)
        ' vide has no production period, so it has no last period.
        Assert.Null(EntiteTracabilite.Load("FR", vide).DernierePeriode)
        ' The herd is attached to vide with species P and to ent with V, so the first reads as a
        ' pig attachment and the second as a poultry one.
        Dim rats = RatachementEntiteCollection.Load(New IdentifiantCheptel("FR", num))
        Assert.True(RatachementEntite.EstRattachementPorc(rats(0)))
        Assert.False(RatachementEntite.EstRattachementVolaille(rats(0)))
        Assert.True(RatachementEntite.EstRattachementVolaille(rats(1)))
        Assert.Equal(ent, rats(1).EntiteTracabilite.NumEntite)
    End Sub

    <Fact>
    Public Sub AboNotifElec_CheptelServicePackEtActifs()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), service = "S" & Db.NouveauNumero(), pack = "BO" & Db.NouveauNumero(), packOC = "OC" & Db.NouveauNumero()
        Dim fin = Date.Today.AddYears(1)
        ' Service A opens 2020-03-10 without end, B opens 2020-03-04 and ends a year from today,
        ' and C covered 2019 only. A and B share the service and the BO pack, while C has the OC
        ' pack.
        Db.Ede("INSERT INTO belterex.ABO_INTERNET (Cheptel, Civil, Adresse, CPostal, Commune, Service, TDatDebAbo, TDatFinAbo, CodeService, CodePack) VALUES
                ($1, 'GAEC*', '1 rue', '67000', 'Obernai', 'Service A', '2020-03-10', NULL, $2, $3),
                ($1, 'GAEC*', '1 rue', '67000', 'Obernai', 'Service B', '2020-03-04', $5, $2, $3),
                ($1, 'GAEC*', '1 rue', '67000', 'Obernai', 'Service C', '2019-01-01', '2019-12-31', 'X', $4)", num, service, pack, packOC, fin)
        Dim id As New IdentifiantCheptel("FR", num)
        Dim le2021 = D(2021, 1, 1)

        Dim abo = AboNotifElec.Load(id, "Service A")
        ' The star after the name is removed.
        Assert.Equal("GAEC", abo.Nom)
        Assert.True(abo.EstActif)
        Assert.True(AboNotifElec.Load(id, "Service B").EstActif)
        Assert.False(AboNotifElec.Load(id, "Service C").EstActif)
        Assert.Equal(3, AboNotifElecCollection.Load(id).Count)
        ' On 1 January 2021 A and B are active.
        Assert.Equal(2, AboNotifElecCollection.LoadActif(id, le2021).Count)
        Assert.Equal(2, AboNotifElecCollection.LoadService(service).Count)
        ' On 5 March 2020 only B has started.
        Assert.Single(AboNotifElecCollection.LoadServiceActif(service, D(2020, 3, 5)))
        Assert.Equal(2, AboNotifElecCollection.LoadPack(pack).Count)
        ' No subscription of the pack had started by 1 January 2020.
        Assert.Empty(AboNotifElecCollection.LoadPackActif(pack, D(2020, 1, 1)))
        ' Cheptel.Load needs the herd's TIERS row, added only now.
        InsererTiers(num, num, #2015-01-01#, Nothing)
        Dim chept = Cheptel.Load(id)
        ' The earliest start among the bovine pack's subscriptions active in 2021 is B's,
        ' 2020-03-04. The sheep-goat pack ended in 2019, so it is inactive in 2021 but gives
        ' 2019-01-01 at mid-2019.
        Assert.Equal(D(2020, 3, 4), AboNotifElecCollection.DateMinimumActifBovin(chept, le2021))
        Assert.True(AboNotifElecCollection.EstActifBovin(chept, le2021))
        Assert.False(AboNotifElecCollection.EstActifOvinCaprin(chept, le2021))
        Assert.Equal(D(2019, 1, 1), AboNotifElecCollection.DateMinimumActifOvinCaprin(chept, D(2019, 6, 1)))
        Assert.True(chept.EstAbonneNotifElec)
        ' No table comes back when the server cannot be reached: the empty date, not an error.
        Try
            ' Port 1 on the local address serves as a server that nothing answers on.
            Lordaren.Elevage.Objets.Contexte = New Lordaren.Elevage.Objets.ContexteExecution(New Lordaren.Core.Data.ServeurSql("127.0.0.1", 1))
            Assert.Equal(Nothing, AboNotifElecCollection.DateMinimumActifBovin(chept, le2021))
            Assert.False(AboNotifElecCollection.EstActifOvinCaprin(chept, le2021))
        Finally
            ' The context is shared by every later test, so it is set back to Db.Serveur even when
            ' an assertion fails.
            Lordaren.Elevage.Objets.Contexte = New Lordaren.Elevage.Objets.ContexteExecution(Db.Serveur)
        End Try
    End Sub

    <Fact>
    Public Sub SuiviApcaRecensementOCEtDocumentsCirculation()
        Db.Connecter()
        Dim num = Db.NouveauNumero(), periode = Db.NouveauNumero()
        ' A fresh period number keeps the by-period query from seeing other herds' rows.
        Db.Ede("INSERT INTO belterex.V_SUIVI_APCA (CpCheptel, Cheptel, Critere, Libelle, Periode, Valeur) VALUES ('FR', $1, 'TB', 'Taux butyreux', $2, 41.5), ('FR', $1, 'TP', 'Taux protéique', $2, 33.2)", num, periode)
        ' The view is filled without a column list, so the values follow its column order; the
        ' 2023 row's counts are ten times the 2021 ones.
        Db.Ede("INSERT INTO belterex.V_RECENSEMENT_OC VALUES
                ('FR', $1, '2021', '2022', 1, 2, 3, 4, 5, 6, 7, 8, 9, 10), ('FR', $1, '2023', '2024', 10, 20, 30, 40, 50, 60, 70, 80, 90, 100)", num)
        Db.Ede("INSERT INTO belterex.CIRC (NumDoc, CpCheptelNot, CheptelNot, CpCheptelProv, CheptelProv, DtNotif, ModeNotif, NbOvins, NbCaprins) VALUES
                ($2, 'FR', $1, 'FR', $1, '2023-02-01', 'W', 10, NULL), ($3, 'FR', $1, NULL, NULL, '2023-03-01', 'P', 2, 3), ($4, 'FR', $1, NULL, NULL, '2024-01-01', 'W', 1, 1)",
               num, Db.NouveauNumero(), Db.NouveauNumero(), Db.NouveauNumero())
        Dim id As New IdentifiantCheptel("FR", num)

        Assert.Equal(41.5D, SuiviApca.Load(id, periode, "TB").Valeur)
        Assert.Equal(2, SuiviApcaCollection.Load(id, periode).Count)
        Assert.Equal("Taux protéique", Assert.Single(SuiviApcaCollection.Load(periode, "TP")).Libelle)
        Dim rec = RecensementOC.Load(id, New Annee(2021))
        ' 15 and 40 equal none of the ten inserted counts, so TotalOvins and TotalCaprins sum
        ' several columns of the 2021 row.
        Assert.Equal(3, rec.TotalOvinsAnneePassee)
        Assert.Equal(7, rec.TotalOvinsReproducteurs)
        Assert.Equal(15, rec.TotalOvins)
        Assert.Equal(40, rec.TotalCaprins)
        ' The minimum year is 2021. The maximum up to 2022 is also 2021, because the 2023 row lies
        ' past that year.
        Assert.Equal("2021", RecensementOC.LoadMinAnnee(id).AnneeBdni.Notation4Chiffres)
        Assert.Equal("2021", RecensementOC.LoadMaxAnnee(id, New Annee(2022)).AnneeBdni.Notation4Chiffres)
        Assert.Equal(2, RecensementOCCollection.Load(id).Count)
        ' Three documents notify this herd, two in 2023 and one in 2024. Of the 2023 ones, only
        ' the first has mode W and names this herd as provenance.
        Assert.Equal(3, DocumentCircOCCollection.Load(id).Count)
        Assert.Equal(2, DocumentCircOCCollection.Load(id, D(2023, 1, 1), D(2023, 12, 31)).Count)
        Assert.Equal(num, Assert.Single(DocumentCircOCCollection.Load(id, D(2023, 1, 1), D(2023, 12, 31), "W")).NumeroCheptelProvenance.Numero)
    End Sub

End Class
