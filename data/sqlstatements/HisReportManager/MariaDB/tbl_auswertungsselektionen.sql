-- Selections: named lists of filters joined by AND/OR.
CREATE TABLE IF NOT EXISTS auswertungsselektionen (
  selektionid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  benutzerid INT NOT NULL DEFAULT 0,
  typ INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS auswertungsselektionenbezeichnung (
  selektionid BIGINT NOT NULL,
  spracheid INT NOT NULL,
  bezeichnung VARCHAR(100) NULL,
  beschreibung VARCHAR(1000) NULL,
  PRIMARY KEY (selektionid, spracheid),
  FOREIGN KEY (selektionid) REFERENCES auswertungsselektionen (selektionid) ON DELETE CASCADE
);
CREATE TABLE IF NOT EXISTS auswertungsselektionenfilter (
  id BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  selektionid BIGINT NOT NULL,
  filterpos INT NOT NULL DEFAULT 0,
  filterid BIGINT NOT NULL,
  verknuepfungsart INT NOT NULL DEFAULT 0,
  KEY (selektionid)
);
