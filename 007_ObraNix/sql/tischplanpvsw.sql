-- The Pervasive table plan's database (PARAMTPVSW.INI's SQLDATENBANK=TischplanPVSW), reached through
-- the Pervasive stand-in; its room table as 001's statements write it, with two rooms for the example.
CREATE TABLE Raum (RaumIndex integer, RaumNummer integer, RaumBezeichnung varchar(25), RaumFarbe bigint,
  RaumSchriftart varchar(20), SchriftGroesse double precision, SchriftFarbe bigint);
INSERT INTO Raum VALUES (1, 1, 'Restaurant', -1, 'Arial', 8, -16777216), (2, 2, 'Terrasse', -16744448, 'Arial', 8, -1);
