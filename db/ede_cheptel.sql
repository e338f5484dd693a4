-- Herds and holders: holders, Vosges herds, addresses, characteristics, dairy unit, periods,
-- traceability units, sheep/goat marks, cattle present, prints, N98 stock, notifications,
-- subscriptions, APCA follow-up, sheep/goat census and circulation documents.


-- ===================================================================== Holders (BaseDetenteur.vb)

CREATE TABLE belterex.DETENTEUR (
    PaysDetenteur varchar NOT NULL,
    NumDetenteur  varchar NOT NULL,
    Civil         varchar,
    Nom           varchar,
    Adresse       varchar,
    Adresse2      varchar,
    CPostal       varchar,
    Commune       varchar,
    Tel1          varchar,
    Tel2          varchar,
    Fax           varchar,
    Mail          varchar,
    PRIMARY KEY (PaysDetenteur, NumDetenteur)
);

CREATE TABLE belterex.RVG_DETENTEUR (LIKE belterex.DETENTEUR INCLUDING ALL);

CREATE FUNCTION belterex.sp_get_DETENTEUR(PaysDetenteur text, NumDetenteur text)
RETURNS SETOF belterex.DETENTEUR LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.DETENTEUR d
    WHERE d.PaysDetenteur = sp_get_DETENTEUR.PaysDetenteur AND d.NumDetenteur = sp_get_DETENTEUR.NumDetenteur;
$$;

CREATE FUNCTION belterex.sp_get_V_RVG_Detenteur(PaysDetenteur text, NumDetenteur text)
RETURNS SETOF belterex.RVG_DETENTEUR LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_DETENTEUR d
    WHERE d.PaysDetenteur = sp_get_V_RVG_Detenteur.PaysDetenteur AND d.NumDetenteur = sp_get_V_RVG_Detenteur.NumDetenteur;
$$;


-- ===================================================================== Vosges herds (CheptelVosgienne.vb), as InterServices' dbo.TIERS

CREATE TABLE belterex.RVG_CHEPTEL (
    TypeTiers            integer   NOT NULL,
    CpTiers              varchar   NOT NULL,
    NumeroTiers          varchar   NOT NULL,
    NumDetenteur         varchar   NOT NULL,
    DateDebutActivite    timestamp NOT NULL,
    DateFinActivite      timestamp,
    Civil                varchar,
    Nom                  varchar,
    Adresse              varchar,
    Adresse2             varchar,
    CPostal              varchar,
    Commune              varchar,
    Tel1                 varchar,
    Tel2                 varchar,
    Fax                  varchar,
    Mail                 varchar,
    IdEntrepriseOctagri  integer,
    IdEntrepriseBellemex integer,
    PRIMARY KEY (NumeroTiers, DateDebutActivite)
);

-- The herd's latest row.
CREATE FUNCTION belterex.sp_get_V_RVG_CheptelAsTiers(NumeroTiers text)
RETURNS SETOF belterex.RVG_CHEPTEL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_CHEPTEL c WHERE c.NumeroTiers = sp_get_V_RVG_CheptelAsTiers.NumeroTiers
    ORDER BY c.DateDebutActivite DESC LIMIT 1;
$$;


-- ===================================================================== Management periods (BasePeriodeConduiteCheptel.vb)

CREATE TABLE belterex.CONDUITE_CHEPTEL (
    PaysCheptel   varchar,
    NumCheptel    varchar,
    PaysDetenteur varchar,
    NumDetenteur  varchar,
    DtDebut       timestamp NOT NULL,
    DtFin         timestamp
);

CREATE TABLE belterex.RVG_CONDUITE_CHEPTEL (LIKE belterex.CONDUITE_CHEPTEL);

CREATE FUNCTION belterex.sp_getcol_CONDUITE_CHEPTEL_Cheptel(PaysCheptel text, NumCheptel text)
RETURNS SETOF belterex.CONDUITE_CHEPTEL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CONDUITE_CHEPTEL c
    WHERE c.PaysCheptel = sp_getcol_CONDUITE_CHEPTEL_Cheptel.PaysCheptel AND c.NumCheptel = sp_getcol_CONDUITE_CHEPTEL_Cheptel.NumCheptel
    ORDER BY c.DtDebut;
$$;

CREATE FUNCTION belterex.sp_getcol_CONDUITE_CHEPTEL_Detenteur(PaysDetenteur text, NumDetenteur text)
RETURNS SETOF belterex.CONDUITE_CHEPTEL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CONDUITE_CHEPTEL c
    WHERE c.PaysDetenteur = sp_getcol_CONDUITE_CHEPTEL_Detenteur.PaysDetenteur AND c.NumDetenteur = sp_getcol_CONDUITE_CHEPTEL_Detenteur.NumDetenteur
    ORDER BY c.DtDebut;
$$;

CREATE FUNCTION belterex.sp_getcol_V_RVG_ConduiteCheptel_Cheptel(PaysCheptel text, NumCheptel text)
RETURNS SETOF belterex.RVG_CONDUITE_CHEPTEL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_CONDUITE_CHEPTEL c
    WHERE c.PaysCheptel = sp_getcol_V_RVG_ConduiteCheptel_Cheptel.PaysCheptel AND c.NumCheptel = sp_getcol_V_RVG_ConduiteCheptel_Cheptel.NumCheptel
    ORDER BY c.DtDebut;
$$;

CREATE FUNCTION belterex.sp_getcol_V_RVG_ConduiteCheptel_Detenteur(PaysDetenteur text, NumDetenteur text)
RETURNS SETOF belterex.RVG_CONDUITE_CHEPTEL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_CONDUITE_CHEPTEL c
    WHERE c.PaysDetenteur = sp_getcol_V_RVG_ConduiteCheptel_Detenteur.PaysDetenteur AND c.NumDetenteur = sp_getcol_V_RVG_ConduiteCheptel_Detenteur.NumDetenteur
    ORDER BY c.DtDebut;
$$;


-- ===================================================================== Addresses (AdresseCourrier.vb, AdresseSite.vb)

CREATE TABLE belterex.ADR (
    CpCheptel   varchar NOT NULL,
    Cheptel     varchar NOT NULL,
    Civil       varchar,
    Nom         varchar,
    Adresse     varchar,
    Adresse2    varchar,
    CPostal     varchar,
    Commune     varchar,
    Tel1        varchar,
    Tel2        varchar,
    Fax         varchar,
    Departement varchar,
    AdrSpec     boolean NOT NULL,
    PRIMARY KEY (CpCheptel, Cheptel)
);

CREATE FUNCTION belterex.sp_get_ADR(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.ADR LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ADR a WHERE a.CpCheptel = sp_get_ADR.CpCheptel AND a.Cheptel = sp_get_ADR.Cheptel;
$$;

CREATE TABLE belterex.CHEPID (
    COPACH  varchar NOT NULL,
    NUCHEP  varchar NOT NULL,
    ADRES1  varchar,
    ADRES2  varchar,
    COPOST  varchar,
    Commune varchar,
    NUDEPA  varchar,
    NUCOMM  varchar,
    COTYEI  varchar,
    PRIMARY KEY (COPACH, NUCHEP)
);

CREATE FUNCTION belterex.sp_get_CHEPID(COPACH text, NUCHEP text)
RETURNS SETOF belterex.CHEPID LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CHEPID c WHERE c.COPACH = sp_get_CHEPID.COPACH AND c.NUCHEP = sp_get_CHEPID.NUCHEP;
$$;


-- ===================================================================== Characteristics (InfoCheptel.vb)

CREATE TABLE belterex.CHS (
    CpCheptel varchar NOT NULL,
    Cheptel   varchar NOT NULL,
    AdhHCP boolean NOT NULL DEFAULT false, AdhCCBV boolean NOT NULL DEFAULT false, AdhFil boolean NOT NULL DEFAULT false,
    AdhCIA boolean NOT NULL DEFAULT false, AdhGDS boolean NOT NULL DEFAULT false, AdhCL boolean NOT NULL DEFAULT false,
    AtelEngr boolean NOT NULL DEFAULT false, ProdComm boolean NOT NULL DEFAULT false, ProdEmb boolean NOT NULL DEFAULT false,
    GenVia boolean NOT NULL DEFAULT false, GenLai boolean NOT NULL DEFAULT false, ProdRepro boolean NOT NULL DEFAULT false,
    NaisEngr boolean NOT NULL DEFAULT false, VacLai boolean NOT NULL DEFAULT false, VeauSSMer boolean NOT NULL DEFAULT false,
    VeauSev boolean NOT NULL DEFAULT false, BovPens boolean NOT NULL DEFAULT false, VeauBouc boolean NOT NULL DEFAULT false,
    NaisBrout boolean NOT NULL DEFAULT false, CaprinLai boolean NOT NULL DEFAULT false, CaprinVia boolean NOT NULL DEFAULT false,
    OvinLai boolean NOT NULL DEFAULT false, OvinVia boolean NOT NULL DEFAULT false, Chevaux boolean NOT NULL DEFAULT false,
    AviCuni boolean NOT NULL DEFAULT false, Apicult boolean NOT NULL DEFAULT false, Piscicult boolean NOT NULL DEFAULT false,
    FlagDAB boolean NOT NULL DEFAULT false, Habilit boolean NOT NULL DEFAULT false, PorcEngr boolean NOT NULL DEFAULT false,
    PorcNaisEng boolean NOT NULL DEFAULT false, PorcNais boolean NOT NULL DEFAULT false, CodEdiRecap boolean NOT NULL DEFAULT false,
    GrBovins boolean NOT NULL DEFAULT false, GrOvins boolean NOT NULL DEFAULT false, GrCaprins boolean NOT NULL DEFAULT false,
    GrPorcins boolean NOT NULL DEFAULT false, GrVolailleLapin boolean NOT NULL DEFAULT false,
    GrPisciculture boolean NOT NULL DEFAULT false, GrApiculture boolean NOT NULL DEFAULT false,
    GrEquins boolean NOT NULL DEFAULT false, HabilR2 boolean NOT NULL DEFAULT false,
    Agenthabit varchar, TypeRecap varchar, LambX varchar, LambY varchar, LambRef varchar, TypExp varchar,
    GrpV varchar, Categorie varchar, DerNumFolEdi integer, DerNumFolSai integer,
    TDaAniListe timestamp, TDaDerEdiListe timestamp, TDaAniLivBov timestamp, TDaDerEdiLivBov timestamp,
    TDContratDet timestamp, Electro varchar, TDContratCPB timestamp, FabR2 varchar, FabN98 varchar, TDElectro timestamp,
    PRIMARY KEY (CpCheptel, Cheptel)
);

CREATE FUNCTION belterex.sp_get_CHS(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.CHS LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CHS c WHERE c.CpCheptel = sp_get_CHS.CpCheptel AND c.Cheptel = sp_get_CHS.Cheptel;
$$;


-- ===================================================================== Dairy unit (UniteLaitiere.vb)

CREATE TABLE belterex.CL_UL (
    CpUL        varchar NOT NULL,
    UL          varchar NOT NULL,
    Cheptel     varchar NOT NULL,
    SectCL      varchar,
    CodeClef    boolean,
    DtCessation timestamp,
    PRIMARY KEY (CpUL, UL)
);

-- The herd's unit: the one still active, else the one ceased last.
CREATE FUNCTION belterex.sp_get_CL_UL_Cheptel(Cheptel text)
RETURNS SETOF belterex.CL_UL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_UL u WHERE u.Cheptel = sp_get_CL_UL_Cheptel.Cheptel
    ORDER BY u.DtCessation DESC NULLS FIRST LIMIT 1;
$$;

-- ref.CL_SECTEUR and its functions are in db/ede_cl.sql.

-- ===================================================================== Activity and production periods (PeriodeActiviteCheptel.vb, PeriodeProduction.vb)

CREATE TABLE belterex.CHEPAC (
    COPACH varchar   NOT NULL,
    NUCHEP varchar   NOT NULL,
    DACRCH timestamp NOT NULL,
    DACECH timestamp,
    PRIMARY KEY (COPACH, NUCHEP, DACRCH)
);

CREATE FUNCTION belterex.sp_get_CHEPAC(COPACH text, NUCHEP text)
RETURNS SETOF belterex.CHEPAC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CHEPAC c WHERE c.COPACH = sp_get_CHEPAC.COPACH AND c.NUCHEP = sp_get_CHEPAC.NUCHEP
    ORDER BY c.DACRCH;
$$;

CREATE TABLE belterex.PRD (
    CpCheptel varchar   NOT NULL,
    Cheptel   varchar   NOT NULL,
    Espece    varchar   NOT NULL,
    TDDebPr   timestamp NOT NULL,
    TDFinPr   timestamp,
    PRIMARY KEY (CpCheptel, Cheptel, Espece, TDDebPr)
);

CREATE FUNCTION belterex.sp_getcol_PRD(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.PRD LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.PRD p WHERE p.CpCheptel = sp_getcol_PRD.CpCheptel AND p.Cheptel = sp_getcol_PRD.Cheptel
    ORDER BY p.TDDebPr;
$$;


-- ===================================================================== Traceability units (EntiteTracabilite*.vb, RatachementEntite.vb)

CREATE TABLE belterex.ENT (
    CpEntite   varchar NOT NULL,
    Entite     varchar NOT NULL,
    Espece     varchar NOT NULL,
    NomEntite  varchar,
    Capacite   bigint,
    Adresse1   varchar,
    Adresse2   varchar,
    CPostal    varchar,
    Commune    varchar,
    NomCommune varchar,
    PRIMARY KEY (CpEntite, Entite)
);

CREATE FUNCTION belterex.sp_get_ENT(CpEntite text, Entite text)
RETURNS SETOF belterex.ENT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ENT e WHERE e.CpEntite = sp_get_ENT.CpEntite AND e.Entite = sp_get_ENT.Entite;
$$;

-- A unit's production periods.
CREATE TABLE belterex.ENT_PRD (
    CpEntite   varchar   NOT NULL,
    Entite     varchar   NOT NULL,
    EspeceElem varchar   NOT NULL,
    TDDebPrd   timestamp NOT NULL,
    TDFinPrd   timestamp,
    CodeFil    varchar,
    ModeElv    varchar,
    PRIMARY KEY (CpEntite, Entite, TDDebPrd)
);

CREATE FUNCTION belterex.sp_getcol_ENT(CpEntite text, Entite text)
RETURNS SETOF belterex.ENT_PRD LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ENT_PRD p WHERE p.CpEntite = sp_getcol_ENT.CpEntite AND p.Entite = sp_getcol_ENT.Entite
    ORDER BY p.TDDebPrd;
$$;

-- A herd's attachments to units.
CREATE TABLE belterex.RAT (
    CpCheptel varchar   NOT NULL,
    Cheptel   varchar   NOT NULL,
    CpEntite  varchar   NOT NULL,
    Entite    varchar   NOT NULL,
    Espece    varchar   NOT NULL,
    TDDebRa   timestamp NOT NULL,
    TDFinRa   timestamp,
    PRIMARY KEY (CpCheptel, Cheptel, CpEntite, Entite, TDDebRa)
);

CREATE FUNCTION belterex.sp_getcol_RAT(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.RAT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RAT r WHERE r.CpCheptel = sp_getcol_RAT.CpCheptel AND r.Cheptel = sp_getcol_RAT.Cheptel
    ORDER BY r.TDDebRa;
$$;


-- ===================================================================== Sheep/goat flock marks (IndicatifOvinCaprin.vb)

CREATE TABLE belterex.INDICATIF_OC (
    CpCheptel varchar   NOT NULL,
    Cheptel   varchar   NOT NULL,
    Indicatif varchar   NOT NULL,
    TDDebAff  timestamp NOT NULL,
    TDFinAff  timestamp,
    PRIMARY KEY (CpCheptel, Cheptel, Indicatif)
);

CREATE FUNCTION belterex.sp_getcol_INDICATIF_OC(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.INDICATIF_OC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.INDICATIF_OC i WHERE i.CpCheptel = sp_getcol_INDICATIF_OC.CpCheptel AND i.Cheptel = sp_getcol_INDICATIF_OC.Cheptel
    ORDER BY i.TDDebAff;
$$;


-- ===================================================================== Cattle movements on a herd (Mvt.vb, EffectifBovinPresent.vb, Cheptel.vb)

-- belterex.MVT and sp_getcol_MVT_dtrech are in db/ede.sql.

-- The herd's latest exit date; null when no animal ever left it.
CREATE FUNCTION belterex.sp_getmax_MVT_DtSortieCheptel(CpCheptel text, Cheptel text)
RETURNS timestamp LANGUAGE sql STABLE AS $$
    SELECT max(m.TDSortie) FROM belterex.MVT m
    WHERE m.CpCheptel = sp_getmax_MVT_DtSortieCheptel.CpCheptel AND m.Cheptel = sp_getmax_MVT_DtSortieCheptel.Cheptel;
$$;

-- Number of animals on each herd now; no row for a herd with none.
CREATE VIEW belterex.V_MVT_ELEVEUR_BOVIN_ACTIF AS
    SELECT m.CpCheptel, m.Cheptel, count(*)::integer AS NbBovin, left(m.Cheptel, 2) AS Departement
    FROM belterex.MVT m WHERE m.TDSortie IS NULL GROUP BY m.CpCheptel, m.Cheptel;

CREATE FUNCTION belterex.sp_get_V_MVT_ELEVEUR_BOVIN_ACTIF(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.V_MVT_ELEVEUR_BOVIN_ACTIF LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_MVT_ELEVEUR_BOVIN_ACTIF v
    WHERE v.CpCheptel = sp_get_V_MVT_ELEVEUR_BOVIN_ACTIF.CpCheptel AND v.Cheptel = sp_get_V_MVT_ELEVEUR_BOVIN_ACTIF.Cheptel;
$$;


-- ===================================================================== Belterex prints (HistoBelterexEdit.vb)

CREATE TABLE belterex.EDI (
    Cheptel     varchar   NOT NULL,
    TDaEdit     timestamp NOT NULL,
    NbPages     smallint  NOT NULL,
    TypDoc      varchar   NOT NULL,
    PremFolio   smallint,
    NbBovValid  smallint,
    NbBovAValid smallint,
    TDaDebPer   timestamp,
    TDaFinPer   timestamp,
    PRIMARY KEY (Cheptel, TDaEdit, TypDoc)
);

CREATE FUNCTION belterex.sp_getcol_EDI(Cheptel text)
RETURNS SETOF belterex.EDI LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.EDI e WHERE e.Cheptel = sp_getcol_EDI.Cheptel ORDER BY e.TDaEdit;
$$;


-- ===================================================================== Statistics (Statistiques/EtatStockN98.vb, StatTypeNotif.vb)

CREATE TABLE stats.ETAT_STOCK_N98 (
    CpCheptel         varchar   NOT NULL,
    NumCheptel        varchar   NOT NULL,
    NbDisponibles     integer,
    NbUtilisees       integer,
    DtDernAttribution timestamp,
    DMAJ              timestamp NOT NULL,
    PRIMARY KEY (CpCheptel, NumCheptel)
);

CREATE FUNCTION stats.sp_get_ETAT_STOCK_N98(CpCheptel text, NumCheptel text)
RETURNS SETOF stats.ETAT_STOCK_N98 LANGUAGE sql STABLE AS $$
    SELECT * FROM stats.ETAT_STOCK_N98 s WHERE s.CpCheptel = sp_get_ETAT_STOCK_N98.CpCheptel AND s.NumCheptel = sp_get_ETAT_STOCK_N98.NumCheptel;
$$;

CREATE TABLE stats.STAT_TYPE_NOTIF (
    CpCheptel    varchar NOT NULL,
    NumCheptel   varchar NOT NULL,
    TypeNotif    varchar NOT NULL,
    LibTypeNotif varchar,
    NbNotif      integer,
    DtDernNotif  timestamp,
    PRIMARY KEY (CpCheptel, NumCheptel, TypeNotif)
);

CREATE FUNCTION stats.sp_getcol_STAT_TYPE_NOTIF(CpCheptel text, NumCheptel text)
RETURNS SETOF stats.STAT_TYPE_NOTIF LANGUAGE sql STABLE AS $$
    SELECT * FROM stats.STAT_TYPE_NOTIF s WHERE s.CpCheptel = sp_getcol_STAT_TYPE_NOTIF.CpCheptel AND s.NumCheptel = sp_getcol_STAT_TYPE_NOTIF.NumCheptel
    ORDER BY s.TypeNotif;
$$;


-- ===================================================================== Electronic-notification subscriptions (AboNotifElec.vb)

-- Active on a date: begun on or before it, with no end or an end on or after it.
CREATE TABLE belterex.ABO_INTERNET (
    Cheptel     varchar   NOT NULL,
    Civil       varchar,
    Adresse     varchar,
    Adresse2    varchar,
    CPostal     varchar,
    Commune     varchar,
    Service     varchar   NOT NULL,
    TDatDebAbo  timestamp NOT NULL,
    TDatFinAbo  timestamp,
    Departement varchar,
    Pack        varchar,
    CodeService varchar   NOT NULL,
    CodePack    varchar   NOT NULL,
    PRIMARY KEY (Cheptel, Service, TDatDebAbo)
);

CREATE FUNCTION belterex.sp_get_ABO_INTERNET(Cheptel text, Service text)
RETURNS SETOF belterex.ABO_INTERNET LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ABO_INTERNET a WHERE a.Cheptel = sp_get_ABO_INTERNET.Cheptel AND a.Service = sp_get_ABO_INTERNET.Service
    ORDER BY a.TDatDebAbo DESC LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_ABO_INTERNET_Cheptel(Cheptel text)
RETURNS SETOF belterex.ABO_INTERNET LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ABO_INTERNET a WHERE a.Cheptel = sp_getcol_ABO_INTERNET_Cheptel.Cheptel ORDER BY a.TDatDebAbo;
$$;

CREATE FUNCTION belterex.sp_getcol_ABO_INTERNET_CheptelActif(Cheptel text, DtActif date)
RETURNS SETOF belterex.ABO_INTERNET LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ABO_INTERNET a WHERE a.Cheptel = sp_getcol_ABO_INTERNET_CheptelActif.Cheptel
      AND a.TDatDebAbo <= sp_getcol_ABO_INTERNET_CheptelActif.DtActif
      AND (a.TDatFinAbo IS NULL OR a.TDatFinAbo >= sp_getcol_ABO_INTERNET_CheptelActif.DtActif)
    ORDER BY a.TDatDebAbo;
$$;

CREATE FUNCTION belterex.sp_getcol_ABO_INTERNET_Service(CodeService text)
RETURNS SETOF belterex.ABO_INTERNET LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ABO_INTERNET a WHERE a.CodeService = sp_getcol_ABO_INTERNET_Service.CodeService ORDER BY a.Cheptel, a.TDatDebAbo;
$$;

CREATE FUNCTION belterex.sp_getcol_ABO_INTERNET_ServiceActif(CodeService text, DtActif date)
RETURNS SETOF belterex.ABO_INTERNET LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ABO_INTERNET a WHERE a.CodeService = sp_getcol_ABO_INTERNET_ServiceActif.CodeService
      AND a.TDatDebAbo <= sp_getcol_ABO_INTERNET_ServiceActif.DtActif
      AND (a.TDatFinAbo IS NULL OR a.TDatFinAbo >= sp_getcol_ABO_INTERNET_ServiceActif.DtActif)
    ORDER BY a.Cheptel, a.TDatDebAbo;
$$;

CREATE FUNCTION belterex.sp_getcol_ABO_INTERNET_Pack(CodePack text)
RETURNS SETOF belterex.ABO_INTERNET LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ABO_INTERNET a WHERE a.CodePack = sp_getcol_ABO_INTERNET_Pack.CodePack ORDER BY a.Cheptel, a.TDatDebAbo;
$$;

CREATE FUNCTION belterex.sp_getcol_ABO_INTERNET_PackActif(CodePack text, DtActif date)
RETURNS SETOF belterex.ABO_INTERNET LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ABO_INTERNET a WHERE a.CodePack = sp_getcol_ABO_INTERNET_PackActif.CodePack
      AND a.TDatDebAbo <= sp_getcol_ABO_INTERNET_PackActif.DtActif
      AND (a.TDatFinAbo IS NULL OR a.TDatFinAbo >= sp_getcol_ABO_INTERNET_PackActif.DtActif)
    ORDER BY a.Cheptel, a.TDatDebAbo;
$$;


-- ===================================================================== APCA quality follow-up (SuiviApca.vb)

CREATE TABLE belterex.V_SUIVI_APCA (
    CpCheptel   varchar NOT NULL,
    Cheptel     varchar NOT NULL,
    Critere     varchar NOT NULL,
    Libelle     varchar,
    Departement varchar,
    Periode     varchar NOT NULL,
    Valeur      numeric NOT NULL,
    PRIMARY KEY (CpCheptel, Cheptel, Periode, Critere)
);

CREATE FUNCTION belterex.sp_get_V_SUIVI_APCA(CpCheptel text, Cheptel text, Periode text, Critere text)
RETURNS SETOF belterex.V_SUIVI_APCA LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_SUIVI_APCA s WHERE s.CpCheptel = sp_get_V_SUIVI_APCA.CpCheptel AND s.Cheptel = sp_get_V_SUIVI_APCA.Cheptel
      AND s.Periode = sp_get_V_SUIVI_APCA.Periode AND s.Critere = sp_get_V_SUIVI_APCA.Critere;
$$;

CREATE FUNCTION belterex.sp_getcol_V_SUIVI_APCA(CpCheptel text, Cheptel text, Periode text)
RETURNS SETOF belterex.V_SUIVI_APCA LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_SUIVI_APCA s WHERE s.CpCheptel = sp_getcol_V_SUIVI_APCA.CpCheptel AND s.Cheptel = sp_getcol_V_SUIVI_APCA.Cheptel
      AND s.Periode = sp_getcol_V_SUIVI_APCA.Periode ORDER BY s.Critere;
$$;

CREATE FUNCTION belterex.sp_getcol_V_SUIVI_APCA_PeriodeCritere(Periode text, Critere text)
RETURNS SETOF belterex.V_SUIVI_APCA LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_SUIVI_APCA s WHERE s.Periode = sp_getcol_V_SUIVI_APCA_PeriodeCritere.Periode
      AND s.Critere = sp_getcol_V_SUIVI_APCA_PeriodeCritere.Critere ORDER BY s.CpCheptel, s.Cheptel;
$$;


-- ===================================================================== Sheep/goat census (RecensementOC.vb)

CREATE TABLE belterex.V_RECENSEMENT_OC (
    CpCheptel varchar NOT NULL,
    Cheptel   varchar NOT NULL,
    AnneeBDNI varchar NOT NULL,
    CampagneRecensement varchar NOT NULL,
    OvinsLaitAnneePassee integer NOT NULL, OvinsViandeAnneePassee integer NOT NULL,
    OvinsLaitReproducteurs integer NOT NULL, OvinsViandeReproducteurs integer NOT NULL,
    OvinsEngraissesAnneePassee integer NOT NULL, CaprinsLaitAnneePassee integer NOT NULL,
    CaprinsViandeAnneePassee integer NOT NULL, CaprinsLaitReproducteurs integer NOT NULL,
    CaprinsViandeReproducteurs integer NOT NULL, CaprinsEngraissesAnneePassee integer NOT NULL,
    PRIMARY KEY (CpCheptel, Cheptel, AnneeBDNI)
);

CREATE FUNCTION belterex.sp_get_V_RECENSEMENT_OC(CpCheptel text, Cheptel text, AnneeBDNI text)
RETURNS SETOF belterex.V_RECENSEMENT_OC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_RECENSEMENT_OC r WHERE r.CpCheptel = sp_get_V_RECENSEMENT_OC.CpCheptel
      AND r.Cheptel = sp_get_V_RECENSEMENT_OC.Cheptel AND r.AnneeBDNI = sp_get_V_RECENSEMENT_OC.AnneeBDNI;
$$;

CREATE FUNCTION belterex.sp_get_V_RECENSEMENT_OC_MinAnnee(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.V_RECENSEMENT_OC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_RECENSEMENT_OC r WHERE r.CpCheptel = sp_get_V_RECENSEMENT_OC_MinAnnee.CpCheptel
      AND r.Cheptel = sp_get_V_RECENSEMENT_OC_MinAnnee.Cheptel ORDER BY r.AnneeBDNI LIMIT 1;
$$;

-- The latest census up to the limit year.
CREATE FUNCTION belterex.sp_get_V_RECENSEMENT_OC_MaxAnnee(CpCheptel text, Cheptel text, LimiteAnneeBDNI text)
RETURNS SETOF belterex.V_RECENSEMENT_OC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_RECENSEMENT_OC r WHERE r.CpCheptel = sp_get_V_RECENSEMENT_OC_MaxAnnee.CpCheptel
      AND r.Cheptel = sp_get_V_RECENSEMENT_OC_MaxAnnee.Cheptel AND r.AnneeBDNI <= sp_get_V_RECENSEMENT_OC_MaxAnnee.LimiteAnneeBDNI
    ORDER BY r.AnneeBDNI DESC LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_V_RECENSEMENT_OC(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.V_RECENSEMENT_OC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_RECENSEMENT_OC r WHERE r.CpCheptel = sp_getcol_V_RECENSEMENT_OC.CpCheptel
      AND r.Cheptel = sp_getcol_V_RECENSEMENT_OC.Cheptel ORDER BY r.AnneeBDNI;
$$;


-- ===================================================================== Sheep/goat circulation documents (DocumentCircOC.vb)

CREATE TABLE belterex.CIRC (
    NumDoc        varchar   NOT NULL PRIMARY KEY,
    CpCheptelNot  varchar   NOT NULL,
    CheptelNot    varchar   NOT NULL,
    CpCheptelProv varchar,
    CheptelProv   varchar,
    CpCheptelDest varchar,
    CheptelDest   varchar,
    DtMvt         timestamp,
    DtNotif       timestamp NOT NULL,
    ModeNotif     varchar   NOT NULL,
    NbOvins       integer,
    NbCaprins     integer
);

CREATE FUNCTION belterex.sp_getcol_CIRC_Cheptel(CpCheptelNot text, CheptelNot text)
RETURNS SETOF belterex.CIRC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CIRC c WHERE c.CpCheptelNot = sp_getcol_CIRC_Cheptel.CpCheptelNot
      AND c.CheptelNot = sp_getcol_CIRC_Cheptel.CheptelNot ORDER BY c.DtNotif, c.NumDoc;
$$;

-- Notified between the two dates, in a mode matching ModeNotif (LIKE, "%" for all).
CREATE FUNCTION belterex.sp_getcol_CIRC_CheptelPeriodeMode(CpCheptelNot text, CheptelNot text, DtDebutNotif date, DtFinNotif date, ModeNotif text)
RETURNS SETOF belterex.CIRC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CIRC c WHERE c.CpCheptelNot = sp_getcol_CIRC_CheptelPeriodeMode.CpCheptelNot
      AND c.CheptelNot = sp_getcol_CIRC_CheptelPeriodeMode.CheptelNot
      AND c.DtNotif::date BETWEEN sp_getcol_CIRC_CheptelPeriodeMode.DtDebutNotif AND sp_getcol_CIRC_CheptelPeriodeMode.DtFinNotif
      AND c.ModeNotif LIKE sp_getcol_CIRC_CheptelPeriodeMode.ModeNotif
    ORDER BY c.DtNotif, c.NumDoc;
$$;
