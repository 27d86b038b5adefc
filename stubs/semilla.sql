-- Seed data for the SQL Server stand-in (stubs/SqlServerStandIn): MariaDB SQL loaded by
-- stubs/servidores.sh into a fresh MariaDB. EMPRESA is the store's accounting database with the
-- tables the program reads; master is the empty database that "USE [master]" needs; sa is the login.
CREATE DATABASE IF NOT EXISTS master;
CREATE DATABASE IF NOT EXISTS EMPRESA;
CREATE USER IF NOT EXISTS 'sa'@'127.0.0.1' IDENTIFIED BY 'Clave.Sa1';
CREATE USER IF NOT EXISTS 'sa'@'localhost' IDENTIFIED BY 'Clave.Sa1';
GRANT ALL PRIVILEGES ON *.* TO 'sa'@'127.0.0.1' WITH GRANT OPTION;
GRANT ALL PRIVILEGES ON *.* TO 'sa'@'localhost' WITH GRANT OPTION;
DELETE FROM mysql.global_priv WHERE User = '';
FLUSH PRIVILEGES;
USE EMPRESA;

CREATE TABLE SACONF (
  CodSucu VARCHAR(5) NOT NULL PRIMARY KEY, Descrip VARCHAR(60), RIF VARCHAR(15), Direc1 VARCHAR(60),
  Telef VARCHAR(30), Email VARCHAR(60), Pais INT, Estado INT, Ciudad INT, Municipio INT,
  NroSerial VARCHAR(40), IdVersion VARCHAR(20), MesCurso DATETIME, FACTOR DECIMAL(28,4), Imagen LONGBLOB);
INSERT INTO SACONF VALUES ('00000', 'Comercial La Prueba C.A.', 'J-12345678-9', 'Av. Principal, Local 12',
  '0212-5550000', 'tienda@localhost', 1, 1, 1, 1, 'SAINT-0001-2026', '9.5.0', '2026-12-01', 36.5000,
  X'89504e470d0a1a0a0000000d4948445200000002000000020802000000fdd49a730000001049444154789c63f8cf0004ff21f83f0019f403fddb7db60d0000000049454e44ae426082');

CREATE TABLE SAPAIS (Pais INT NOT NULL PRIMARY KEY, Descrip VARCHAR(40));
CREATE TABLE SAESTADO (Pais INT, Estado INT NOT NULL PRIMARY KEY, Descrip VARCHAR(40));
CREATE TABLE SACIUDAD (Estado INT, Ciudad INT NOT NULL PRIMARY KEY, Descrip VARCHAR(40));
CREATE TABLE SAMUNICIPIO (Estado INT, Municipio INT NOT NULL PRIMARY KEY, Descrip VARCHAR(40));
INSERT INTO SAPAIS VALUES (1, 'Venezuela'), (2, 'Colombia');
INSERT INTO SAESTADO VALUES (1, 1, 'Distrito Capital'), (1, 2, 'Miranda');
INSERT INTO SACIUDAD VALUES (1, 1, 'Caracas'), (2, 2, 'Los Teques');
INSERT INTO SAMUNICIPIO VALUES (1, 1, 'Libertador'), (2, 2, 'Guaicaipuro');

-- Invoices ('A') and one return ('B'); numbers F1-... and F2-... are two series, D1-... returns.
CREATE TABLE SAFACT (
  TipoFac VARCHAR(1) NOT NULL, NumeroD VARCHAR(20) NOT NULL, CodClie VARCHAR(15), FechaE DATETIME,
  TGravable DECIMAL(28,4), Texento DECIMAL(28,4), MtoTax DECIMAL(28,4), PRIMARY KEY (TipoFac, NumeroD));
INSERT INTO SAFACT VALUES
  ('A', 'F1-0001', 'C001', '2026-12-01 09:15:00', 100.0000, 0.0000, 16.0000),
  ('A', 'F1-0002', 'C002', '2026-12-01 09:40:00', 200.0000, 10.0000, 32.0000),
  ('A', 'F1-0003', 'C001', '2026-12-01 15:20:00', 50.0000, 0.0000, 8.0000),
  ('A', 'F2-0001', 'C003', '2026-12-02 10:05:00', 300.0000, 0.0000, 48.0000),
  ('A', 'F1-0004', 'C002', '2026-12-05 18:30:00', 120.0000, 5.0000, 19.2000),
  ('B', 'D1-0001', 'C002', '2026-12-05 19:10:00', 50.0000, 0.0000, 8.0000),
  ('A', 'F2-0002', 'C004', '2026-12-10 11:45:00', 80.0000, 0.0000, 12.8000);

-- NroLineaC 0 is an item line; a component line (NroLineaC > 0) is not counted by the views.
CREATE TABLE SAITEMFAC (
  TipoFac VARCHAR(1) NOT NULL, NumeroD VARCHAR(20) NOT NULL, NroLinea INT NOT NULL, NroLineaC INT NOT NULL,
  CodItem VARCHAR(15), Descrip1 VARCHAR(60), Cantidad DECIMAL(28,4), Precio DECIMAL(28,4),
  PRIMARY KEY (TipoFac, NumeroD, NroLinea, NroLineaC));
INSERT INTO SAITEMFAC VALUES
  ('A', 'F1-0001', 1, 0, 'P01', 'Camisa', 2.0000, 50.0000),
  ('A', 'F1-0002', 1, 0, 'P02', 'Pantalon', 1.0000, 150.0000),
  ('A', 'F1-0002', 2, 0, 'P03', 'Correa', 3.0000, 20.0000),
  ('A', 'F1-0002', 2, 1, 'P04', 'Hebilla', 3.0000, 0.0000),
  ('A', 'F1-0003', 1, 0, 'P01', 'Camisa', 1.0000, 50.0000),
  ('A', 'F2-0001', 1, 0, 'P05', 'Chaqueta', 2.0000, 150.0000),
  ('A', 'F1-0004', 1, 0, 'P03', 'Correa', 5.0000, 25.0000),
  ('B', 'D1-0001', 1, 0, 'P01', 'Camisa', 1.0000, 50.0000),
  ('A', 'F2-0002', 1, 0, 'P02', 'Pantalon', 1.0000, 80.0000);

CREATE TABLE SACOMP (
  TipoCom VARCHAR(1) NOT NULL, NumeroD VARCHAR(20) NOT NULL, CodProv VARCHAR(15), FechaE DATETIME,
  MtoTotal DECIMAL(28,4), PRIMARY KEY (TipoCom, NumeroD));
INSERT INTO SACOMP VALUES
  ('H', 'C-0001', 'PR01', '2026-12-03 08:00:00', 500.0000),
  ('J', 'C-0002', 'PR01', '2026-12-08 08:00:00', 90.0000);
