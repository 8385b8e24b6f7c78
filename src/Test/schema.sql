-- Route Management sync database (MySQL/MariaDB). Values are kept as the strings the program
-- writes, so the SELECT that guards each insert finds the row just inserted (Fecha, Hora).

-- customers: full scanned code, route, account id (the code's last 4 characters)
CREATE TABLE IF NOT EXISTS clientes (
  Codigo VARCHAR(9) NOT NULL,
  Ruta VARCHAR(20) NOT NULL,
  AcctId VARCHAR(4) NOT NULL
);

-- visits of known customers
CREATE TABLE IF NOT EXISTS visitas (
  Id VARCHAR(10),
  Codigo VARCHAR(9),
  NumComentario VARCHAR(2),
  Comentario VARCHAR(30),
  Venta VARCHAR(20),
  Fecha VARCHAR(10),
  Hora VARCHAR(20),
  Ruta VARCHAR(20),
  FechaSync VARCHAR(10),
  AcctId VARCHAR(4),
  Pago VARCHAR(10),
  Coordenada VARCHAR(60)
);

-- visits whose code is not in clientes; Ruta found by AcctId, or 'WRG'
CREATE TABLE IF NOT EXISTS viserror (
  Id VARCHAR(10),
  Codigo VARCHAR(9),
  NumComentario VARCHAR(2),
  Comentario VARCHAR(30),
  Venta VARCHAR(20),
  Fecha VARCHAR(10),
  Hora VARCHAR(20),
  Ruta VARCHAR(20),
  FechaSync VARCHAR(10),
  AcctId VARCHAR(4),
  Pago VARCHAR(10),
  Prefijo VARCHAR(5)
);
