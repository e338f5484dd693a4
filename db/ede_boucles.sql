-- Ear tags: cattle tags (BoucleBovin.vb, BoucleNaissBovin*.vb, BilanBouclesBovin.vb), sheep/goat
-- tags (BoucleOvinCaprin*.vb) and sheep/goat order lines (LigneCdeOvinCaprinCollection.vb).


-- ===================================================================== Cattle tags

-- Electro is the electronic type ("TR"...), empty or null for a conventional tag; TypeBou "4" is
-- a birth tag; CodUtil 0 available, 1 used.
CREATE TABLE belterex.SKB (
    CodUtil       integer,
    TDaUtil       timestamp,
    NuCom         integer,
    NuCompRendu   integer,
    NuEnt         varchar,
    TypeBou       varchar,
    Cheptel       varchar,
    CpBovin       varchar,
    Bovin         varchar,
    NuSerie       varchar,
    NuTrav        varchar,
    CodReb        varchar,
    TDComm        timestamp,
    TDLivr        timestamp,
    TDRetour      timestamp,
    NuComFab      varchar,
    TDAttribution timestamp,
    Departement   varchar,
    CodRetour     varchar,
    Electro       varchar,
    CodeFab       varchar,
    CodeEspece    varchar,
    TypPdt        varchar,
    RepPdt1       varchar,
    RepPdt2       varchar,
    TypeBoucle    varchar
);

-- The herd's electronic tags ordered between the two dates, filtered by type and electronic type (LIKE).
CREATE FUNCTION belterex.sp_getcol_SKB_ForListe_Elec(DtMin date, DtMax date, Cheptel text, TypeBou text, Electro text)
RETURNS SETOF belterex.SKB LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.SKB s
    WHERE s.Cheptel = sp_getcol_SKB_ForListe_Elec.Cheptel
      AND s.TDComm::date BETWEEN sp_getcol_SKB_ForListe_Elec.DtMin AND sp_getcol_SKB_ForListe_Elec.DtMax
      AND s.TypeBou LIKE sp_getcol_SKB_ForListe_Elec.TypeBou
      AND s.Electro <> '' AND s.Electro LIKE sp_getcol_SKB_ForListe_Elec.Electro;
$$;

-- The herd's conventional tags ordered between the two dates, filtered by type (LIKE).
CREATE FUNCTION belterex.sp_getcol_SKB_ForListe_Conv(DtMin date, DtMax date, Cheptel text, TypeBou text)
RETURNS SETOF belterex.SKB LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.SKB s
    WHERE s.Cheptel = sp_getcol_SKB_ForListe_Conv.Cheptel
      AND s.TDComm::date BETWEEN sp_getcol_SKB_ForListe_Conv.DtMin AND sp_getcol_SKB_ForListe_Conv.DtMax
      AND s.TypeBou LIKE sp_getcol_SKB_ForListe_Conv.TypeBou
      AND coalesce(s.Electro, '') = '';
$$;

CREATE FUNCTION belterex.sp_get_SKB_Naiss(CpBovin text, Bovin text)
RETURNS SETOF belterex.SKB LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.SKB s
    WHERE s.TypeBou = '4' AND s.CpBovin = sp_get_SKB_Naiss.CpBovin AND s.Bovin = sp_get_SKB_Naiss.Bovin;
$$;

-- The herd's birth tags that are available (CodUtil 0) when Disponible, used (CodUtil 1) when Utilise.
CREATE FUNCTION belterex.sp_getcol_SKB_Naiss(Cheptel text, Disponible boolean, Utilise boolean)
RETURNS SETOF belterex.SKB LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.SKB s
    WHERE s.TypeBou = '4' AND s.Cheptel = sp_getcol_SKB_Naiss.Cheptel
      AND ((sp_getcol_SKB_Naiss.Disponible AND s.CodUtil = 0) OR (sp_getcol_SKB_Naiss.Utilise AND s.CodUtil = 1));
$$;

-- The herd's birth tags attributed between the two dates.
CREATE FUNCTION belterex.sp_getcol_SKB_CheptelDt(NumCheptel text, MinDtAttribution date, MaxDtAttribution date)
RETURNS SETOF belterex.SKB LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.SKB s
    WHERE s.TypeBou = '4' AND s.Cheptel = sp_getcol_SKB_CheptelDt.NumCheptel
      AND s.TDAttribution::date BETWEEN sp_getcol_SKB_CheptelDt.MinDtAttribution AND sp_getcol_SKB_CheptelDt.MaxDtAttribution;
$$;

-- Number of electronic tags ordered between the two dates, per herd, type and electronic type.
CREATE FUNCTION belterex.sp_getcol_Bilan_SKB_Electronique(DtMin date, DtMax date, TypeBou text)
RETURNS TABLE (Cheptel varchar, TypeBou varchar, NbBoucles integer, Electro varchar) LANGUAGE sql STABLE AS $$
    SELECT s.Cheptel, s.TypeBou, count(*)::integer, s.Electro FROM belterex.SKB s
    WHERE s.TDComm::date BETWEEN sp_getcol_Bilan_SKB_Electronique.DtMin AND sp_getcol_Bilan_SKB_Electronique.DtMax
      AND s.TypeBou LIKE sp_getcol_Bilan_SKB_Electronique.TypeBou AND s.Electro <> ''
    GROUP BY s.Cheptel, s.TypeBou, s.Electro;
$$;

-- Number of conventional tags ordered between the two dates, per herd and type.
CREATE FUNCTION belterex.sp_getcol_Bilan_SKB_Conventionelle(DtMin date, DtMax date, TypeBou text)
RETURNS TABLE (Cheptel varchar, TypeBou varchar, NbBoucles integer, Electro varchar) LANGUAGE sql STABLE AS $$
    SELECT s.Cheptel, s.TypeBou, count(*)::integer, NULL::varchar FROM belterex.SKB s
    WHERE s.TDComm::date BETWEEN sp_getcol_Bilan_SKB_Conventionelle.DtMin AND sp_getcol_Bilan_SKB_Conventionelle.DtMax
      AND s.TypeBou LIKE sp_getcol_Bilan_SKB_Conventionelle.TypeBou AND coalesce(s.Electro, '') = ''
    GROUP BY s.Cheptel, s.TypeBou;
$$;


-- ===================================================================== Sheep/goat tags

-- TyComm/SsTyCo: order type and subtype ("I"/"1" first identification, "I"/"2" its second tag,
-- "R" provisional...); TDSaisie: the date the tag was ordered.
CREATE TABLE belterex.REPOC (
    FicFab      varchar NOT NULL,
    CpRep       varchar NOT NULL,
    NumRep      varchar NOT NULL,
    CpCheptel   varchar,
    Cheptel     varchar,
    TyComm      varchar NOT NULL,
    SsTyCo      varchar NOT NULL,
    TypRep      varchar,
    CpOr        varchar,
    CodCoul     varchar,
    CoPaMa      varchar,
    CodPdt      varchar,
    LibPdt      varchar,
    IndicatifFR varchar,
    TDSaisie    timestamp,
    PRIMARY KEY (CpRep, NumRep, TyComm, SsTyCo, FicFab)
);

-- I1 tags with no I2 tag of the same number.
CREATE VIEW belterex.V_REPOC_I1_SEUL AS
    SELECT r.* FROM belterex.REPOC r
    WHERE r.TyComm = 'I' AND r.SsTyCo = '1'
      AND NOT EXISTS (SELECT 1 FROM belterex.REPOC d
                      WHERE d.CpRep = r.CpRep AND d.NumRep = r.NumRep AND d.TyComm = 'I' AND d.SsTyCo = '2');

CREATE FUNCTION belterex.sp_get_REPOC_SansFicFab(CpRep text, NumRep text, TyComm text, SsTyCo text)
RETURNS SETOF belterex.REPOC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.REPOC r
    WHERE r.CpRep = sp_get_REPOC_SansFicFab.CpRep AND r.NumRep = sp_get_REPOC_SansFicFab.NumRep
      AND r.TyComm = sp_get_REPOC_SansFicFab.TyComm AND r.SsTyCo = sp_get_REPOC_SansFicFab.SsTyCo;
$$;

CREATE FUNCTION belterex.sp_get_REPOC(CpRep text, NumRep text, TyComm text, SsTyCo text, FicFab text)
RETURNS SETOF belterex.REPOC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.sp_get_REPOC_SansFicFab(sp_get_REPOC.CpRep, sp_get_REPOC.NumRep, sp_get_REPOC.TyComm, sp_get_REPOC.SsTyCo) r
    WHERE r.FicFab = sp_get_REPOC.FicFab;
$$;

CREATE FUNCTION belterex.sp_getcol_REPOC(CpCheptel text, Cheptel text, TyComm text, SsTyCo text)
RETURNS SETOF belterex.REPOC LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.REPOC r
    WHERE r.CpCheptel = sp_getcol_REPOC.CpCheptel AND r.Cheptel = sp_getcol_REPOC.Cheptel
      AND r.TyComm = sp_getcol_REPOC.TyComm AND r.SsTyCo = sp_getcol_REPOC.SsTyCo;
$$;

CREATE FUNCTION belterex.sp_getcol_V_REPOC_I1_SEUL(CpCheptel text, Cheptel text, DtDeb date, DtFin date)
RETURNS SETOF belterex.V_REPOC_I1_SEUL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.V_REPOC_I1_SEUL r
    WHERE r.CpCheptel = sp_getcol_V_REPOC_I1_SEUL.CpCheptel AND r.Cheptel = sp_getcol_V_REPOC_I1_SEUL.Cheptel
      AND r.TDSaisie::date BETWEEN sp_getcol_V_REPOC_I1_SEUL.DtDeb AND sp_getcol_V_REPOC_I1_SEUL.DtFin;
$$;

CREATE FUNCTION belterex.sp_getcount_V_REPOC_I1_SEUL(CpCheptel text, Cheptel text, DtDeb date, DtFin date)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT count(*)::integer FROM belterex.sp_getcol_V_REPOC_I1_SEUL(sp_getcount_V_REPOC_I1_SEUL.CpCheptel,
        sp_getcount_V_REPOC_I1_SEUL.Cheptel, sp_getcount_V_REPOC_I1_SEUL.DtDeb, sp_getcount_V_REPOC_I1_SEUL.DtFin);
$$;


-- ===================================================================== Sheep/goat order lines

-- One line per product ordered for a herd; the herd number begins with its department.
CREATE TABLE belterex.COMOC (
    CpCheptel varchar NOT NULL,
    Cheptel   varchar NOT NULL,
    FicFab    varchar NOT NULL,
    LibPdt    varchar NOT NULL,
    TDSaisie  timestamp NOT NULL
);

-- Lines of the product entered between the two dates for herds of the department.
CREATE FUNCTION belterex.sp_getcount_COMOC_ProduitPeriode(LibPdt text, DtDeb date, DtFin date, Departement integer)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT count(*)::integer FROM belterex.COMOC c
    WHERE c.LibPdt = sp_getcount_COMOC_ProduitPeriode.LibPdt
      AND c.TDSaisie::date BETWEEN sp_getcount_COMOC_ProduitPeriode.DtDeb AND sp_getcount_COMOC_ProduitPeriode.DtFin
      AND left(c.Cheptel, 2) = sp_getcount_COMOC_ProduitPeriode.Departement::text;
$$;
