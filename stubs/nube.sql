-- Stand-in for the maker's cloud MySQL database ("nube"), loaded into a local MariaDB.
-- DMXREGPROD is the licence registry: it stays EMPTY, so every licence check in the program
-- finds no row and is refused. The other two tables receive the installation's registrations
-- (company and station); a repeat of the same key updates the row.
CREATE DATABASE IF NOT EXISTS nube DEFAULT CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'nube'@'127.0.0.1' IDENTIFIED BY 'nube';
CREATE USER IF NOT EXISTS 'nube'@'localhost' IDENTIFIED BY 'nube';
GRANT SELECT, INSERT, UPDATE, DELETE ON nube.* TO 'nube'@'127.0.0.1';
GRANT SELECT, INSERT, UPDATE, DELETE ON nube.* TO 'nube'@'localhost';
USE nube;

-- Licence registry: one row per product serial and accounting licence. Left empty.
CREATE TABLE IF NOT EXISTS DMXREGPROD (
  SeriProd VARCHAR(40) NOT NULL,
  LicenSaint VARCHAR(80) NOT NULL,
  FechaIni DATE,
  FechaFin DATE,
  TipoLic VARCHAR(1),
  ValApiSaint VARCHAR(1),
  FechaUltValidac DATETIME,
  PRIMARY KEY (SeriProd, LicenSaint)
) DEFAULT CHARACTER SET utf8mb4;

-- Company (client) of an installation, keyed by its accounting licence (SACONF.NroSerial).
CREATE TABLE IF NOT EXISTS DMXCLIENTENUBE (
  LicenSaint VARCHAR(80) NOT NULL PRIMARY KEY,
  Descrip VARCHAR(120),
  RIF VARCHAR(30),
  Direc1 VARCHAR(200),
  Telef VARCHAR(60),
  Email VARCHAR(120),
  Pais VARCHAR(60),
  Estado VARCHAR(60),
  Ciudad VARCHAR(60),
  Municipio VARCHAR(60),
  FechaReg DATETIME
) DEFAULT CHARACTER SET utf8mb4;

-- Station registration: one row per licence, product serial and station.
CREATE TABLE IF NOT EXISTS DMXREGCONEXNUBE (
  LicenSaint VARCHAR(80) NOT NULL,
  SeriProd VARCHAR(40) NOT NULL,
  Estacion VARCHAR(60) NOT NULL,
  IP VARCHAR(40),
  IdVersion VARCHAR(20),
  FechaReg DATETIME,
  PRIMARY KEY (LicenSaint, SeriProd, Estacion)
) DEFAULT CHARACTER SET utf8mb4;
