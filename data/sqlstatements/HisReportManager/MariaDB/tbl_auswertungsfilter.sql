-- Filters over master data: their names and their elements (InfoTyp, Kennung, LfdNr, Attribut).
CREATE TABLE IF NOT EXISTS auswertungsfilter (
  filterid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  hisfilterid INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS auswertungsfilterbezeichnung (
  filterid BIGINT NOT NULL,
  spracheid INT NOT NULL,
  bezeichnung VARCHAR(100) NULL,
  beschreibung VARCHAR(1000) NULL,
  PRIMARY KEY (filterid, spracheid),
  FOREIGN KEY (filterid) REFERENCES auswertungsfilter (filterid) ON DELETE CASCADE
);
CREATE TABLE IF NOT EXISTS auswertungsfilterelemente (
  elementid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  filterid BIGINT NOT NULL,
  infotyp INT NOT NULL DEFAULT 0,
  kennung INT NOT NULL DEFAULT 0,
  lfdnr INT NOT NULL DEFAULT 0,
  attribut VARCHAR(255) NULL,
  custpropid INT NOT NULL DEFAULT 0,
  anpassungsart INT NOT NULL DEFAULT 0,
  KEY (filterid),
  FOREIGN KEY (filterid) REFERENCES auswertungsfilter (filterid) ON DELETE CASCADE
);
