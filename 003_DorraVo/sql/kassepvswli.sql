-- The tables of 003's Pervasive supplier database (PARAM.INI SQLDATENBANKLI), in PostgreSQL's words: those that
-- clsSqlHandler creates there when they are missing, and the locks. The Btrieve data path of the same database
-- (example/psqlli/database.txt) reaches them through the BtLib stand-in: an index is a Btrieve key, named
-- <table>_<key name>, numbered in the order it is created here.
-- Suppliers (clsKaLiPVSW, key key0) with their filters and options, and locks (clsKaLockLIPVSW, key PK_locksqlkey).
CREATE TABLE kalisql (lisqlnr numeric(3,0) NOT NULL, lisqlname char(25), lisqlname2 char(25), lisqlstr char(25),
  lisqlort char(25), lisqltel char(25), lisqlbem char(240), lisqlziel numeric(3,0), lisqlkunr char(15), lisqlfax char(25),
  lisqlemail char(30), lisqlminbest numeric(9,2), lisqldrnetto numeric(1,0), lisqlimportpfeiffer numeric(1,0),
  lisqlfiller char(38));
CREATE UNIQUE INDEX kalisql_key0 ON kalisql (lisqlnr);
CREATE TABLE kalisqlfilter (
  FilterID integer NOT NULL,
  FilterName varchar(25) NOT NULL,
  coloperator0 varchar(500),
  colhidden2 boolean NOT NULL,
  coloperator3 varchar(500), colvalue3 varchar(500), colhidden3 boolean NOT NULL,
  coloperator4 varchar(500), colvalue4 varchar(500), colhidden4 boolean NOT NULL,
  coloperator5 varchar(500), colvalue5 varchar(500), colhidden5 boolean NOT NULL,
  coloperator6 varchar(500), colvalue6 varchar(500), colhidden6 boolean NOT NULL,
  coloperator7 varchar(500), colvalue7 varchar(500), colhidden7 boolean NOT NULL,
  coloperator8 varchar(500), colvalue8 varchar(500), colhidden8 boolean NOT NULL,
  coloperator9 varchar(500), colvalue9 varchar(500), colhidden9 boolean NOT NULL,
  coloperator10 varchar(500), colvalue10 varchar(500), colhidden10 boolean NOT NULL,
  coloperator11 varchar(500), colvalue11 varchar(500), colhidden11 boolean NOT NULL,
  coloperator12 varchar(500), colvalue12 varchar(500), colhidden12 boolean NOT NULL,
  PRIMARY KEY (FilterID));
CREATE UNIQUE INDEX kalisqlfilter_key0 ON kalisqlfilter (FilterID);
CREATE TABLE kalisqloptionen (ID integer NOT NULL, AngezeigteSpalten varchar(150), PRIMARY KEY (ID));
CREATE UNIQUE INDEX kalisqloptionen_key0 ON kalisqloptionen (ID);
CREATE TABLE kalocksql (locksqlkey char(32) NOT NULL, locksqlwsnr numeric(3,0), locksqlwsname char(20),
  locksqlhostname char(128), locksqlfiller char(312));
CREATE UNIQUE INDEX kalocksql_pk_locksqlkey ON kalocksql (locksqlkey);
CREATE INDEX kalocksql_key1 ON kalocksql (locksqlwsnr);
