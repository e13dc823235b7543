-- The KE bookings that 017's clsKaKe reads and writes (SQL Server database "kasse"). clsKaKe reads the
-- columns by position, so their order is that of its INSERT.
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
  kesqlbukz char(1)
);
