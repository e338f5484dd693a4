-- Stands in for the SQL Server database EDE: the tables the code reads and one function per stored procedure it calls.

CREATE SCHEMA belterex;
CREATE SCHEMA ref;
CREATE SCHEMA stats;
CREATE SCHEMA progs;

-- Calling convention: the worker runs "schema.proc" with @A, @B as
-- SELECT * FROM schema.proc(A => $1, B => $2). Inside a SQL function a column wins over a
-- parameter of the same name, so parameters are written qualified by the function name.


-- ===================================================================== Animals (Bovin.vb)

CREATE TABLE belterex.BOV (
    CpBovin        varchar   NOT NULL,
    NumBovin       varchar   NOT NULL,
    Sexe           varchar,
    Nom            varchar,
    DtNaissance    timestamp,
    CpNaisseur     varchar,
    NumNaisseur    varchar,
    NumTravail     varchar,
    TypeRacial     varchar,
    CpMere         varchar,
    NumMere        varchar,
    TypeRacialMere varchar,
    CpPere         varchar,
    NumPere        varchar,
    TypeRacialPere varchar,
    DernRefGen     varchar,
    DernDateRefGen timestamp,
    PRIMARY KEY (CpBovin, NumBovin)
);

-- The animal row as the procedures return it: the first calving is the earliest birth date of
-- her calves (rows of BOV whose mother is this animal), null when she has none.
CREATE VIEW belterex.V_BOV AS
    SELECT b.*,
           (SELECT min(v.DtNaissance) FROM belterex.BOV v
            WHERE v.CpMere = b.CpBovin AND v.NumMere = b.NumBovin) AS DatePremVelage
    FROM belterex.BOV b;

CREATE TABLE belterex.EVTREPRO (
    PaysBovin varchar   NOT NULL,
    Bovin     varchar   NOT NULL,
    TypeEven  varchar   NOT NULL,
    TDEven    timestamp NOT NULL,
    PRIMARY KEY (PaysBovin, Bovin, TypeEven, TDEven)
);

CREATE FUNCTION belterex.sp_get_BOV(CpBovin text, NumBovin text)
RETURNS SETOF belterex.V_BOV LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_BOV b
    WHERE b.CpBovin = sp_get_BOV.CpBovin AND b.NumBovin = sp_get_BOV.NumBovin;
$$;

-- Date of the animal's last event of the given type strictly before the limit date; null if none.
CREATE FUNCTION belterex.sp_getval_EVTREPRO_DernierEvt(PaysBovin text, Bovin text, TypeEven text, DtLimite date)
RETURNS timestamp LANGUAGE sql STABLE AS $$
    SELECT max(e.TDEven) FROM belterex.EVTREPRO e
    WHERE e.PaysBovin = sp_getval_EVTREPRO_DernierEvt.PaysBovin
      AND e.Bovin = sp_getval_EVTREPRO_DernierEvt.Bovin
      AND e.TypeEven = sp_getval_EVTREPRO_DernierEvt.TypeEven
      AND e.TDEven < sp_getval_EVTREPRO_DernierEvt.DtLimite;
$$;

-- Latest birth date among the mother's calves strictly before the limit date; null if none.
CREATE FUNCTION belterex.sp_getval_BOV_DernierVelage(CpMere text, NumMere text, DtLimite date)
RETURNS timestamp LANGUAGE sql STABLE AS $$
    SELECT max(v.DtNaissance) FROM belterex.BOV v
    WHERE v.CpMere = sp_getval_BOV_DernierVelage.CpMere
      AND v.NumMere = sp_getval_BOV_DernierVelage.NumMere
      AND v.DtNaissance < sp_getval_BOV_DernierVelage.DtLimite;
$$;


-- ===================================================================== Vosges animals (BovinVosgienne.vb)

CREATE TABLE belterex.RVG_BOVIDE (
    COPAIP       varchar NOT NULL,
    NUNATI       varchar NOT NULL,
    SEXBOV       varchar,
    NOBOVI       varchar,
    DANAIS       timestamp,
    COPCNA       varchar,
    NUCHNA       varchar,
    NUTRAV       varchar,
    TYRASU       varchar,
    COPAMI       varchar,
    NUMEIP       varchar,
    TYRAME       varchar,
    COPAPI       varchar,
    NUPEIP       varchar,
    TYRAPE       varchar,
    DtPremVelage timestamp,
    PRIMARY KEY (COPAIP, NUNATI)
);

CREATE FUNCTION belterex.sp_get_RVG_BOVIDE(CpBovin text, NumBovin text)
RETURNS SETOF belterex.RVG_BOVIDE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_BOVIDE b
    WHERE b.COPAIP = sp_get_RVG_BOVIDE.CpBovin AND b.NUNATI = sp_get_RVG_BOVIDE.NumBovin;
$$;


-- ===================================================================== Breeds (Race.vb, RaceCollection.Generated.vb)

CREATE TABLE ref.V_RACE (
    CORABO         varchar NOT NULL PRIMARY KEY,
    LIBELO         varchar,
    DUGEST         smallint,
    TYRACE         varchar,
    TypeProduction integer NOT NULL
);

CREATE FUNCTION ref.sp_getcol_V_RACE()
RETURNS SETOF ref.V_RACE LANGUAGE sql STABLE AS $$
    SELECT * FROM ref.V_RACE r ORDER BY r.CORABO;
$$;

CREATE FUNCTION ref.sp_get_V_RACE(CORABO text)
RETURNS SETOF ref.V_RACE LANGUAGE sql STABLE AS $$
    SELECT * FROM ref.V_RACE r WHERE r.CORABO = sp_get_V_RACE.CORABO;
$$;


-- ===================================================================== Genealogy (Genealogie.vb)

CREATE TABLE belterex.GEN (
    CpBovin      varchar NOT NULL,
    Bovin        varchar NOT NULL,
    Race         varchar,
    CPNumMere    varchar,
    NumMere      varchar,
    CPNumPere    varchar,
    NumPere      varchar,
    CodRacInit1  varchar,
    CodRacInit2  varchar,
    Nom          varchar,
    NomMere      varchar,
    NomPere      varchar,
    CPGPM        varchar,
    NumGPM       varchar,
    NomGPM       varchar,
    CPNumMerePor varchar,
    NumMerePor   varchar,
    NomMerePor   varchar,
    RacMerePor   varchar,
    RacPere      varchar,
    CTranspl     varchar,
    PRIMARY KEY (CpBovin, Bovin)
);

CREATE FUNCTION belterex.sp_get_GEN(CpBovin text, Bovin text)
RETURNS SETOF belterex.GEN LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.GEN g
    WHERE g.CpBovin = sp_get_GEN.CpBovin AND g.Bovin = sp_get_GEN.Bovin;
$$;

-- Vosges genealogy (GenealogieVosgienne): no names here, the fill reads them from each animal.
CREATE TABLE belterex.RVG_BOVIGE (
    COPAIP varchar NOT NULL,
    NUNATI varchar NOT NULL,
    RAGENE varchar,
    COPAME varchar,
    NUMERE varchar,
    COPAPE varchar,
    NUPERE varchar,
    CORAI1 varchar,
    CORAI2 varchar,
    PRIMARY KEY (COPAIP, NUNATI)
);

CREATE FUNCTION belterex.sp_get_RVG_BOVIGE(COPAIP text, NUNATI text)
RETURNS SETOF belterex.RVG_BOVIGE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_BOVIGE g
    WHERE g.COPAIP = sp_get_RVG_BOVIGE.COPAIP AND g.NUNATI = sp_get_RVG_BOVIGE.NUNATI;
$$;


-- ===================================================================== Animal searches (BovinCollection.vb)

-- Each filter applies only when its Test flag is set. The herd filter keeps the animals that
-- passed through the herd (present there at the search date when one is given); ages are in
-- whole months at the search date, or today.
CREATE FUNCTION belterex.sp_getcol_BOV_MulticritereEcb(TestCheptel boolean, Cheptel text, TestDtRecherche boolean, DtRecherche date,
    TestAgeMinMois boolean, AgeMinMois integer, TestSexe boolean, Sexe text, TestHasRefGen boolean, HasRefGen boolean)
RETURNS SETOF belterex.V_BOV LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_BOV b
    WHERE (NOT sp_getcol_BOV_MulticritereEcb.TestCheptel OR EXISTS (SELECT 1 FROM belterex.MVT m
            WHERE m.CpBovin = b.CpBovin AND m.Bovin = b.NumBovin AND m.Cheptel = sp_getcol_BOV_MulticritereEcb.Cheptel
              AND (NOT sp_getcol_BOV_MulticritereEcb.TestDtRecherche OR (m.TDentree <= sp_getcol_BOV_MulticritereEcb.DtRecherche
                   AND (m.TDSortie IS NULL OR m.TDSortie > sp_getcol_BOV_MulticritereEcb.DtRecherche)))))
      AND (NOT sp_getcol_BOV_MulticritereEcb.TestDtRecherche OR b.DtNaissance <= sp_getcol_BOV_MulticritereEcb.DtRecherche)
      AND (NOT sp_getcol_BOV_MulticritereEcb.TestAgeMinMois OR b.DtNaissance <= CASE WHEN sp_getcol_BOV_MulticritereEcb.TestDtRecherche
           THEN sp_getcol_BOV_MulticritereEcb.DtRecherche ELSE current_date END - make_interval(months => sp_getcol_BOV_MulticritereEcb.AgeMinMois))
      AND (NOT sp_getcol_BOV_MulticritereEcb.TestSexe OR b.Sexe = sp_getcol_BOV_MulticritereEcb.Sexe)
      AND (NOT sp_getcol_BOV_MulticritereEcb.TestHasRefGen OR (coalesce(b.DernRefGen, '') <> '') = sp_getcol_BOV_MulticritereEcb.HasRefGen)
    ORDER BY b.NumBovin;
$$;

-- Calves born in the herd during the period.
CREATE FUNCTION belterex.sp_getcol_BOV_VeauxSoumisCPB(Cheptel text, DtDeb date, DtFin date)
RETURNS SETOF belterex.V_BOV LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_BOV b
    WHERE b.NumNaisseur = sp_getcol_BOV_VeauxSoumisCPB.Cheptel
      AND b.DtNaissance >= sp_getcol_BOV_VeauxSoumisCPB.DtDeb AND b.DtNaissance < sp_getcol_BOV_VeauxSoumisCPB.DtFin + 1
    ORDER BY b.NumBovin;
$$;


-- ===================================================================== Old SIG animals (BovinSIG.vb)

-- BovinSIG's own SQL reads the birth date as DtNaissance; the procedures give it as DANAIS.
CREATE TABLE belterex.BOVIDE (
    COPAIP         varchar NOT NULL,
    NUNATI         varchar NOT NULL,
    SEXBOV         varchar,
    NOBOVI         varchar,
    DtNaissance    timestamp,
    COPCNA         varchar,
    NUCHNA         varchar,
    NUTRAV         varchar,
    TYRASU         varchar,
    COPAMI         varchar,
    NUMEIP         varchar,
    TYRAME         varchar,
    COPAPI         varchar,
    NUPEIP         varchar,
    TYRAPE         varchar,
    DernRefGen     varchar,
    DernDateRefGen timestamp,
    PRIMARY KEY (COPAIP, NUNATI)
);

CREATE VIEW belterex.V_BOVIDE AS
    SELECT b.*, b.DtNaissance AS DANAIS,
           (SELECT min(v.DtNaissance) FROM belterex.BOVIDE v
            WHERE v.COPAMI = b.COPAIP AND v.NUMEIP = b.NUNATI) AS DatePremVelage
    FROM belterex.BOVIDE b;

CREATE FUNCTION belterex.sp_get_BOVIDE(COPAIP text, NUNATI text)
RETURNS SETOF belterex.V_BOVIDE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_BOVIDE b
    WHERE b.COPAIP = sp_get_BOVIDE.COPAIP AND b.NUNATI = sp_get_BOVIDE.NUNATI;
$$;

-- Same filters as sp_getcol_BOV_MulticritereEcb; the sex comes as its number (1 male, 2 female).
CREATE FUNCTION belterex.sp_getcol_BOVIDE_MulticritereEcb(TestCheptel boolean, Cheptel text, TestDtRecherche boolean, DtRecherche date,
    TestAgeMinMois boolean, AgeMinMois integer, TestSexe boolean, Sexe integer, TestHasRefGen boolean, HasRefGen boolean)
RETURNS SETOF belterex.V_BOVIDE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_BOVIDE b
    WHERE (NOT sp_getcol_BOVIDE_MulticritereEcb.TestCheptel OR EXISTS (SELECT 1 FROM belterex.MVT m
            WHERE m.CpBovin = b.COPAIP AND m.Bovin = b.NUNATI AND m.Cheptel = sp_getcol_BOVIDE_MulticritereEcb.Cheptel
              AND (NOT sp_getcol_BOVIDE_MulticritereEcb.TestDtRecherche OR (m.TDentree <= sp_getcol_BOVIDE_MulticritereEcb.DtRecherche
                   AND (m.TDSortie IS NULL OR m.TDSortie > sp_getcol_BOVIDE_MulticritereEcb.DtRecherche)))))
      AND (NOT sp_getcol_BOVIDE_MulticritereEcb.TestDtRecherche OR b.DtNaissance <= sp_getcol_BOVIDE_MulticritereEcb.DtRecherche)
      AND (NOT sp_getcol_BOVIDE_MulticritereEcb.TestAgeMinMois OR b.DtNaissance <= CASE WHEN sp_getcol_BOVIDE_MulticritereEcb.TestDtRecherche
           THEN sp_getcol_BOVIDE_MulticritereEcb.DtRecherche ELSE current_date END - make_interval(months => sp_getcol_BOVIDE_MulticritereEcb.AgeMinMois))
      AND (NOT sp_getcol_BOVIDE_MulticritereEcb.TestSexe OR b.SEXBOV = sp_getcol_BOVIDE_MulticritereEcb.Sexe::text)
      AND (NOT sp_getcol_BOVIDE_MulticritereEcb.TestHasRefGen OR (coalesce(b.DernRefGen, '') <> '') = sp_getcol_BOVIDE_MulticritereEcb.HasRefGen)
    ORDER BY b.NUNATI;
$$;

-- Vosges ends of gestation (calvings), read by BovinVosgienne's own SQL and by V_RVG_FG.
CREATE TABLE belterex.RVG_BOFIGE (
    COPAIP varchar   NOT NULL,
    NUNATI varchar   NOT NULL,
    DAFIGE timestamp NOT NULL,
    PRIMARY KEY (COPAIP, NUNATI, DAFIGE)
);


-- ===================================================================== Movements (Mvt.vb, MvtCollection.vb)

CREATE TABLE belterex.MVT (
    CpBovin           varchar   NOT NULL,
    Bovin             varchar   NOT NULL,
    CpCheptel         varchar   NOT NULL,
    Cheptel           varchar   NOT NULL,
    TDentree          timestamp NOT NULL,
    CauseE            varchar,
    TDSortie          timestamp,
    CauseS            varchar,
    CoordVend         varchar,
    CpVend            varchar,
    NumVend           varchar,
    CoordAch          varchar,
    CpAch             varchar,
    NumAch            varchar,
    Race              varchar,
    Sexe              varchar   NOT NULL,
    TDNais            timestamp NOT NULL,
    FouMvtInt         integer,
    FouMvtSor         integer,
    TDatMvtInt        timestamp,
    TDatMvtSor        timestamp,
    NumTrav           varchar,
    TDNotEnt          timestamp,
    TDNotSor          timestamp,
    Delai_Entr        integer,
    Delai_Sort        integer,
    Semaine_SaisiEntr varchar,
    Semaine_SaisiSort varchar,
    Mois_SaisiEntr    varchar,
    Mois_SaisiSort    varchar,
    Mois_ReelEntr     varchar,
    Mois_ReelSort     varchar,
    DtPremVelage      timestamp,
    PRIMARY KEY (CpBovin, Bovin, CpCheptel, Cheptel, TDentree)
);

CREATE FUNCTION belterex.sp_getcol_MVT_bovin(CpBovin text, Bovin text)
RETURNS SETOF belterex.MVT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.MVT m
    WHERE m.CpBovin = sp_getcol_MVT_bovin.CpBovin AND m.Bovin = sp_getcol_MVT_bovin.Bovin
    ORDER BY m.TDentree;
$$;

CREATE FUNCTION belterex.sp_getcol_MVT_cheptel(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.MVT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.MVT m
    WHERE m.CpCheptel = sp_getcol_MVT_cheptel.CpCheptel AND m.Cheptel = sp_getcol_MVT_cheptel.Cheptel
    ORDER BY m.TDentree, m.Bovin;
$$;

-- Animals present in the herd at the date: entered on or before it, not gone out by then.
CREATE FUNCTION belterex.sp_getcol_MVT_dtrech(CpCheptel text, Cheptel text, DtRecherche date)
RETURNS SETOF belterex.MVT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.MVT m
    WHERE m.CpCheptel = sp_getcol_MVT_dtrech.CpCheptel AND m.Cheptel = sp_getcol_MVT_dtrech.Cheptel
      AND m.TDentree <= sp_getcol_MVT_dtrech.DtRecherche
      AND (m.TDSortie IS NULL OR m.TDSortie > sp_getcol_MVT_dtrech.DtRecherche)
    ORDER BY m.TDentree, m.Bovin;
$$;

-- Present animals of one age group at the date: age in whole months between AgeMin and AgeMax,
-- sex code LIKE Sexe, breed of the production type (0: any), cows (calved by the date) or not.
CREATE FUNCTION belterex.sp_getcol_MVT_GroupeAge(CpCheptel text, Cheptel text, DtTraitement date, TypeProd smallint,
    Sexe text, EstVache boolean, AgeMin integer, AgeMax integer)
RETURNS SETOF belterex.MVT LANGUAGE sql STABLE AS $$
    SELECT m.* FROM belterex.sp_getcol_MVT_dtrech(sp_getcol_MVT_GroupeAge.CpCheptel, sp_getcol_MVT_GroupeAge.Cheptel,
                                                  sp_getcol_MVT_GroupeAge.DtTraitement) m
    WHERE m.Sexe LIKE sp_getcol_MVT_GroupeAge.Sexe
      AND (sp_getcol_MVT_GroupeAge.TypeProd = 0 OR EXISTS (SELECT 1 FROM ref.V_RACE r
           WHERE r.CORABO = m.Race AND r.TypeProduction = sp_getcol_MVT_GroupeAge.TypeProd))
      AND (m.DtPremVelage IS NOT NULL AND m.DtPremVelage <= sp_getcol_MVT_GroupeAge.DtTraitement) = sp_getcol_MVT_GroupeAge.EstVache
      AND extract(year FROM age(sp_getcol_MVT_GroupeAge.DtTraitement, m.TDNais)) * 12
          + extract(month FROM age(sp_getcol_MVT_GroupeAge.DtTraitement, m.TDNais)) BETWEEN sp_getcol_MVT_GroupeAge.AgeMin AND sp_getcol_MVT_GroupeAge.AgeMax;
$$;

-- Entries of the period notified at least DelaiMin days late, cause LIKE TypeMvtEntree.
CREATE FUNCTION belterex.sp_getcol_MVT_StatsIPG_Entrees(CpCheptel text, Cheptel text, DtDebRech date, DtFinRech date,
    DelaiMin integer, TypeMvtEntree text)
RETURNS SETOF belterex.MVT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.MVT m
    WHERE m.CpCheptel = sp_getcol_MVT_StatsIPG_Entrees.CpCheptel AND m.Cheptel = sp_getcol_MVT_StatsIPG_Entrees.Cheptel
      AND m.TDentree BETWEEN sp_getcol_MVT_StatsIPG_Entrees.DtDebRech AND sp_getcol_MVT_StatsIPG_Entrees.DtFinRech
      AND coalesce(m.Delai_Entr, 0) >= sp_getcol_MVT_StatsIPG_Entrees.DelaiMin
      AND m.CauseE LIKE sp_getcol_MVT_StatsIPG_Entrees.TypeMvtEntree
    ORDER BY m.TDentree, m.Bovin;
$$;

CREATE FUNCTION belterex.sp_getcol_MVT_StatsIPG_Sorties(CpCheptel text, Cheptel text, DtDebRech date, DtFinRech date,
    DelaiMin integer, TypeMvtSortie text)
RETURNS SETOF belterex.MVT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.MVT m
    WHERE m.CpCheptel = sp_getcol_MVT_StatsIPG_Sorties.CpCheptel AND m.Cheptel = sp_getcol_MVT_StatsIPG_Sorties.Cheptel
      AND m.TDSortie BETWEEN sp_getcol_MVT_StatsIPG_Sorties.DtDebRech AND sp_getcol_MVT_StatsIPG_Sorties.DtFinRech
      AND coalesce(m.Delai_Sort, 0) >= sp_getcol_MVT_StatsIPG_Sorties.DelaiMin
      AND m.CauseS LIKE sp_getcol_MVT_StatsIPG_Sorties.TypeMvtSortie
    ORDER BY m.TDSortie, m.Bovin;
$$;

-- Entry and exit causes (CauseEntree.vb, CauseSortie.vb). CauseEntree's reload sends its code as @CASORT.
CREATE TABLE belterex.RFSIPG_CauseEntree (CAENTR varchar NOT NULL PRIMARY KEY, LIBELO varchar);
CREATE TABLE belterex.RFSIPG_CauseSortie (CASORT varchar NOT NULL PRIMARY KEY, LIBELO varchar);

CREATE FUNCTION belterex.sp_getcol_RFSIPG_CauseEntree()
RETURNS SETOF belterex.RFSIPG_CauseEntree LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RFSIPG_CauseEntree c ORDER BY c.CAENTR;
$$;

CREATE FUNCTION belterex.sp_get_RFSIPG(CASORT text)
RETURNS SETOF belterex.RFSIPG_CauseEntree LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RFSIPG_CauseEntree c WHERE c.CAENTR = sp_get_RFSIPG.CASORT;
$$;

CREATE FUNCTION belterex.sp_getcol_RFSIPG_CauseSortie()
RETURNS SETOF belterex.RFSIPG_CauseSortie LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RFSIPG_CauseSortie c ORDER BY c.CASORT;
$$;

CREATE FUNCTION belterex.sp_get_RFSIPG_CauseSortie(CASORT text)
RETURNS SETOF belterex.RFSIPG_CauseSortie LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RFSIPG_CauseSortie c WHERE c.CASORT = sp_get_RFSIPG_CauseSortie.CASORT;
$$;


-- ===================================================================== Vosges movements (MvtVosgienne.vb)

CREATE TABLE belterex.RVG_IPGMOU (
    COPAIP varchar   NOT NULL,
    NUNATI varchar   NOT NULL,
    COPACH varchar   NOT NULL,
    CHEIPG varchar   NOT NULL,
    DAENCH timestamp NOT NULL,
    CAENTR varchar,
    DASORT timestamp,
    CASORT varchar,
    COOVEN varchar,
    COPAVE varchar,
    NUCHVE varchar,
    COOACH varchar,
    COPAAC varchar,
    NUCHAC varchar,
    PRIMARY KEY (COPAIP, NUNATI, COPACH, CHEIPG, DAENCH)
);

CREATE FUNCTION belterex.sp_getcol_RVG_IPGMOU_bovin(CpBovin text, Bovin text)
RETURNS SETOF belterex.RVG_IPGMOU LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_IPGMOU m
    WHERE m.COPAIP = sp_getcol_RVG_IPGMOU_bovin.CpBovin AND m.NUNATI = sp_getcol_RVG_IPGMOU_bovin.Bovin
    ORDER BY m.DAENCH;
$$;

CREATE FUNCTION belterex.sp_getcol_RVG_IPGMOU_cheptel(CpCheptel text, Cheptel text)
RETURNS SETOF belterex.RVG_IPGMOU LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_IPGMOU m
    WHERE m.COPACH = sp_getcol_RVG_IPGMOU_cheptel.CpCheptel AND m.CHEIPG = sp_getcol_RVG_IPGMOU_cheptel.Cheptel
    ORDER BY m.DAENCH, m.NUNATI;
$$;

CREATE FUNCTION belterex.sp_getcol_RVG_IPGMOU_dtrech(CpCheptel text, Cheptel text, DtRecherche date)
RETURNS SETOF belterex.RVG_IPGMOU LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_IPGMOU m
    WHERE m.COPACH = sp_getcol_RVG_IPGMOU_dtrech.CpCheptel AND m.CHEIPG = sp_getcol_RVG_IPGMOU_dtrech.Cheptel
      AND m.DAENCH <= sp_getcol_RVG_IPGMOU_dtrech.DtRecherche
      AND (m.DASORT IS NULL OR m.DASORT > sp_getcol_RVG_IPGMOU_dtrech.DtRecherche)
    ORDER BY m.DAENCH, m.NUNATI;
$$;


-- ===================================================================== Lactations (BaseLactation.vb, Lactation*.vb)

CREATE TABLE belterex.CL_LACT (
    Pays        varchar  NOT NULL,
    Bovin       varchar  NOT NULL,
    NuLact      smallint NOT NULL,
    NomBovi     varchar,
    Race        varchar,
    UL          varchar,
    CaNoQu      varchar,
    TyQuLa      varchar,
    DuLact      smallint,
    LaToLa      integer,
    MGToLa      integer,
    MPToLa      integer,
    TBTOLA      smallint,
    TPToLa      smallint,
    MSUToLa     integer,
    LA305L      integer,
    MG305L      integer,
    MP305L      integer,
    TB305L      smallint,
    TP305L      smallint,
    MSU305      integer,
    Velage      timestamp,
    DaTariss1   timestamp,
    DaTaDe      timestamp,
    DtNaissance timestamp,
    NomPere     varchar,
    Cheptel     varchar,
    Departement varchar,
    PRIMARY KEY (Pays, Bovin, NuLact)
);

CREATE TABLE belterex.RVG_LACT (LIKE belterex.CL_LACT INCLUDING ALL);

CREATE FUNCTION belterex.sp_get_CL_LACT(Pays text, Bovin text, NuLact smallint)
RETURNS SETOF belterex.CL_LACT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_LACT l
    WHERE l.Pays = sp_get_CL_LACT.Pays AND l.Bovin = sp_get_CL_LACT.Bovin AND l.NuLact = sp_get_CL_LACT.NuLact;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_LACT(Pays text, Bovin text)
RETURNS SETOF belterex.CL_LACT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_LACT l
    WHERE l.Pays = sp_getcol_CL_LACT.Pays AND l.Bovin = sp_getcol_CL_LACT.Bovin ORDER BY l.NuLact;
$$;

CREATE FUNCTION belterex.sp_get_RVG_LACT(Pays text, Bovin text, NuLact smallint)
RETURNS SETOF belterex.RVG_LACT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_LACT l
    WHERE l.Pays = sp_get_RVG_LACT.Pays AND l.Bovin = sp_get_RVG_LACT.Bovin AND l.NuLact = sp_get_RVG_LACT.NuLact;
$$;

CREATE FUNCTION belterex.sp_getcol_RVG_LACT(Pays text, Bovin text)
RETURNS SETOF belterex.RVG_LACT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.RVG_LACT l
    WHERE l.Pays = sp_getcol_RVG_LACT.Pays AND l.Bovin = sp_getcol_RVG_LACT.Bovin ORDER BY l.NuLact;
$$;


-- ===================================================================== Milk recordings (ObservationLaitiere*.vb), by national number

CREATE TABLE belterex.CL_OBSV (
    Bovin       varchar   NOT NULL,
    NuLact      smallint  NOT NULL,
    NuCont      smallint  NOT NULL,
    DaPaUL      timestamp NOT NULL,
    CaAbTx      varchar,
    EtFeOb      varchar,
    Lai24H      smallint,
    TB          smallint,
    TP          smallint,
    TA          smallint,
    Cellule     smallint,
    Uree        smallint,
    DaAnEc      timestamp,
    UL          varchar,
    Race        varchar,
    Cheptel     varchar,
    Departement varchar,
    PRIMARY KEY (Bovin, NuLact, NuCont)
);

CREATE FUNCTION belterex.sp_get_CL_OBSV(Bovin text, NuLact smallint, NuCont smallint)
RETURNS SETOF belterex.CL_OBSV LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_OBSV o
    WHERE o.Bovin = sp_get_CL_OBSV.Bovin AND o.NuLact = sp_get_CL_OBSV.NuLact AND o.NuCont = sp_get_CL_OBSV.NuCont;
$$;

CREATE FUNCTION belterex.sp_get_CL_OBSV_DateBovinLact(DaPaUL date, Bovin text, NuLact smallint)
RETURNS SETOF belterex.CL_OBSV LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_OBSV o
    WHERE o.DaPaUL = sp_get_CL_OBSV_DateBovinLact.DaPaUL AND o.Bovin = sp_get_CL_OBSV_DateBovinLact.Bovin
      AND o.NuLact = sp_get_CL_OBSV_DateBovinLact.NuLact;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_OBSV_bovin(Bovin text)
RETURNS SETOF belterex.CL_OBSV LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_OBSV o WHERE o.Bovin = sp_getcol_CL_OBSV_bovin.Bovin ORDER BY o.NuLact, o.NuCont;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_OBSV_lactation(Bovin text, NuLact smallint)
RETURNS SETOF belterex.CL_OBSV LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_OBSV o
    WHERE o.Bovin = sp_getcol_CL_OBSV_lactation.Bovin AND o.NuLact = sp_getcol_CL_OBSV_lactation.NuLact ORDER BY o.NuCont;
$$;


-- ===================================================================== Ends of gestation (FinGestation*.vb)

CREATE TABLE belterex.FG (
    CpMere         varchar   NOT NULL,
    NumMere        varchar   NOT NULL,
    DtFinGestation timestamp NOT NULL,
    PRIMARY KEY (CpMere, NumMere, DtFinGestation)
);

CREATE FUNCTION belterex.sp_get_FG(CpMere text, NumMere text, DtFinGestation date)
RETURNS SETOF belterex.FG LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.FG f
    WHERE f.CpMere = sp_get_FG.CpMere AND f.NumMere = sp_get_FG.NumMere AND f.DtFinGestation = sp_get_FG.DtFinGestation;
$$;

-- The latest end of gestation on or before the limit date.
CREATE FUNCTION belterex.sp_get_FG_DerniereFg(CpMere text, NumMere text, DtLimite date)
RETURNS SETOF belterex.FG LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.FG f
    WHERE f.CpMere = sp_get_FG_DerniereFg.CpMere AND f.NumMere = sp_get_FG_DerniereFg.NumMere
      AND f.DtFinGestation <= sp_get_FG_DerniereFg.DtLimite
    ORDER BY f.DtFinGestation DESC LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_FG(CpMere text, NumMere text)
RETURNS SETOF belterex.FG LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.FG f
    WHERE f.CpMere = sp_getcol_FG.CpMere AND f.NumMere = sp_getcol_FG.NumMere ORDER BY f.DtFinGestation;
$$;

-- The latest end of gestation of the last month (from the same day a month ago up to today).
CREATE FUNCTION belterex.sp_get_FG_DERNIER_MOIS(CpMere text, NumMere text)
RETURNS SETOF belterex.FG LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.FG f
    WHERE f.CpMere = sp_get_FG_DERNIER_MOIS.CpMere AND f.NumMere = sp_get_FG_DERNIER_MOIS.NumMere
      AND f.DtFinGestation >= current_date - interval '1 month' AND f.DtFinGestation < current_date + 1
    ORDER BY f.DtFinGestation DESC LIMIT 1;
$$;

CREATE VIEW belterex.V_RVG_FG AS
    SELECT g.COPAIP AS CpMere, g.NUNATI AS NumMere, g.DAFIGE AS DtFinGestation FROM belterex.RVG_BOFIGE g;

CREATE FUNCTION belterex.sp_get_V_RVG_FG(CpMere text, NumMere text, DtFinGestation date)
RETURNS SETOF belterex.V_RVG_FG LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_RVG_FG f
    WHERE f.CpMere = sp_get_V_RVG_FG.CpMere AND f.NumMere = sp_get_V_RVG_FG.NumMere
      AND f.DtFinGestation = sp_get_V_RVG_FG.DtFinGestation;
$$;

CREATE FUNCTION belterex.sp_get_V_RVG_FG_DerniereFg(CpMere text, NumMere text, DtLimite date)
RETURNS SETOF belterex.V_RVG_FG LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_RVG_FG f
    WHERE f.CpMere = sp_get_V_RVG_FG_DerniereFg.CpMere AND f.NumMere = sp_get_V_RVG_FG_DerniereFg.NumMere
      AND f.DtFinGestation <= sp_get_V_RVG_FG_DerniereFg.DtLimite
    ORDER BY f.DtFinGestation DESC LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_V_RVG_FG(CpMere text, NumMere text)
RETURNS SETOF belterex.V_RVG_FG LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_RVG_FG f
    WHERE f.CpMere = sp_getcol_V_RVG_FG.CpMere AND f.NumMere = sp_getcol_V_RVG_FG.NumMere ORDER BY f.DtFinGestation;
$$;


-- ===================================================================== Potential bulls (Statistiques/TaureauPotentiel*.vb)

CREATE TABLE stats.TAUREAUX_POTENTIELS (
    CpBovin               varchar   NOT NULL,
    NumBovin              varchar   NOT NULL,
    CpCheptelPresence     varchar   NOT NULL,
    NumCheptelPresence    varchar   NOT NULL,
    Nom                   varchar,
    DtNaissance           timestamp NOT NULL,
    TyRaPere              varchar,
    TyRaMere              varchar,
    TyRaSujet             varchar,
    TypeGenealogie        varchar,
    IndicateurGenCertifie varchar,
    NbDescendantsCPB      integer   NOT NULL DEFAULT 0,
    NbDescendantsIPG      integer   NOT NULL DEFAULT 0,
    DernRefGen            varchar,
    DernDateRefGen        timestamp,
    PRIMARY KEY (CpBovin, NumBovin, CpCheptelPresence, NumCheptelPresence)
);

CREATE FUNCTION stats.sp_getcol_TAUREAUX_POTENTIELS(CpCheptel text, NumCheptel text)
RETURNS SETOF stats.TAUREAUX_POTENTIELS LANGUAGE sql STABLE AS $$
    SELECT * FROM stats.TAUREAUX_POTENTIELS t
    WHERE t.CpCheptelPresence = sp_getcol_TAUREAUX_POTENTIELS.CpCheptel
      AND t.NumCheptelPresence = sp_getcol_TAUREAUX_POTENTIELS.NumCheptel
    ORDER BY t.NumBovin;
$$;

CREATE FUNCTION stats.sp_get_TAUREAUX_POTENTIELS(CpBovin text, NumBovin text, CpCheptelDet text, NumCheptelDet text)
RETURNS SETOF stats.TAUREAUX_POTENTIELS LANGUAGE sql STABLE AS $$
    SELECT * FROM stats.TAUREAUX_POTENTIELS t
    WHERE t.CpBovin = sp_get_TAUREAUX_POTENTIELS.CpBovin AND t.NumBovin = sp_get_TAUREAUX_POTENTIELS.NumBovin
      AND t.CpCheptelPresence = sp_get_TAUREAUX_POTENTIELS.CpCheptelDet
      AND t.NumCheptelPresence = sp_get_TAUREAUX_POTENTIELS.NumCheptelDet;
$$;
