-- EDE, VSE messages (Vse.vb, DictionarySpecialized/VseDefinitionDictionary.vb): the layout of each
-- VSE code in the 256-character record, per BDNI specification (CdcBdni: 1 LLBdni, 2 LdetLL).
-- Debut and Fin are 1-based and inclusive; Format is A<n>, VA<n>, N<n>, D (8) or H (6).

CREATE TABLE belterex.VSE_DEFINITION (
    CodeVse      varchar NOT NULL,
    CdcBdni      integer NOT NULL,
    NomZone      varchar NOT NULL,
    Debut        integer NOT NULL,
    Fin          integer NOT NULL,
    Libelle      varchar,
    Format       varchar NOT NULL,
    PrerequisCre integer,
    PrerequisInv integer,
    PrerequisMod integer,
    PrerequisDem integer,
    PrerequisInf integer,
    PrerequisEcq integer,
    PrerequisEdi integer,
    PrerequisErr integer,
    PRIMARY KEY (CodeVse, CdcBdni, NomZone)
);

CREATE FUNCTION belterex.sp_getcol_VSE_DEFINITION(CodeVse text, CdcBdni integer)
RETURNS SETOF belterex.VSE_DEFINITION LANGUAGE sql STABLE AS $$
    SELECT * FROM belterex.VSE_DEFINITION d
    WHERE d.CodeVse = sp_getcol_VSE_DEFINITION.CodeVse AND d.CdcBdni = sp_getcol_VSE_DEFINITION.CdcBdni
    ORDER BY d.Debut;
$$;

-- The zones Vse writes (E5, E6 from its constructor, E9 read by NumeroVse, F1/F2/F3/F5 by BuildVSE).
INSERT INTO belterex.VSE_DEFINITION (CodeVse, CdcBdni, NomZone, Debut, Fin, Libelle, Format) VALUES
    ('V01', 1, 'E5',   1,   3, 'Type VSE',             'A3'),
    ('V01', 1, 'E6',   4,   9, 'Code VSE',             'A6'),
    ('V01', 1, 'E9',  10,  17, 'Numéro VSE',           'N8'),
    ('V01', 1, 'F1',  18,  25, 'Date dernier statut',  'D'),
    ('V01', 1, 'F2',  26,  31, 'Heure dernier statut', 'H'),
    ('V01', 1, 'F3',  32,  34, NULL,                   'A3'),
    ('V01', 1, 'F5',  35,  35, NULL,                   'A1'),
    ('V01', 2, 'E5',   1,   3, 'Type VSE',             'A3'),
    ('V01', 2, 'E6',   4,  13, 'Code VSE',             'VA10'),
    ('V01', 2, 'E9',  14,  22, 'Numéro VSE',           'N9'),
    ('V01', 2, 'F1',  23,  30, 'Date dernier statut',  'D'),
    ('V01', 2, 'F2',  31,  36, 'Heure dernier statut', 'H'),
    ('V01', 2, 'F3',  37,  39, NULL,                   'A3'),
    ('V01', 2, 'F5', 256, 256, NULL,                   'A1');
