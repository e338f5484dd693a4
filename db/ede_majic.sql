-- Stands in for the MajIC settings of the EDE database (schema progs, src/MajIC): elements, their
-- tables and SQL steps, the programmes and their lines.

CREATE TABLE progs.MAJIC_ELEMENTS (
    IdElement        serial PRIMARY KEY,
    TypePanel        integer  NOT NULL,
    TitreLabel       varchar,
    TitreElement     varchar,
    NumColonne       smallint NOT NULL,
    NumLigne         smallint NOT NULL,
    Description      varchar,
    DtMaj            timestamp,
    NbEnr            integer,
    TpsExec          bigint,
    ModeRechargement integer,
    BDProcDebut      varchar,
    ProcDebut        varchar,
    BDProcFin        varchar,
    ProcFin          varchar
);

CREATE TABLE progs.MAJIC_TABLES (
    IdTable        serial PRIMARY KEY,
    CdElement      integer NOT NULL,
    TitreTable     varchar NOT NULL,
    NomTableLocale varchar NOT NULL,
    ModeEffacement integer NOT NULL,
    SqlEffacement  varchar,
    DtMaj          timestamp,
    NbEnr          integer,
    TpsExec        bigint,
    BDLocale       varchar,
    ProcChargement varchar,
    ProcDebut      varchar,
    ProcFin        varchar
);

CREATE TABLE progs.MAJIC_INSTRUCTIONSQL (
    IdInstructionSql serial PRIMARY KEY,
    CdTable          integer NOT NULL,
    CdConnexion      integer NOT NULL,
    SqlText          varchar NOT NULL,
    Ordre            integer NOT NULL,
    AvecDepartement  boolean NOT NULL,
    Departement      varchar,
    DtMaj            timestamp,
    NbEnr            integer,
    TpsExec          bigint,
    TimeOut          integer NOT NULL
);

CREATE TABLE progs.MAJIC_PROG_REF (
    IdProg      varchar NOT NULL PRIMARY KEY,
    Description varchar
);

-- A programme line: the element runs in the programme; UserId is who wrote it last.
CREATE TABLE progs.MAJIC_PROG (
    CdProg    varchar NOT NULL,
    CdElement integer NOT NULL,
    UserId    integer,
    PRIMARY KEY (CdProg, CdElement)
);

CREATE FUNCTION progs.sp_get_MAJIC_ELEMENTS(IdElement integer)
RETURNS SETOF progs.MAJIC_ELEMENTS LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_ELEMENTS e WHERE e.IdElement = sp_get_MAJIC_ELEMENTS.IdElement;
$$;

CREATE FUNCTION progs.sp_getcol_MAJIC_ELEMENTS()
RETURNS SETOF progs.MAJIC_ELEMENTS LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_ELEMENTS e ORDER BY e.IdElement;
$$;

CREATE FUNCTION progs.sp_get_MAJIC_TABLES(IdTable integer)
RETURNS SETOF progs.MAJIC_TABLES LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_TABLES t WHERE t.IdTable = sp_get_MAJIC_TABLES.IdTable;
$$;

CREATE FUNCTION progs.sp_getcol_MAJIC_TABLES()
RETURNS SETOF progs.MAJIC_TABLES LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_TABLES t ORDER BY t.IdTable;
$$;

CREATE FUNCTION progs.sp_getcol_MAJIC_TABLES_Element(CdElement integer)
RETURNS SETOF progs.MAJIC_TABLES LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_TABLES t WHERE t.CdElement = sp_getcol_MAJIC_TABLES_Element.CdElement ORDER BY t.IdTable;
$$;

CREATE FUNCTION progs.sp_get_MAJIC_INSTRUCTIONSQL(IdInstructionSql integer)
RETURNS SETOF progs.MAJIC_INSTRUCTIONSQL LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_INSTRUCTIONSQL i WHERE i.IdInstructionSql = sp_get_MAJIC_INSTRUCTIONSQL.IdInstructionSql;
$$;

CREATE FUNCTION progs.sp_getcol_MAJIC_INSTRUCTIONSQL_Table(CdTable integer)
RETURNS SETOF progs.MAJIC_INSTRUCTIONSQL LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_INSTRUCTIONSQL i WHERE i.CdTable = sp_getcol_MAJIC_INSTRUCTIONSQL_Table.CdTable ORDER BY i.Ordre;
$$;

CREATE FUNCTION progs.sp_get_MAJIC_PROG_REF(IdProg text)
RETURNS SETOF progs.MAJIC_PROG_REF LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_PROG_REF p WHERE p.IdProg = sp_get_MAJIC_PROG_REF.IdProg;
$$;

CREATE FUNCTION progs.sp_getcol_MAJIC_PROG_REF()
RETURNS SETOF progs.MAJIC_PROG_REF LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_PROG_REF p ORDER BY p.IdProg;
$$;

CREATE FUNCTION progs.sp_get_MAJIC_PROG(CdElement integer, CdProg text)
RETURNS SETOF progs.MAJIC_PROG LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_PROG l
    WHERE l.CdElement = sp_get_MAJIC_PROG.CdElement AND l.CdProg = sp_get_MAJIC_PROG.CdProg;
$$;

CREATE FUNCTION progs.sp_getcol_MAJIC_PROG_Element(CdElement integer)
RETURNS SETOF progs.MAJIC_PROG LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_PROG l WHERE l.CdElement = sp_getcol_MAJIC_PROG_Element.CdElement ORDER BY l.CdProg;
$$;

-- The programme's lines; WithNX adds the lines of programme NX, which run with every programme.
CREATE FUNCTION progs.sp_getcol_MAJIC_PROG_Programme(CdProg text, WithNX boolean)
RETURNS SETOF progs.MAJIC_PROG LANGUAGE sql STABLE AS $$
    SELECT * FROM progs.MAJIC_PROG l
    WHERE l.CdProg = sp_getcol_MAJIC_PROG_Programme.CdProg
       OR (sp_getcol_MAJIC_PROG_Programme.WithNX AND l.CdProg = 'NX')
    ORDER BY l.CdElement;
$$;

-- Writes a programme line: MODE I (insert) or U (update) writes the pair, D deletes it.
CREATE FUNCTION progs.Action_MAJIC_PROG(MODE text, CdElement integer, CdProg text, UserId integer)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO progs.MAJIC_PROG (CdProg, CdElement, UserId)
    SELECT Action_MAJIC_PROG.CdProg, Action_MAJIC_PROG.CdElement, Action_MAJIC_PROG.UserId
    WHERE Action_MAJIC_PROG.MODE IN ('I', 'U')
    ON CONFLICT (CdProg, CdElement) DO UPDATE SET UserId = EXCLUDED.UserId;
    DELETE FROM progs.MAJIC_PROG l
    WHERE Action_MAJIC_PROG.MODE = 'D'
      AND l.CdProg = Action_MAJIC_PROG.CdProg AND l.CdElement = Action_MAJIC_PROG.CdElement;
$$;
