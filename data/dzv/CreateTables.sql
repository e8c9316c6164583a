-- The DZV order-routing database (central SQL database of the mail order, MariaDB), as 011's
-- AI_VersandBestellungCS.DZV* read and write it: orders (bestellungen) and their positions
-- (bestellpositionen), a position's state as the time of each step (NULL: not yet).
-- The code inserts into BESTELLUNGEN/BESTELLPOSITIONEN (a server that compares table names by
-- case finds them as the views at the end) and takes a new order's id for each of its positions
-- from last_insert_id(), so the positions have no AUTO_INCREMENT id of their own.
DROP TABLE IF EXISTS bestellpositionen;
DROP TABLE IF EXISTS bestellungen;
CREATE TABLE bestellungen (
  id INT AUTO_INCREMENT PRIMARY KEY,
  masterfiliale VARCHAR(10) NOT NULL,
  bestellnummer BIGINT NOT NULL,
  rechnungsnummer VARCHAR(20) NULL,
  kunde VARCHAR(120) NULL,
  erstelldatum DATETIME NULL,
  bestelldatum DATETIME NULL,
  rechnungsdatum DATETIME NULL,
  prio INT NULL,
  modus INT NULL,
  ishopnr VARCHAR(10) NULL,
  ishopname1 VARCHAR(60) NULL,
  ishopkurz VARCHAR(20) NULL,
  zstorniert DATETIME NULL,
  UNIQUE KEY bestellung (bestellnummer, masterfiliale)
);
CREATE TABLE bestellpositionen (
  bestellung INT NOT NULL,
  position TINYINT UNSIGNED NOT NULL,
  hiartnr VARCHAR(20) NULL,
  hartikelnr VARCHAR(30) NULL,
  hgroesse VARCHAR(10) NULL,
  ziartnr VARCHAR(20) NULL,
  zartikelnr VARCHAR(30) NULL,
  zgrindex INT NULL,
  hersteller VARCHAR(60) NULL,
  fabrikartikelnummer VARCHAR(40) NULL,
  fabrikartikelbezeichnung VARCHAR(80) NULL,
  mengesoll INT NULL,
  mengeist INT NULL,
  gtin VARCHAR(20) NULL,
  sendungsnummer VARCHAR(40) NULL,
  preis DECIMAL(12,2) NULL,
  sollpreis DECIMAL(12,2) NULL,
  lagerort VARCHAR(20) NULL,
  farbe VARCHAR(60) NULL,
  pos_angenommen DATETIME NULL,
  pos_abgelehnt DATETIME NULL,
  pos_storniert DATETIME NULL,
  pos_zstorniert DATETIME NULL,
  pos_dokumentebereit DATETIME NULL,
  pos_gedruckt DATETIME NULL,
  pos_ausgeliefert DATETIME NULL,
  PRIMARY KEY (bestellung, position),
  FOREIGN KEY (bestellung) REFERENCES bestellungen (id)
);
CREATE OR REPLACE VIEW BESTELLUNGEN AS SELECT * FROM bestellungen;
CREATE OR REPLACE VIEW BESTELLPOSITIONEN AS SELECT * FROM bestellpositionen;
