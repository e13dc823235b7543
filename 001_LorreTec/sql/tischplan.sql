-- The table plan's database (SQL Server database "Tischplan"), with the columns that 001's statements use.
-- SQL Server's tinyint is smallint here; table and room numbers in BelegteTische, Stammgaeste,
-- Zimmerzuordnung and Tischgelb are hundredths (1205 is table 12.05).
CREATE TABLE Raum (RaumIndex integer, RaumNummer integer, RaumBezeichnung varchar(25), RaumFarbe bigint,
  RaumSchriftart varchar(20), SchriftGroesse double precision, SchriftFarbe bigint);
CREATE TABLE Tischplan (ID integer, Bezeichnung char(10), ButtonX integer, ButtonY integer, SizeW integer,
  SizeH integer, ButtonTag char(20), TischFarbe bigint, TischRund smallint, TischFarbe2 bigint,
  TischButton smallint, Raum integer, Schriftgroesse double precision, Schriftfarbe bigint,
  Schriftart varchar(20), Sichtbar smallint, Tischkomma smallint, Winkel smallint);
CREATE TABLE Label (ID integer, Bezeichnung varchar(20), ButtonX integer, ButtonY integer, SizeW integer,
  SizeH integer, Labelfarbe bigint, Labelkursiv smallint, Labelfett smallint, LabelTag char(20),
  Raum integer, Gedreht smallint);
CREATE TABLE Bitmaps (ID integer, Bezeichnung varchar(50), ButtonX integer, ButtonY integer, ButtonW integer,
  ButtonH integer, ButtonTag char(20), Raum integer);
CREATE TABLE TischZusammengelegt (ID integer, Tischnummer char(20), Zusammengelegt char(20), Raum integer);
CREATE TABLE BelegteTische (Tischnummer bigint, Bediener char(2), Bediener2 char(2), Tischname varchar(30));
CREATE TABLE EingecheckteZimmer (Zimmernummer bigint, Gastname varchar(50), Gastname2 varchar(50), Tischnummer bigint,
  Gastinfo varchar(255));
CREATE TABLE Stammgaeste (Tischnummer bigint, Gastname varchar(50), Gastname2 varchar(50));
CREATE TABLE Uebungskellner (Bedienerkurzbez char(2));
CREATE TABLE Zimmerzuordnung (Tischnummer bigint, Zimmernummer bigint);
CREATE TABLE Tischgelb (Tischnummer bigint, Bediener char(2));
