-- The KE bookings of the SQL Server database "kasse" (clsKaKe). clsKaKe reads the columns by position,
-- keid last (the row that its update changes), and calls the stored procedures below: the SQL Server
-- stand-in runs a procedure as the PostgreSQL function of its name, lowercased; one that returns an
-- integer gives the count of rows it changed.
CREATE TABLE kakesql (
  kesqldat timestamp,
  kesqlbetrieb smallint,
  kesqlkurz char(2),
  kesqllvart char(2),
  kesqlzinr smallint,
  kesqlarnr integer,
  kesqlmwebene smallint,
  kesqlmenge double precision,
  kesqlumsatz double precision,
  kesqlbukz char(1),
  keid bigserial
);
CREATE FUNCTION sp_insertkake(kesqldat timestamp, kesqlbetrieb smallint, kesqlkurz char(2), kesqllvart char(2),
  kesqlzinr smallint, kesqlarnr integer, kesqlmwebene smallint, kesqlmenge double precision,
  kesqlumsatz double precision, kesqlbukz char(1)) RETURNS integer LANGUAGE sql AS $$
  WITH i AS (INSERT INTO kakesql (kesqldat, kesqlbetrieb, kesqlkurz, kesqllvart, kesqlzinr, kesqlarnr, kesqlmwebene,
    kesqlmenge, kesqlumsatz, kesqlbukz) VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10) RETURNING 1)
  SELECT count(*)::integer FROM i $$;
CREATE FUNCTION sp_updatekake(kesqlmenge double precision, kesqlumsatz double precision, kesqlbukz char(1),
  keid bigint) RETURNS integer LANGUAGE sql AS $$
  WITH u AS (UPDATE kakesql SET kesqlmenge = $1, kesqlumsatz = $2, kesqlbukz = $3 WHERE kakesql.keid = $4 RETURNING 1)
  SELECT count(*)::integer FROM u $$;
CREATE FUNCTION sp_getglkake(kesqldat timestamp, kesqlbetrieb smallint, kesqlkurz char(2), kesqllvart char(2),
  kesqlzinr smallint, kesqlarnr integer, kesqlmwebene smallint) RETURNS SETOF kakesql LANGUAGE sql AS $$
  SELECT * FROM kakesql WHERE kesqldat = $1 AND kesqlbetrieb = $2 AND kesqlkurz = $3 AND kesqllvart = $4
    AND kesqlzinr = $5 AND kesqlarnr = $6 AND kesqlmwebene = $7 ORDER BY keid $$;
