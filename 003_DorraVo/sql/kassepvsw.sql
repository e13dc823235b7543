-- The tables that the handlers of 003's Pervasive main database (PARAM.INI SQLDATENBANK) need, in PostgreSQL's
-- words; clsSqlHandler creates the others that it looks for when it connects (suppliers, motives, titles ...).
-- The Btrieve data path of the same database (example/psql/database.txt) reaches them through the BtLib
-- stand-in: an index is a Btrieve key, named <table>_<key name>, numbered in the order it is created here.
-- KE bookings (clsKaKePVSW): key Key1.
CREATE TABLE kakesql (kesqldat date, kesqlbetrieb smallint, kesqlkurz char(2), kesqllvart char(2), kesqlzinr smallint,
  kesqlarnr integer, kesqlmwebene smallint, kesqlmenge double precision, kesqlumsatz double precision, kesqlbukz char(1),
  kesqlid bigint);
CREATE INDEX kakesql_key1 ON kakesql (kesqldat, kesqlbetrieb, kesqlkurz, kesqllvart, kesqlzinr, kesqlarnr, kesqlmwebene);
-- Guests (clsKaGaPVSW), columns in the order it reads them, with their motives and discounts. The handler reads
-- keys 0 (short name), 2 (account), 3 (till and table) and 4 (card) under the names PK_gasqlkurz, key1, key2
-- and key3; key 1, key0, is the short name again.
CREATE TABLE kagasql (gasqlkurz text NOT NULL, gasqlanrede text, gasqltitel text, gasqlnachname text, gasqlvorname text,
  gasqlname2 text, gasqlname3 text, gasqlstr text, gasqlstr2 text, gasqlpostfach text, gasqlstaat text, gasqlplz text,
  gasqlort text, gasqltel text, gasqlfax text, gasqlemail text, gasqlkundennr text, gasqluid text, gasqlbem text,
  gasqlbem2 text, gasqlke text, gasqltinrka bigint, gasqlkonto integer, gasqlverrechnet double precision,
  gasqlkartennr text, gasqlkarteauf double precision, gasqlkarteab double precision, gasqlpreisebene integer,
  gasqlmwebene integer, gasqlrabbetr double precision, gasqlrabstandard integer, gasqlstammga integer,
  gasqlgesperrt integer, gasqlakonto double precision, gasqlrahmen double precision, gasqlliform integer);
CREATE UNIQUE INDEX kagasql_pk_gasqlkurz ON kagasql (gasqlkurz);
CREATE UNIQUE INDEX kagasql_key0 ON kagasql (gasqlkurz);
CREATE INDEX kagasql_key1 ON kagasql (gasqlkonto);
CREATE INDEX kagasql_key2 ON kagasql (gasqlke, gasqltinrka);
CREATE INDEX kagasql_key3 ON kagasql (gasqlkartennr);
CREATE TABLE kagasqlmotivegast (gasqlkurz text NOT NULL, m1 text, m2 text, m3 text, m4 text, m5 text, m6 text, m7 text,
  m8 text, m9 text, m10 text);
CREATE UNIQUE INDEX kagasqlmotivegast_pk_gasqlkurz ON kagasqlmotivegast (gasqlkurz);
CREATE TABLE kagasqlrabatte (gasqlkurz text NOT NULL, gasqlrabwg1 integer, gasqlrab1 integer, gasqlrabwg2 integer,
  gasqlrab2 integer, gasqlrabwg3 integer, gasqlrab3 integer, gasqlrabwg4 integer, gasqlrab4 integer,
  gasqlrabwg5 integer, gasqlrab5 integer);
CREATE UNIQUE INDEX kagasqlrabatte_pk_gasqlkurz ON kagasqlrabatte (gasqlkurz);
-- Chain-till tables (clsKaKeTiPVSW), in the types of the handler's own CREATE TABLE, which its reads need
-- (clsSqlHandler's has decimal table numbers and dates): key Key1.
CREATE TABLE kaketisql (ketisqlke char(2) NOT NULL, ketisqltinr bigint NOT NULL, ketisqlsutisch double precision,
  ketisqlzei smallint, ketisqlname char(8), ketisqlwsnr smallint, ketisqldatum date, ketisqluhrz smallint,
  ketisqlsperrereko smallint, ketisqleroeffvonke char(2), ketisqlreart char(6), ketisqldboxretr char(1));
CREATE UNIQUE INDEX kaketisql_key1 ON kaketisql (ketisqlke, ketisqltinr);
-- Locks (clsKaLockPVSW): key PK_locksqlkey.
CREATE TABLE kalocksql (locksqlkey char(32) NOT NULL, locksqlwsnr numeric(3,0), locksqlwsname char(20),
  locksqlhostname char(128), locksqlfiller char(312));
CREATE UNIQUE INDEX kalocksql_pk_locksqlkey ON kalocksql (locksqlkey);
CREATE INDEX kalocksql_key1 ON kalocksql (locksqlwsnr);
