-- Milk recording (CL): sectors, agents' activities and rates, the contracts of a herd and its
-- subscription options. A period filter keeps the rows that overlap it (bounds included); a row
-- "at a date" is the one running that day, the latest start first.


-- ===================================================================== Sectors (Secteur.vb, SecteurCollection.vb)

CREATE TABLE ref.CL_SECTEUR (
    Secteur       varchar NOT NULL PRIMARY KEY,
    Controleur    varchar,
    NomControleur varchar,
    Nom           varchar,
    Prenom        varchar
);

CREATE FUNCTION ref.sp_getcol_CL_SECTEUR()
RETURNS SETOF ref.CL_SECTEUR LANGUAGE sql STABLE AS $$
    SELECT * FROM ref.CL_SECTEUR s ORDER BY s.Secteur;
$$;

CREATE FUNCTION ref.sp_get_CL_SECTEUR(Secteur text)
RETURNS SETOF ref.CL_SECTEUR LANGUAGE sql STABLE AS $$
    SELECT * FROM ref.CL_SECTEUR s WHERE s.Secteur = sp_get_CL_SECTEUR.Secteur;
$$;


-- ===================================================================== Agents' activities (ActiviteCL.vb, ActiviteCLCollection.vb)

CREATE TABLE belterex.CL_ACTIVITE (
    IdActivite           integer   NOT NULL PRIMARY KEY,
    Controleur           varchar   NOT NULL,
    Type                 varchar   NOT NULL,
    Libelle              varchar,
    Date                 timestamp,
    NbJour               numeric,
    OrdreDeMission       boolean   NOT NULL DEFAULT false,
    Preparation          varchar,
    Lieu                 varchar,
    Note1                varchar,
    Note2                varchar,
    Validation           varchar,
    Km                   smallint,
    HeureDebut           timestamp,
    HeureFin             timestamp,
    Vehicule             varchar,
    UL                   varchar,
    Nb                   smallint,
    CalculTemps          timestamp,
    HeureRef             timestamp,
    Cheptel              varchar,
    FraisForfait         numeric,
    FraisNombre          numeric,
    FraisReel            numeric,
    LP_Nb_Agent          varchar,
    LP_Effectif          smallint,
    LP_ResponsableMesure varchar,
    LP_TraiteObservee    varchar,
    Annee                smallint  NOT NULL,
    Mois                 smallint  NOT NULL,
    AnneeMois            varchar   NOT NULL,
    NbMinutes            integer,
    DonneeCorrigee       boolean   NOT NULL DEFAULT false
);

CREATE FUNCTION ref.sp_get_CL_ACTIVITE(IdActivite integer)
RETURNS SETOF belterex.CL_ACTIVITE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_ACTIVITE a WHERE a.IdActivite = sp_get_CL_ACTIVITE.IdActivite;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_ACTIVITE_Controleur(Controleur text)
RETURNS SETOF belterex.CL_ACTIVITE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_ACTIVITE a
    WHERE a.Controleur = sp_getcol_CL_ACTIVITE_Controleur.Controleur ORDER BY a.Date, a.IdActivite;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_ACTIVITE_ControleurPeriodeType(Controleur text, DtDebut date, DtFin date, Type text DEFAULT NULL)
RETURNS SETOF belterex.CL_ACTIVITE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_ACTIVITE a
    WHERE a.Controleur = sp_getcol_CL_ACTIVITE_ControleurPeriodeType.Controleur
      AND a.Date >= sp_getcol_CL_ACTIVITE_ControleurPeriodeType.DtDebut
      AND a.Date < sp_getcol_CL_ACTIVITE_ControleurPeriodeType.DtFin + 1
      AND (sp_getcol_CL_ACTIVITE_ControleurPeriodeType.Type IS NULL OR a.Type = sp_getcol_CL_ACTIVITE_ControleurPeriodeType.Type)
    ORDER BY a.Date, a.IdActivite;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_ACTIVITE_ControleurPeriode(Controleur text, DtDebut date, DtFin date)
RETURNS SETOF belterex.CL_ACTIVITE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.sp_getcol_CL_ACTIVITE_ControleurPeriodeType(sp_getcol_CL_ACTIVITE_ControleurPeriode.Controleur,
        sp_getcol_CL_ACTIVITE_ControleurPeriode.DtDebut, sp_getcol_CL_ACTIVITE_ControleurPeriode.DtFin);
$$;

CREATE FUNCTION belterex.sp_getcol_CL_ACTIVITE_ControleurAnneeMoisType(Controleur text, AnneeMois text, Type text DEFAULT NULL)
RETURNS SETOF belterex.CL_ACTIVITE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_ACTIVITE a
    WHERE a.Controleur = sp_getcol_CL_ACTIVITE_ControleurAnneeMoisType.Controleur
      AND a.AnneeMois = sp_getcol_CL_ACTIVITE_ControleurAnneeMoisType.AnneeMois
      AND (sp_getcol_CL_ACTIVITE_ControleurAnneeMoisType.Type IS NULL OR a.Type = sp_getcol_CL_ACTIVITE_ControleurAnneeMoisType.Type)
    ORDER BY a.Date, a.IdActivite;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_ACTIVITE_ControleurAnneeMois(Controleur text, AnneeMois text)
RETURNS SETOF belterex.CL_ACTIVITE LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.sp_getcol_CL_ACTIVITE_ControleurAnneeMoisType(sp_getcol_CL_ACTIVITE_ControleurAnneeMois.Controleur,
        sp_getcol_CL_ACTIVITE_ControleurAnneeMois.AnneeMois);
$$;


-- ===================================================================== Agents' activity rates (TauxActiviteAgentCL.vb, …Collection.vb)

CREATE TABLE belterex.CL_RFTXACTI (
    NUMOCL  varchar   NOT NULL,
    NAGENT  varchar   NOT NULL,
    DATEDEB timestamp NOT NULL,
    DATEFIN timestamp,
    TXACTI  numeric   NOT NULL,
    DMAJ    timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY (NUMOCL, NAGENT, DATEDEB)
);

CREATE FUNCTION belterex.sp_get_CL_RFTXACTI_Id(NUMOCL text, NAGENT text, DATEDEB date)
RETURNS SETOF belterex.CL_RFTXACTI LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_RFTXACTI t
    WHERE t.NUMOCL = sp_get_CL_RFTXACTI_Id.NUMOCL AND t.NAGENT = sp_get_CL_RFTXACTI_Id.NAGENT
      AND t.DATEDEB = sp_get_CL_RFTXACTI_Id.DATEDEB;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_RFTXACTI_OclDtRech(NUMOCL text, DtRech date)
RETURNS SETOF belterex.CL_RFTXACTI LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_RFTXACTI t
    WHERE t.NUMOCL = sp_getcol_CL_RFTXACTI_OclDtRech.NUMOCL
      AND t.DATEDEB <= sp_getcol_CL_RFTXACTI_OclDtRech.DtRech
      AND (t.DATEFIN IS NULL OR t.DATEFIN >= sp_getcol_CL_RFTXACTI_OclDtRech.DtRech)
    ORDER BY t.NAGENT, t.DATEDEB DESC;
$$;

CREATE FUNCTION belterex.sp_get_CL_RFTXACTI_OclAgentDtRech(NUMOCL text, NAGENT text, DtRech date)
RETURNS SETOF belterex.CL_RFTXACTI LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.sp_getcol_CL_RFTXACTI_OclDtRech(sp_get_CL_RFTXACTI_OclAgentDtRech.NUMOCL, sp_get_CL_RFTXACTI_OclAgentDtRech.DtRech) t
    WHERE t.NAGENT = sp_get_CL_RFTXACTI_OclAgentDtRech.NAGENT LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_RFTXACTI_All()
RETURNS SETOF belterex.CL_RFTXACTI LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_RFTXACTI t ORDER BY t.NUMOCL, t.NAGENT, t.DATEDEB;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_RFTXACTI_Ocl(NUMOCL text)
RETURNS SETOF belterex.CL_RFTXACTI LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_RFTXACTI t WHERE t.NUMOCL = sp_getcol_CL_RFTXACTI_Ocl.NUMOCL ORDER BY t.NAGENT, t.DATEDEB;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_RFTXACTI_Agent(NAGENT text)
RETURNS SETOF belterex.CL_RFTXACTI LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_RFTXACTI t WHERE t.NAGENT = sp_getcol_CL_RFTXACTI_Agent.NAGENT ORDER BY t.NUMOCL, t.DATEDEB;
$$;


-- ===================================================================== Advisory contracts (ContratConseilCL.vb, …Collection.vb)

CREATE TABLE belterex.CL_HIS_ADHCL (
    UL        varchar   NOT NULL,
    Cheptel   varchar   NOT NULL,
    CodTypAdh varchar,
    LibTypAdh varchar,
    DaDeb     timestamp NOT NULL,
    DaFin     timestamp,
    PRIMARY KEY (UL, DaDeb)
);

CREATE FUNCTION belterex.sp_getcol_CL_HIS_ADHCL_CheptelPeriode(Cheptel text, DtDebPeriode date, DtFinPeriode date)
RETURNS SETOF belterex.CL_HIS_ADHCL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_HIS_ADHCL a
    WHERE a.Cheptel = sp_getcol_CL_HIS_ADHCL_CheptelPeriode.Cheptel
      AND a.DaDeb <= sp_getcol_CL_HIS_ADHCL_CheptelPeriode.DtFinPeriode
      AND (a.DaFin IS NULL OR a.DaFin >= sp_getcol_CL_HIS_ADHCL_CheptelPeriode.DtDebPeriode)
    ORDER BY a.DaDeb DESC;
$$;

CREATE FUNCTION belterex.sp_get_CL_HIS_ADHCL_ChepDtRech(DtRech date, Cheptel text)
RETURNS SETOF belterex.CL_HIS_ADHCL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.sp_getcol_CL_HIS_ADHCL_CheptelPeriode(sp_get_CL_HIS_ADHCL_ChepDtRech.Cheptel,
        sp_get_CL_HIS_ADHCL_ChepDtRech.DtRech, sp_get_CL_HIS_ADHCL_ChepDtRech.DtRech) LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_HIS_ADHCL_Cheptel(Cheptel text)
RETURNS SETOF belterex.CL_HIS_ADHCL LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_HIS_ADHCL a WHERE a.Cheptel = sp_getcol_CL_HIS_ADHCL_Cheptel.Cheptel ORDER BY a.DaDeb DESC;
$$;


-- ===================================================================== Weighing contracts (ContratPeseeCL.vb, …Collection.vb)

CREATE TABLE belterex.CL_CONTRAT (
    CodPays       varchar   NOT NULL DEFAULT 'FR',
    UL            varchar   NOT NULL,
    Cheptel       varchar   NOT NULL,
    AdhCLDeb      timestamp NOT NULL,
    AdhCLFin      timestamp,
    NatureContrat varchar,
    CodRespMesur  varchar,
    CodRobTrai    varchar,
    LibRobTrai    varchar,
    FRPACL        varchar,
    CodPreRobTrai boolean   NOT NULL DEFAULT false,
    SectCL        varchar,
    PRIMARY KEY (UL, AdhCLDeb)
);

CREATE FUNCTION belterex.sp_get_CL_CONTRAT_ChepDtRech(DtRech date, Cheptel text)
RETURNS SETOF belterex.CL_CONTRAT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_CONTRAT c
    WHERE c.Cheptel = sp_get_CL_CONTRAT_ChepDtRech.Cheptel AND c.AdhCLDeb <= sp_get_CL_CONTRAT_ChepDtRech.DtRech
      AND (c.AdhCLFin IS NULL OR c.AdhCLFin >= sp_get_CL_CONTRAT_ChepDtRech.DtRech)
    ORDER BY c.AdhCLDeb DESC LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_CONTRAT_Cheptel(Cheptel text)
RETURNS SETOF belterex.CL_CONTRAT LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_CONTRAT c WHERE c.Cheptel = sp_getcol_CL_CONTRAT_Cheptel.Cheptel ORDER BY c.AdhCLDeb DESC;
$$;


-- ===================================================================== SIG contracts (ContratCLSig.vb, …Collection.vb)

CREATE TABLE belterex.ULTYCO (
    COPAUL      varchar   NOT NULL DEFAULT 'FR',
    NUMEUL      varchar   NOT NULL,
    Cheptel     varchar   NOT NULL,
    Departement varchar,
    DACOCL      timestamp NOT NULL,
    DAFICL      timestamp,
    NACOCL      varchar,
    REMESU      varchar,
    TROBCL      varchar,
    FRPACL      varchar,
    NUMOCL      varchar,
    PRROTR      boolean   NOT NULL DEFAULT false,
    SECHCL      varchar,
    COSICO      boolean   NOT NULL DEFAULT false,
    PRIMARY KEY (NUMEUL, DACOCL)
);

CREATE FUNCTION belterex.sp_get_ULTYCO_CheptelDt(DtRech date, Cheptel text)
RETURNS SETOF belterex.ULTYCO LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ULTYCO u
    WHERE u.Cheptel = sp_get_ULTYCO_CheptelDt.Cheptel AND u.DACOCL <= sp_get_ULTYCO_CheptelDt.DtRech
      AND (u.DAFICL IS NULL OR u.DAFICL >= sp_get_ULTYCO_CheptelDt.DtRech)
    ORDER BY u.DACOCL DESC LIMIT 1;
$$;

CREATE FUNCTION belterex.sp_getcol_ULTYCO(Cheptel text)
RETURNS SETOF belterex.ULTYCO LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ULTYCO u WHERE u.Cheptel = sp_getcol_ULTYCO.Cheptel ORDER BY u.DACOCL DESC;
$$;


-- ===================================================================== CPB contracts (ContratCpb.vb, …Collection.vb)

CREATE TABLE belterex.ECB (
    CpCheptel      varchar   NOT NULL,
    Cheptel        varchar   NOT NULL,
    TDDebCon       timestamp NOT NULL,
    CodeRace       varchar   NOT NULL,
    TypeContrat    varchar   NOT NULL,
    CodeCps        varchar,
    TypeProg       varchar,
    CodeFinContrat varchar,
    TDFinCon       timestamp,
    PRIMARY KEY (CpCheptel, Cheptel, TDDebCon, CodeRace, TypeContrat)
);

CREATE FUNCTION belterex.sp_get_ECB(CpCheptel text, Cheptel text, dtDebut date, CodeRace text, TypeContrat text)
RETURNS SETOF belterex.ECB LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ECB e
    WHERE e.CpCheptel = sp_get_ECB.CpCheptel AND e.Cheptel = sp_get_ECB.Cheptel AND e.TDDebCon = sp_get_ECB.dtDebut
      AND e.CodeRace = sp_get_ECB.CodeRace AND e.TypeContrat = sp_get_ECB.TypeContrat;
$$;

-- Active: no end date.
CREATE FUNCTION belterex.sp_getcol_ECB(CpCheptel text, Cheptel text, OnlyActif boolean DEFAULT false)
RETURNS SETOF belterex.ECB LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.ECB e
    WHERE e.CpCheptel = sp_getcol_ECB.CpCheptel AND e.Cheptel = sp_getcol_ECB.Cheptel
      AND (NOT sp_getcol_ECB.OnlyActif OR e.TDFinCon IS NULL)
    ORDER BY e.TDDebCon DESC, e.CodeRace;
$$;


-- ===================================================================== Subscription options (OptionAboCL.vb, BaseObjetSig.vb)

CREATE TABLE belterex.CL_OPTABO (
    COPACH varchar   NOT NULL DEFAULT 'FR',
    NUCHEP varchar   NOT NULL,
    OPTSER varchar   NOT NULL,
    DADEAD timestamp NOT NULL,
    DAFIAD timestamp,
    FERPIL varchar,
    SECHCL varchar,
    DCRE   timestamp NOT NULL DEFAULT now(),
    DMAJ   timestamp NOT NULL DEFAULT now(),
    COOC   varchar,
    COSI   varchar,
    COSU   boolean   NOT NULL DEFAULT false,
    PRIMARY KEY (COPACH, NUCHEP, OPTSER, DADEAD)
);

CREATE FUNCTION belterex.sp_getcol_CL_OPTABO_CheptelPeriode(COPACH text, NUCHEP text, DtDebut date, DtFin date)
RETURNS SETOF belterex.CL_OPTABO LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_OPTABO o
    WHERE o.COPACH = sp_getcol_CL_OPTABO_CheptelPeriode.COPACH AND o.NUCHEP = sp_getcol_CL_OPTABO_CheptelPeriode.NUCHEP
      AND o.DADEAD <= sp_getcol_CL_OPTABO_CheptelPeriode.DtFin
      AND (o.DAFIAD IS NULL OR o.DAFIAD >= sp_getcol_CL_OPTABO_CheptelPeriode.DtDebut)
    ORDER BY o.OPTSER, o.DADEAD;
$$;

CREATE FUNCTION belterex.sp_getcol_CL_OPTABO_CheptelDtRech(COPACH text, NUCHEP text, DtRech date)
RETURNS SETOF belterex.CL_OPTABO LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.sp_getcol_CL_OPTABO_CheptelPeriode(sp_getcol_CL_OPTABO_CheptelDtRech.COPACH,
        sp_getcol_CL_OPTABO_CheptelDtRech.NUCHEP, sp_getcol_CL_OPTABO_CheptelDtRech.DtRech, sp_getcol_CL_OPTABO_CheptelDtRech.DtRech);
$$;

CREATE FUNCTION belterex.sp_getcol_CL_OPTABO_Cheptel(COPACH text, NUCHEP text)
RETURNS SETOF belterex.CL_OPTABO LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.CL_OPTABO o
    WHERE o.COPACH = sp_getcol_CL_OPTABO_Cheptel.COPACH AND o.NUCHEP = sp_getcol_CL_OPTABO_Cheptel.NUCHEP
    ORDER BY o.OPTSER, o.DADEAD;
$$;
