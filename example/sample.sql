-- Sample register and show rows for the example (load after the schema: bash .ci/db example/sample.sql).
INSERT INTO ede.manelv_evenements (IdEvenement, Libelle, DtManifestation) VALUES (1, 'Concours départemental', '2026-09-20');
SELECT setval(pg_get_serial_sequence('ede.manelv_evenements', 'idevenement'), 1);
INSERT INTO ede.manelv_criteres (CdEvenement, CodeRace, CodeCategorie, AgeMax, TBMin) VALUES (1, '46', 'VL', 96, 38.0);
INSERT INTO ede.manelv_criteres (CdEvenement, CodeRace, CodeCategorie) VALUES (1, '66', '--'), (1, '38', '--');

INSERT INTO ede.arsoe_cheptels VALUES ('67123456', 'GAEC DU RIED', '3 rue des Prés', '', '67600', 'SELESTAT'),
                                      ('67654321', 'EARL SCHMITT', '12 route de Saverne', 'BP 4', '67700', 'OTTERSWILLER');

-- A Montbéliarde cow in her second lactation, her dam, and a Prim'Holstein heifer whose dam has test-days.
INSERT INTO ede.arsoe_bovins (Registre, CpBovin, Bovin, Nom, Sexe, DtNaiss, NumTravail, DtPremierVelage, RaceSujet,
                              CpMere, NumMere, NomMere, CpPere, NumPere, NomPere, NomGrandPereMaternel, RacePere, CodeRaceInitial1) VALUES
    ('A', 'FR', '6712345678', 'HERMINE', 2, '2021-02-10', '5678', '2023-03-01', '46', 'FR', '6700000011', 'CAPUCINE', 'FR', '2500000022', 'JUBILE', 'ORAGE', '46', '46'),
    ('A', 'FR', '6798765432', 'LILAS', 2, '2025-01-05', '5432', NULL, '66', 'FR', '6700000033', 'MARGUERITE', 'FR', '6700000044', 'SHOTTLE', 'GOLDWYN', '66', '66'),
    ('A', 'FR', '6733333333', 'NOISETTE', 2, '2020-04-12', '3333', '2023-02-20', '38', 'FR', '7100000055', 'BELLE', 'FR', '7100000066', 'ATOUT', 'VALEUR', '38', '38');
INSERT INTO ede.arsoe_lactations VALUES ('A', 'FR', '6712345678', 1, '2023-03-01', 310, 7100, 395, 335),
                                        ('A', 'FR', '6712345678', 2, '2024-11-02', 320, 8450, 402, 341),
                                        ('A', 'FR', '6700000033', 1, '2022-09-01', 290, 0, 0, 0);
INSERT INTO ede.arsoe_controles VALUES ('FR', '6712345678', 2, '2025-01-10', 345, 'L'),
                                       ('FR', '6700000033', 1, '2022-10-15', 398, 'L'), ('FR', '6700000033', 1, '2022-12-15', 371, 'L');
INSERT INTO ede.arsoe_fingestations VALUES ('A', 'FR', '6712345678', '2023-03-01'), ('A', 'FR', '6712345678', '2024-11-02'),
                                           ('A', 'FR', '6733333333', '2025-03-15');
INSERT INTO ede.arsoe_inseminations VALUES ('FR', '6712345678', '2025-12-20');
INSERT INTO ede.arsoe_mouvements VALUES ('A', 'FR', '6712345678', '67123456', '2021-02-10', NULL, NULL),
                                        ('A', 'FR', '6798765432', '67123456', '2025-01-05', NULL, NULL),
                                        ('A', 'FR', '6733333333', '67654321', '2020-06-01', NULL, NULL);
