-- The Btrieve files of 015's data path (its database.txt names this database), reached through the
-- BtLib stand-in: the guest file and the table plan, with the columns that 015 reads. An index is a
-- Btrieve key, named <file>_<key name>; the keys are numbered in the order they are created here.
CREATE TABLE kagasql (gasqlkurz char(10) NOT NULL, gasqlke char(2) NOT NULL, gasqltinrka numeric(16,0) NOT NULL,
  gasqlkartennr char(20) NOT NULL);
CREATE UNIQUE INDEX kagasql_key0 ON kagasql (gasqlkurz);
CREATE INDEX kagasql_key1 ON kagasql (gasqlke, gasqltinrka);
CREATE INDEX kagasql_key2 ON kagasql (gasqlkartennr);
CREATE TABLE katpsqltipl (ID integer NOT NULL, Bezeichnung char(10), ButtonX integer, ButtonY integer, SizeW integer,
  SizeH integer, ButtonTag char(20), TischFarbe bigint, TischRund smallint, TischFarbe2 bigint, TischButton smallint,
  Raum integer, Schriftgroesse double precision, Schriftart varchar(20), Tischkomma smallint, Winkel smallint,
  Tischnummer bigint, Personen smallint);
CREATE UNIQUE INDEX katpsqltipl_key0 ON katpsqltipl (ID);
CREATE TABLE katpsqlraum (RaumIndex integer NOT NULL, RaumNummer integer, RaumBezeichnung varchar(25), RaumFarbe bigint,
  RaumSchriftart varchar(20), SchriftGroesse double precision, SchriftFarbe bigint);
CREATE UNIQUE INDEX katpsqlraum_key0 ON katpsqlraum (RaumIndex);
CREATE TABLE katpsqllabel (ID integer NOT NULL, Bezeichnung varchar(20), ButtonX integer, ButtonY integer, SizeW integer,
  SizeH integer, Labelfarbe bigint, Labelkursiv smallint, Labelfett smallint, Raum integer, Gedreht smallint);
CREATE UNIQUE INDEX katpsqllabel_key0 ON katpsqllabel (ID);
CREATE TABLE katpsqlbitm (ID integer NOT NULL, Bezeichnung varchar(50), ButtonX integer, ButtonY integer, SizeW integer,
  SizeH integer, ButtonTag char(20), Raum integer);
CREATE UNIQUE INDEX katpsqlbitm_key0 ON katpsqlbitm (ID);
-- Example data: three guests, and the plan of room 1 (room 2 has one table).
INSERT INTO kagasql VALUES ('HUBER', '01', 1205, '4711'), ('MEIER', '01', 1301, '4712'), ('SCHULZ', '02', 1205, '');
INSERT INTO katpsqlraum VALUES (1, 1, 'Restaurant', -1, 'Arial', 8, -16777216), (2, 2, 'Terrasse', -16744448, 'Arial', 8, -1);
INSERT INTO katpsqltipl VALUES
  (1, '12', 20, 20, 80, 60, '1200', -16744448, 0, -256, 1, 1, 10, 'Arial', 0, 0, 1200, 4),
  (2, '13', 120, 20, 80, 80, '1300', -16744448, 1, -256, 1, 1, 10, 'Arial', 0, 0, 1300, 6),
  (3, '21', 20, 20, 80, 60, '2100', -16744448, 0, -256, 1, 2, 10, 'Arial', 0, 0, 2100, 2);
INSERT INTO katpsqllabel VALUES (1, 'Bar', 220, 20, 60, 20, -1, 0, 1, 1, 0);
INSERT INTO katpsqlbitm VALUES (1, 'pflanze.bmp', 220, 80, 32, 32, '', 1);
