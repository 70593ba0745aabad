-- Schema of the livestock-show module on PostgreSQL, which stands in for SQL Server here: every
-- stored procedure that the code calls is a function of the same name in schema ede (unquoted names
-- fold to lower case), returning the columns the code reads. Reloading this file starts anew.
DROP SCHEMA IF EXISTS ede CASCADE;
CREATE SCHEMA ede;

-- Generic reference table (CodeRef: the table; ValRef: the value) and breeds.
CREATE TABLE ede.ref_divers (
    CodeRef varchar(10) NOT NULL,
    ValRef varchar(10) NOT NULL,
    LibRef text NOT NULL,
    Ordre int NOT NULL DEFAULT 0,
    PRIMARY KEY (CodeRef, ValRef)
);

-- TypeProduction: 0 unknown, 1 milk, 2 meat, 3 mixed; DureeGestation in days.
CREATE TABLE ede.races (
    CodeRace varchar(2) PRIMARY KEY,
    Libelle text NOT NULL,
    DureeGestation int NOT NULL,
    TypeProduction int NOT NULL
);

-- Shows, their participation criteria, groups and sections.
CREATE TABLE ede.manelv_evenements (
    IdEvenement serial PRIMARY KEY,
    Libelle text NOT NULL,
    DtManifestation date NOT NULL
);

CREATE TABLE ede.manelv_criteres (
    IdCritere serial PRIMARY KEY,
    CdEvenement int NOT NULL REFERENCES ede.manelv_evenements ON DELETE CASCADE,
    CodeRace varchar(2) NOT NULL DEFAULT '',
    CodeCategorie varchar(2) NOT NULL DEFAULT '',
    NumLactation smallint NOT NULL DEFAULT 0,
    AgeMin int NOT NULL DEFAULT 0,
    AgeMax int NOT NULL DEFAULT 0,
    TBMin numeric(5,1) NOT NULL DEFAULT 0,
    TAMin numeric(5,1) NOT NULL DEFAULT 0,
    LaitMin int NOT NULL DEFAULT 0,
    AgePremierVelageMin int NOT NULL DEFAULT 0,
    AgePremierVelageMax int NOT NULL DEFAULT 0,
    LaitMeilleurControleMin numeric(6,1) NOT NULL DEFAULT 0
);

CREATE TABLE ede.manelv_groupes (
    IdGroupe serial PRIMARY KEY,
    CdEvenement int NOT NULL REFERENCES ede.manelv_evenements ON DELETE CASCADE,
    Libelle text NOT NULL
);

-- Sexe: 0 any, 1 male, 2 female; 0 for an age or a rank is no limit; '--' all categories.
CREATE TABLE ede.manelv_sections (
    IdSection serial PRIMARY KEY,
    CdEvenement int NOT NULL REFERENCES ede.manelv_evenements ON DELETE CASCADE,
    CdGroupe int REFERENCES ede.manelv_groupes,
    NumOrdre int NOT NULL,
    Description text NOT NULL,
    AgeMin int NOT NULL DEFAULT 0,
    AgeMax int NOT NULL DEFAULT 0,
    Categorie varchar(2) NOT NULL DEFAULT '--',
    NumLactMin smallint NOT NULL DEFAULT 0,
    NumLactMax smallint NOT NULL DEFAULT 0,
    Sexe int NOT NULL DEFAULT 0
);

-- Presented animals and their alerts (the alerts go with their animal).
CREATE TABLE ede.manelv_bovins (
    IdBovin serial PRIMARY KEY,
    CheptelDetenteur varchar(8),
    NomCheptelDetenteur text NOT NULL DEFAULT '',
    Adr1CheptelDetenteur text NOT NULL DEFAULT '',
    Adr2CheptelDetenteur text NOT NULL DEFAULT '',
    CodePostalCheptelDetenteur text NOT NULL DEFAULT '',
    VilleCheptelDetenteur text NOT NULL DEFAULT '',
    CdEvenement int NOT NULL REFERENCES ede.manelv_evenements ON DELETE CASCADE,
    CdSection int REFERENCES ede.manelv_sections,
    NumOrdre text NOT NULL DEFAULT '',
    Categorie varchar(2) NOT NULL,
    NumLactEnCours smallint NOT NULL DEFAULT 0,
    CpBovin varchar(2) NOT NULL,
    Bovin varchar(12) NOT NULL,
    AgeMois int NOT NULL DEFAULT 0,
    Sexe int NOT NULL,
    NumTravail text NOT NULL,
    DtNaiss date,
    Nom text,
    RaceSujet varchar(2),
    CpMere varchar(2),
    NumMere varchar(12),
    NomMere text,
    RaceMere varchar(2),
    CpPere varchar(2),
    NumPere varchar(12),
    NomPere text,
    RacePere varchar(2),
    NomGrandPereMaternel text,
    DtDerniereIA date,
    DtDernierVelage date,
    DtPremierVelage date,
    AgePremierVelage int,
    TypePerfLait varchar(3),
    PerfLaitNumLact smallint,
    PerfLaitDureeLact smallint,
    PerfLaitProd305j int,
    PerfLaitTB305j numeric(5,1),
    PerfLaitTA305j numeric(5,1),
    PerfLaitDtControle date,
    PerfLaitProdMeilleurCtle numeric(6,1),
    DCRE timestamp NOT NULL,
    UCRE varchar(10) NOT NULL,
    DMAJ timestamp NOT NULL,
    UMAJ varchar(10) NOT NULL,
    UNIQUE (CpBovin, Bovin, CdEvenement)
);

CREATE TABLE ede.manelv_alertes (
    IdAlerte serial PRIMARY KEY,
    CdBovin int NOT NULL REFERENCES ede.manelv_bovins ON DELETE CASCADE,
    Code smallint NOT NULL,
    Libelle text NOT NULL,
    Commentaire text,
    DtLevee date,
    UserLevee varchar(10),
    DCRE timestamp NOT NULL,
    UCRE varchar(10) NOT NULL,
    DMAJ timestamp NOT NULL,
    UMAJ varchar(10) NOT NULL
);

-- The animal register: A the general register, V the Vosgienne one; M in ede.arsoe_fingestations
-- holds the calvings due in the last month of gestation. Sexe: 1 male, 2 female. Milk of a
-- test-day in tenths of kg, TB and TA in tenths of g/kg.
CREATE TABLE ede.arsoe_bovins (
    Registre char(1) NOT NULL,
    CpBovin varchar(2) NOT NULL,
    Bovin varchar(12) NOT NULL,
    Nom text,
    Sexe int NOT NULL DEFAULT 0,
    DtNaiss date,
    NumTravail text,
    DtPremierVelage date,
    RaceSujet varchar(2),
    CpMere varchar(2),
    NumMere varchar(12),
    NomMere text,
    CpPere varchar(2),
    NumPere varchar(12),
    NomPere text,
    NomGrandPereMaternel text,
    RacePere varchar(2),
    CodeRaceInitial1 varchar(2),
    CodeRaceInitial2 varchar(2),
    PRIMARY KEY (Registre, CpBovin, Bovin)
);

CREATE TABLE ede.arsoe_lactations (
    Registre char(1) NOT NULL,
    CpBovin varchar(2) NOT NULL,
    Bovin varchar(12) NOT NULL,
    NumLact smallint NOT NULL,
    DtVelage date NOT NULL,
    Duree smallint NOT NULL DEFAULT 0,
    Ref305Lait int NOT NULL DEFAULT 0,
    Ref305TB smallint NOT NULL DEFAULT 0,
    Ref305TA smallint NOT NULL DEFAULT 0
);

CREATE TABLE ede.arsoe_controles (
    CpBovin varchar(2) NOT NULL,
    Bovin varchar(12) NOT NULL,
    NumLact smallint NOT NULL,
    DtControle date NOT NULL,
    Lait int NOT NULL,
    CodeEtat varchar(2)
);

CREATE TABLE ede.arsoe_inseminations (
    CpBovin varchar(2) NOT NULL,
    Bovin varchar(12) NOT NULL,
    DtIA date NOT NULL
);

CREATE TABLE ede.arsoe_fingestations (
    Registre char(1) NOT NULL,
    CpBovin varchar(2) NOT NULL,
    Bovin varchar(12) NOT NULL,
    DtFinGestation date NOT NULL
);

CREATE TABLE ede.arsoe_cheptels (
    Cheptel varchar(8) PRIMARY KEY,
    Destinataire1 text NOT NULL DEFAULT '',
    AdresseVoie text NOT NULL DEFAULT '',
    DistributionSpeciale text NOT NULL DEFAULT '',
    CodePostal text NOT NULL DEFAULT '',
    Commune text NOT NULL DEFAULT ''
);

CREATE TABLE ede.arsoe_mouvements (
    Registre char(1) NOT NULL,
    CpBovin varchar(2) NOT NULL,
    Bovin varchar(12) NOT NULL,
    Cheptel varchar(8) NOT NULL,
    DtEntree date NOT NULL,
    DtSortie date,
    CauseSortie text
);

-- Reads.
CREATE FUNCTION ede.sp_getcol_REF_DIVERS(CodeRef text) RETURNS SETOF ede.ref_divers LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.ref_divers WHERE CodeRef = $1 ORDER BY Ordre, ValRef
$$;

CREATE FUNCTION ede.sp_getcol_RACES() RETURNS SETOF ede.races LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.races ORDER BY CodeRace
$$;

CREATE FUNCTION ede.sp_get_MANELV_EVENEMENTS_Id(IdEvenement int) RETURNS SETOF ede.manelv_evenements LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_evenements WHERE IdEvenement = $1
$$;

CREATE FUNCTION ede.sp_getcol_MANELV_CRITERES_Evenement(CdEvenement int) RETURNS SETOF ede.manelv_criteres LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_criteres WHERE CdEvenement = $1 ORDER BY IdCritere
$$;

CREATE FUNCTION ede.sp_get_MANELV_GROUPES_Id(IdGroupe int) RETURNS SETOF ede.manelv_groupes LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_groupes WHERE IdGroupe = $1
$$;

CREATE FUNCTION ede.sp_get_MANELV_SECTIONS_Id(IdSection int) RETURNS SETOF ede.manelv_sections LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_sections WHERE IdSection = $1
$$;

CREATE FUNCTION ede.sp_get_MANELV_BOVINS_Id(IdBovin int) RETURNS SETOF ede.manelv_bovins LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_bovins WHERE IdBovin = $1
$$;

CREATE FUNCTION ede.sp_get_MANELV_BOVINS_NumBovinEvent(CpBovin text, Bovin text, CdEvenement int) RETURNS SETOF ede.manelv_bovins LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_bovins WHERE CpBovin = $1 AND Bovin = $2 AND CdEvenement = $3
$$;

CREATE FUNCTION ede.sp_getCount_MANELV_BOVINS_Groupe(CdGroupe int) RETURNS bigint LANGUAGE sql STABLE AS $$
    SELECT count(*) FROM ede.manelv_bovins b JOIN ede.manelv_sections s ON s.IdSection = b.CdSection WHERE s.CdGroupe = $1
$$;

CREATE FUNCTION ede.sp_getCount_MANELV_BOVINS_Section(CdSection int) RETURNS bigint LANGUAGE sql STABLE AS $$
    SELECT count(*) FROM ede.manelv_bovins WHERE CdSection = $1
$$;

CREATE FUNCTION ede.sp_getcol_MANELV_ALERTES_Bovin(CdBovin int, bActifs boolean, bLevees boolean) RETURNS SETOF ede.manelv_alertes LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_alertes
    WHERE CdBovin = $1 AND (($2 AND DtLevee IS NULL) OR ($3 AND DtLevee IS NOT NULL))
    ORDER BY Code, IdAlerte
$$;

CREATE FUNCTION ede.sp_get_MANELV_ALERTES_Id(IdAlerte int) RETURNS SETOF ede.manelv_alertes LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.manelv_alertes WHERE IdAlerte = $1
$$;

CREATE FUNCTION ede.sp_get_ARSOE_BOVIN(CpBovin text, Bovin text, Registre text) RETURNS SETOF ede.arsoe_bovins LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.arsoe_bovins WHERE CpBovin = $1 AND Bovin = $2 AND Registre = $3
$$;

CREATE FUNCTION ede.sp_get_ARSOE_DERNIERE_IA(CpBovin text, Bovin text, DtLimite date) RETURNS SETOF ede.arsoe_inseminations LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.arsoe_inseminations WHERE CpBovin = $1 AND Bovin = $2 AND DtIA <= $3 ORDER BY DtIA DESC LIMIT 1
$$;

CREATE FUNCTION ede.sp_getcol_ARSOE_LACTATIONS(CpBovin text, Bovin text, Registre text) RETURNS SETOF ede.arsoe_lactations LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.arsoe_lactations WHERE CpBovin = $1 AND Bovin = $2 AND Registre = $3 ORDER BY NumLact
$$;

CREATE FUNCTION ede.sp_getcol_ARSOE_CONTROLES(CpBovin text, Bovin text, NumLact int) RETURNS SETOF ede.arsoe_controles LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.arsoe_controles WHERE CpBovin = $1 AND Bovin = $2 AND NumLact = $3 ORDER BY DtControle
$$;

CREATE FUNCTION ede.sp_get_ARSOE_MOUVEMENT_Courant(CpBovin text, Bovin text, Registre text)
RETURNS TABLE (Cheptel varchar, DtEntree date, DtSortie date, CauseSortie text, Destinataire1 text, AdresseVoie text,
               DistributionSpeciale text, CodePostal text, Commune text) LANGUAGE sql STABLE AS $$
    SELECT m.Cheptel, m.DtEntree, m.DtSortie, m.CauseSortie, c.Destinataire1, c.AdresseVoie, c.DistributionSpeciale, c.CodePostal, c.Commune
    FROM ede.arsoe_mouvements m LEFT JOIN ede.arsoe_cheptels c ON c.Cheptel = m.Cheptel
    WHERE m.CpBovin = $1 AND m.Bovin = $2 AND m.Registre = $3
    ORDER BY m.DtEntree DESC LIMIT 1
$$;

CREATE FUNCTION ede.sp_get_ARSOE_FIN_GESTATION(CpBovin text, Bovin text, Registre text, DtLimite date) RETURNS SETOF ede.arsoe_fingestations LANGUAGE sql STABLE AS $$
    SELECT * FROM ede.arsoe_fingestations
    WHERE CpBovin = $1 AND Bovin = $2 AND Registre = $3 AND ($4 IS NULL OR DtFinGestation <= $4)
    ORDER BY DtFinGestation DESC LIMIT 1
$$;

-- Writes of the presented animals and their alerts.
CREATE FUNCTION ede.sp_ins_MANELV_BOVINS(CheptelDetenteur text, NomCheptelDetenteur text, Adr1CheptelDetenteur text, Adr2CheptelDetenteur text, CodePostalCheptelDetenteur text, VilleCheptelDetenteur text, CdEvenement int, CdSection int, NumOrdre text, Categorie text, NumLactEnCours int, CpBovin text, Bovin text, AgeMois int, Sexe int, NumTravail text, DtNaiss date, Nom text, RaceSujet text, CpMere text, NumMere text, NomMere text, RaceMere text, CpPere text, NumPere text, NomPere text, RacePere text, NomGrandPereMaternel text, DtDerniereIA date, DtDernierVelage date, DtPremierVelage date, AgePremierVelage int, TypePerfLait text, PerfLaitNumLact int, PerfLaitDureeLact int, PerfLaitProd305j int, PerfLaitTB305j numeric, PerfLaitTA305j numeric, PerfLaitDtControle date, PerfLaitProdMeilleurCtle numeric, Utilisateur text)
RETURNS TABLE (IdBovin int, DCRE timestamp, UCRE varchar, DMAJ timestamp, UMAJ varchar) LANGUAGE sql AS $$
    INSERT INTO ede.manelv_bovins (CheptelDetenteur, NomCheptelDetenteur, Adr1CheptelDetenteur, Adr2CheptelDetenteur, CodePostalCheptelDetenteur, VilleCheptelDetenteur, CdEvenement, CdSection, NumOrdre, Categorie, NumLactEnCours, CpBovin, Bovin, AgeMois, Sexe, NumTravail, DtNaiss, Nom, RaceSujet, CpMere, NumMere, NomMere, RaceMere, CpPere, NumPere, NomPere, RacePere, NomGrandPereMaternel, DtDerniereIA, DtDernierVelage, DtPremierVelage, AgePremierVelage, TypePerfLait, PerfLaitNumLact, PerfLaitDureeLact, PerfLaitProd305j, PerfLaitTB305j, PerfLaitTA305j, PerfLaitDtControle, PerfLaitProdMeilleurCtle, DCRE, UCRE, DMAJ, UMAJ)
    VALUES (CheptelDetenteur, NomCheptelDetenteur, Adr1CheptelDetenteur, Adr2CheptelDetenteur, CodePostalCheptelDetenteur, VilleCheptelDetenteur, CdEvenement, CdSection, NumOrdre, Categorie, NumLactEnCours, CpBovin, Bovin, AgeMois, Sexe, NumTravail, DtNaiss, Nom, RaceSujet, CpMere, NumMere, NomMere, RaceMere, CpPere, NumPere, NomPere, RacePere, NomGrandPereMaternel, DtDerniereIA, DtDernierVelage, DtPremierVelage, AgePremierVelage, TypePerfLait, PerfLaitNumLact, PerfLaitDureeLact, PerfLaitProd305j, PerfLaitTB305j, PerfLaitTA305j, PerfLaitDtControle, PerfLaitProdMeilleurCtle, localtimestamp, Utilisateur, localtimestamp, Utilisateur)
    RETURNING IdBovin, DCRE, UCRE, DMAJ, UMAJ
$$;

CREATE FUNCTION ede.sp_upd_MANELV_BOVINS(CheptelDetenteur text, NomCheptelDetenteur text, Adr1CheptelDetenteur text, Adr2CheptelDetenteur text, CodePostalCheptelDetenteur text, VilleCheptelDetenteur text, CdEvenement int, CdSection int, NumOrdre text, Categorie text, NumLactEnCours int, CpBovin text, Bovin text, AgeMois int, Sexe int, NumTravail text, DtNaiss date, Nom text, RaceSujet text, CpMere text, NumMere text, NomMere text, RaceMere text, CpPere text, NumPere text, NomPere text, RacePere text, NomGrandPereMaternel text, DtDerniereIA date, DtDernierVelage date, DtPremierVelage date, AgePremierVelage int, TypePerfLait text, PerfLaitNumLact int, PerfLaitDureeLact int, PerfLaitProd305j int, PerfLaitTB305j numeric, PerfLaitTA305j numeric, PerfLaitDtControle date, PerfLaitProdMeilleurCtle numeric, Utilisateur text, IdBovin int)
RETURNS TABLE (DMAJ timestamp, UMAJ varchar) LANGUAGE sql AS $$
    UPDATE ede.manelv_bovins SET
        CheptelDetenteur = sp_upd_MANELV_BOVINS.CheptelDetenteur,
        NomCheptelDetenteur = sp_upd_MANELV_BOVINS.NomCheptelDetenteur,
        Adr1CheptelDetenteur = sp_upd_MANELV_BOVINS.Adr1CheptelDetenteur,
        Adr2CheptelDetenteur = sp_upd_MANELV_BOVINS.Adr2CheptelDetenteur,
        CodePostalCheptelDetenteur = sp_upd_MANELV_BOVINS.CodePostalCheptelDetenteur,
        VilleCheptelDetenteur = sp_upd_MANELV_BOVINS.VilleCheptelDetenteur,
        CdEvenement = sp_upd_MANELV_BOVINS.CdEvenement,
        CdSection = sp_upd_MANELV_BOVINS.CdSection,
        NumOrdre = sp_upd_MANELV_BOVINS.NumOrdre,
        Categorie = sp_upd_MANELV_BOVINS.Categorie,
        NumLactEnCours = sp_upd_MANELV_BOVINS.NumLactEnCours,
        CpBovin = sp_upd_MANELV_BOVINS.CpBovin,
        Bovin = sp_upd_MANELV_BOVINS.Bovin,
        AgeMois = sp_upd_MANELV_BOVINS.AgeMois,
        Sexe = sp_upd_MANELV_BOVINS.Sexe,
        NumTravail = sp_upd_MANELV_BOVINS.NumTravail,
        DtNaiss = sp_upd_MANELV_BOVINS.DtNaiss,
        Nom = sp_upd_MANELV_BOVINS.Nom,
        RaceSujet = sp_upd_MANELV_BOVINS.RaceSujet,
        CpMere = sp_upd_MANELV_BOVINS.CpMere,
        NumMere = sp_upd_MANELV_BOVINS.NumMere,
        NomMere = sp_upd_MANELV_BOVINS.NomMere,
        RaceMere = sp_upd_MANELV_BOVINS.RaceMere,
        CpPere = sp_upd_MANELV_BOVINS.CpPere,
        NumPere = sp_upd_MANELV_BOVINS.NumPere,
        NomPere = sp_upd_MANELV_BOVINS.NomPere,
        RacePere = sp_upd_MANELV_BOVINS.RacePere,
        NomGrandPereMaternel = sp_upd_MANELV_BOVINS.NomGrandPereMaternel,
        DtDerniereIA = sp_upd_MANELV_BOVINS.DtDerniereIA,
        DtDernierVelage = sp_upd_MANELV_BOVINS.DtDernierVelage,
        DtPremierVelage = sp_upd_MANELV_BOVINS.DtPremierVelage,
        AgePremierVelage = sp_upd_MANELV_BOVINS.AgePremierVelage,
        TypePerfLait = sp_upd_MANELV_BOVINS.TypePerfLait,
        PerfLaitNumLact = sp_upd_MANELV_BOVINS.PerfLaitNumLact,
        PerfLaitDureeLact = sp_upd_MANELV_BOVINS.PerfLaitDureeLact,
        PerfLaitProd305j = sp_upd_MANELV_BOVINS.PerfLaitProd305j,
        PerfLaitTB305j = sp_upd_MANELV_BOVINS.PerfLaitTB305j,
        PerfLaitTA305j = sp_upd_MANELV_BOVINS.PerfLaitTA305j,
        PerfLaitDtControle = sp_upd_MANELV_BOVINS.PerfLaitDtControle,
        PerfLaitProdMeilleurCtle = sp_upd_MANELV_BOVINS.PerfLaitProdMeilleurCtle,
        DMAJ = localtimestamp, UMAJ = sp_upd_MANELV_BOVINS.Utilisateur
    WHERE IdBovin = sp_upd_MANELV_BOVINS.IdBovin
    RETURNING DMAJ, UMAJ
$$;

CREATE FUNCTION ede.sp_del_MANELV_BOVINS(IdBovin int) RETURNS int LANGUAGE sql AS $$
    WITH d AS (DELETE FROM ede.manelv_bovins WHERE IdBovin = $1 RETURNING 1) SELECT count(*)::int FROM d
$$;

CREATE FUNCTION ede.sp_ins_MANELV_ALERTES(CdBovin int, Code int, Libelle text, Commentaire text, DtLevee date, UserLevee text, Utilisateur text)
RETURNS TABLE (IdAlerte int, DCRE timestamp, UCRE varchar, DMAJ timestamp, UMAJ varchar) LANGUAGE sql AS $$
    INSERT INTO ede.manelv_alertes (CdBovin, Code, Libelle, Commentaire, DtLevee, UserLevee, DCRE, UCRE, DMAJ, UMAJ)
    VALUES (CdBovin, Code, Libelle, Commentaire, DtLevee, UserLevee, localtimestamp, Utilisateur, localtimestamp, Utilisateur)
    RETURNING IdAlerte, DCRE, UCRE, DMAJ, UMAJ
$$;

CREATE FUNCTION ede.sp_upd_MANELV_ALERTES(CdBovin int, Code int, Libelle text, Commentaire text, DtLevee date, UserLevee text, Utilisateur text, IdAlerte int)
RETURNS TABLE (DMAJ timestamp, UMAJ varchar) LANGUAGE sql AS $$
    UPDATE ede.manelv_alertes SET
        CdBovin = sp_upd_MANELV_ALERTES.CdBovin,
        Code = sp_upd_MANELV_ALERTES.Code,
        Libelle = sp_upd_MANELV_ALERTES.Libelle,
        Commentaire = sp_upd_MANELV_ALERTES.Commentaire,
        DtLevee = sp_upd_MANELV_ALERTES.DtLevee,
        UserLevee = sp_upd_MANELV_ALERTES.UserLevee,
        DMAJ = localtimestamp, UMAJ = sp_upd_MANELV_ALERTES.Utilisateur
    WHERE IdAlerte = sp_upd_MANELV_ALERTES.IdAlerte
    RETURNING DMAJ, UMAJ
$$;

CREATE FUNCTION ede.sp_del_MANELV_ALERTES(IdAlerte int) RETURNS int LANGUAGE sql AS $$
    WITH d AS (DELETE FROM ede.manelv_alertes WHERE IdAlerte = $1 RETURNING 1) SELECT count(*)::int FROM d
$$;

-- Reference rows that the code names.
INSERT INTO ede.ref_divers (CodeRef, ValRef, LibRef, Ordre) VALUES
    ('MAELCA', '--', 'Toutes catégories', 0),
    ('MAELCA', 'IN', 'Indéterminée', 1),
    ('MAELCA', 'VL', 'Vache laitière', 2),
    ('MAELCA', 'VT', 'Vache tarie', 3),
    ('MAELCA', 'GL', 'Génisse laitière', 4),
    ('MAELCA', 'GA', 'Génisse allaitante', 5),
    ('MAELCA', 'VA', 'Vache allaitante', 6),
    ('MAELCA', 'MA', 'Mâle', 7),
    ('MAELCA', 'BP', 'Bovin de présentation', 8),
    ('MAELCA', 'VX', 'Veau', 9),
    ('MAETPL', 'MC', 'Meilleur contrôle', 1),
    ('MAETPL', 'ML', 'Meilleure lactation', 2),
    ('MAETPL', 'MLM', 'Meilleure lactation de la mère', 3),
    ('MAETPL', 'MCM', 'Meilleur contrôle de la mère', 4),
    ('MAETPL', 'FV', 'Fraîche vêlée', 5),
    ('MAETPL', 'XX', 'Aucune donnée laitière', 6);

INSERT INTO ede.races (CodeRace, Libelle, DureeGestation, TypeProduction) VALUES
    ('00', 'Toutes races', 0, 0),
    ('14', 'Aubrac', 288, 2),
    ('15', 'Jersiaise', 279, 1),
    ('21', 'Brune', 291, 1),
    ('23', 'Salers', 289, 2),
    ('34', 'Limousine', 292, 2),
    ('35', 'Simmental', 288, 1),
    ('38', 'Charolaise', 287, 2),
    ('41', 'Rouge des prés', 290, 2),
    ('46', 'Montbéliarde', 287, 1),
    ('56', 'Normande', 287, 3),
    ('57', 'Vosgienne', 285, 1),
    ('66', 'Prim''Holstein', 280, 1);
