-- Stands in for the SQL Server database InterServices (the TIERS procedures go in dbo).

CREATE SCHEMA dbo;

-- One row per link of a tiers with a holder over a period of activity (Tiers.vb reads these
-- columns); a herd is TypeTiers 1. IdEntreprise*: the companies the tiers belongs to, or null.
CREATE TABLE dbo.TIERS (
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
    PRIMARY KEY (TypeTiers, NumeroTiers, DateDebutActivite)
);

-- The tiers' latest link.
CREATE FUNCTION dbo.sp_get_TIERS_NumeroTiers_Dernier(TypeTiers integer, NumeroTiers text)
RETURNS SETOF dbo.TIERS LANGUAGE sql STABLE AS $$
    SELECT * FROM dbo.TIERS t
    WHERE t.TypeTiers = sp_get_TIERS_NumeroTiers_Dernier.TypeTiers AND t.NumeroTiers = sp_get_TIERS_NumeroTiers_Dernier.NumeroTiers
    ORDER BY t.DateDebutActivite DESC LIMIT 1;
$$;

-- The tiers' latest link with the given holder.
CREATE FUNCTION dbo.sp_get_TIERS_NumeroTiers_Detenteur_DernierLien(TypeTiers integer, NumeroTiers text, NumDetenteur text)
RETURNS SETOF dbo.TIERS LANGUAGE sql STABLE AS $$
    SELECT * FROM dbo.TIERS t
    WHERE t.TypeTiers = sp_get_TIERS_NumeroTiers_Detenteur_DernierLien.TypeTiers
      AND t.NumeroTiers = sp_get_TIERS_NumeroTiers_Detenteur_DernierLien.NumeroTiers
      AND t.NumDetenteur = sp_get_TIERS_NumeroTiers_Detenteur_DernierLien.NumDetenteur
    ORDER BY t.DateDebutActivite DESC LIMIT 1;
$$;

-- The tiers' link active on the date (begun on or before it, not ended before it).
CREATE FUNCTION dbo.sp_get_TIERS_NumeroTiers_DtRech(TypeTiers integer, NumeroTiers text, DtRech date)
RETURNS SETOF dbo.TIERS LANGUAGE sql STABLE AS $$
    SELECT * FROM dbo.TIERS t
    WHERE t.TypeTiers = sp_get_TIERS_NumeroTiers_DtRech.TypeTiers AND t.NumeroTiers = sp_get_TIERS_NumeroTiers_DtRech.NumeroTiers
      AND t.DateDebutActivite <= sp_get_TIERS_NumeroTiers_DtRech.DtRech
      AND (t.DateFinActivite IS NULL OR t.DateFinActivite >= sp_get_TIERS_NumeroTiers_DtRech.DtRech)
    ORDER BY t.DateDebutActivite DESC LIMIT 1;
$$;
