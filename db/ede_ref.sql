-- Miscellaneous reference lists (RefBelterexDivers, RefSigDivers and the DictionarySpecialized
-- dictionaries built on them): one row per value of a list code.


-- ===================================================================== BELTEREX references (RefBelterexDivers.vb)

CREATE TABLE belterex.REF_BELTEREX_DIVERS (
    CodeRef varchar NOT NULL,
    ValRef  varchar NOT NULL,
    LibRef  varchar,
    Ordre   integer,
    PRIMARY KEY (CodeRef, ValRef)
);

CREATE FUNCTION belterex.sp_get_REF_BELTEREX_DIVERS(CodeRef text, ValRef text)
RETURNS SETOF belterex.REF_BELTEREX_DIVERS LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.REF_BELTEREX_DIVERS r
    WHERE r.CodeRef = sp_get_REF_BELTEREX_DIVERS.CodeRef AND r.ValRef = sp_get_REF_BELTEREX_DIVERS.ValRef;
$$;

CREATE FUNCTION belterex.sp_getcol_REF_BELTEREX_DIVERS(CodeRef text)
RETURNS SETOF belterex.REF_BELTEREX_DIVERS LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.REF_BELTEREX_DIVERS r
    WHERE r.CodeRef = sp_getcol_REF_BELTEREX_DIVERS.CodeRef ORDER BY r.Ordre, r.ValRef;
$$;


-- ===================================================================== SIG parameters (RefSigDivers.vb)

CREATE TABLE belterex.REF_SIG_DIVERS (
    CodeParam varchar NOT NULL,
    ValParam  varchar NOT NULL,
    LibParam  varchar,
    PRIMARY KEY (CodeParam, ValParam)
);

CREATE FUNCTION belterex.sp_get_REF_SIG_DIVERS(CodeParam text, ValParam text)
RETURNS SETOF belterex.REF_SIG_DIVERS LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.REF_SIG_DIVERS r
    WHERE r.CodeParam = sp_get_REF_SIG_DIVERS.CodeParam AND r.ValParam = sp_get_REF_SIG_DIVERS.ValParam;
$$;

CREATE FUNCTION belterex.sp_getcol_REF_SIG_DIVERS(CodeParam text)
RETURNS SETOF belterex.REF_SIG_DIVERS LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.REF_SIG_DIVERS r
    WHERE r.CodeParam = sp_getcol_REF_SIG_DIVERS.CodeParam ORDER BY r.ValParam;
$$;
