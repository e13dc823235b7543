-- The guest file (Gästekartei) of the till's Pervasive database, in PostgreSQL's words: the columns of KAGASQL
-- that the front-end's guest search (clsGadispDaten) reads, with the example's guests (example/ga001.txt).
CREATE TABLE kagasql (gasqlkurz text NOT NULL, gasqlnachname text, gasqlvorname text, gasqlname2 text, gasqlstr text,
  gasqlstaat text, gasqlplz text, gasqlort text, gasqltinrka bigint, gasqlgesperrt integer);
CREATE UNIQUE INDEX kagasql_pk_gasqlkurz ON kagasql (gasqlkurz);
INSERT INTO kagasql VALUES
  ('HUBER001', 'Huber', 'Josef', '', 'Hauptstraße 1', 'A', '5020 ', 'Salzburg', 1200, 0),
  ('MAIER001', 'Maier', 'Anna', 'Maier GmbH', 'Bahnhofweg 3', 'A', '4020 ', 'Linz', 0, 0),
  ('BERGER01', 'Berger', 'Karl', '', 'Seestraße 7', 'A', '5700 ', 'Zell am See', 0, 1);
