-- Stand-in for the project database that another program writes: the tables and columns that
-- the REB exports read, with a small example project. Make it with: sqlite3 Projekt.db < Projekt.sql
CREATE TABLE tbBereich (Bereich TEXT, ProjektNr TEXT, ProjektText TEXT);
INSERT INTO tbBereich VALUES ('Bereich 1', '2026-17', 'Ausbau Gemeindestraße');

CREATE TABLE Q1 (LfdNr INTEGER, Station REAL, PrArtM TEXT);
INSERT INTO Q1 VALUES (1, 0, 'A'), (2, 20.5, 'A'), (3, 40, 'B');

CREATE TABLE QHKurvenband (StBAnfang REAL, StBEnde REAL, Radius REAL, Parameter REAL);
INSERT INTO QHKurvenband VALUES (0, 25.5, -450, 0), (25.5, 40, 1000, 125.5);

-- KzLO marks the positions of VB 21.003, P1A those of VB 21.033 ('0' or '': none); Indi 'L'
-- writes the Vorgabe of VB 21.033 as zero.
CREATE TABLE Q400 (LfdNr INTEGER, PosNr TEXT, Vorgabe REAL, Faktor REAL, KzLO TEXT, P1A TEXT, Indi TEXT);
INSERT INTO Q400 VALUES
  (1, '01.001', 0, 1, 'X', 'X', '0'),
  (2, '01.002', 2.5, 0.75, '0', 'X', '0'),
  (3, '02.001', 0, 1, 'X', '0', '0');

CREATE TABLE PrLv (PosNr TEXT, PosText TEXT);
INSERT INTO PrLv VALUES
  ('01.001', 'Oberboden abtragen und seitlich lagern, Dicke 20 cm'),
  ('01.002', 'Boden lösen und einbauen'),
  ('02.001', 'Frostschutzschicht herstellen');

CREATE TABLE MengenEinzelnUT (PosNr1 TEXT, LaufNr INTEGER, ProfilMenge REAL);
INSERT INTO MengenEinzelnUT VALUES
  ('01.001', 1, 10.5), ('01.001', 2, 0), ('01.001', 3, 8.25),
  ('01.002', 1, 4), ('01.002', 2, 4.5), ('01.002', 3, 5),
  ('02.001', 1, 1.5), ('02.001', 2, 1.5), ('02.001', 3, 2);

-- One table per cross-section type of Q1 (Q + PrArtM), one row per Q400 LfdNr: the line codes of
-- VB 21.003 (KzLO, KzRU) and the point references of VB 21.033 (P1A to P4E).
CREATE TABLE QA (LfdNr INTEGER, KzLO TEXT, KzRU TEXT, P1A TEXT, P2E TEXT, P3A TEXT, P4E TEXT);
INSERT INTO QA VALUES
  (1, 'O', 'U', 'OL0', 'OR0', 'UL0', 'UR0'),
  (2, 'O', 'U', 'OL9', 'OR9', '0', '0'),
  (3, 'O', 'U', '0', '0', '0', '0');
CREATE TABLE QB (LfdNr INTEGER, KzLO TEXT, KzRU TEXT, P1A TEXT, P2E TEXT, P3A TEXT, P4E TEXT);
INSERT INTO QB VALUES
  (1, 'O', 'U', 'O2', 'O3', '0', '0'),
  (2, 'O', 'U', 'O4', 'O4', '0', '0'),
  (3, 'O', 'U', '0', '0', '0', '0');

-- Outline points per station (HochWert) and line (KzLin2): the upper line O, the lower line U.
CREATE TABLE KZLinienGesamtUT (HochWert REAL, KzLin2 TEXT, PunktBz TEXT, RechtsWert REAL, "Höhe" REAL);
INSERT INTO KZLinienGesamtUT VALUES
  (0, 'O', 'O1', -3.25, 1.5), (0, 'O', 'O2', -0.5, 2), (0, 'O', 'O3', 0.5, 2), (0, 'O', 'O4', 3.25, 1.5),
  (0, 'U', 'U1', -3.25, 0.75), (0, 'U', 'U2', 3.25, 0.75),
  (20.5, 'O', 'O1', -3.25, 1.5), (20.5, 'O', 'O2', -0.5, 2), (20.5, 'O', 'O3', 0.5, 2), (20.5, 'O', 'O4', 3.25, 1.5),
  (20.5, 'U', 'U1', -3.25, 0.75), (20.5, 'U', 'U2', 3.25, 0.75),
  (40, 'O', 'O1', -4, 2.5), (40, 'O', 'O2', -1, 10.2), (40, 'O', 'O3', 1, 10.4), (40, 'O', 'O4', 4, 2.5),
  (40, 'U', 'U1', -4, 1.75), (40, 'U', 'U2', 4, 1.75);
