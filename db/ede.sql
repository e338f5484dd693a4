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
