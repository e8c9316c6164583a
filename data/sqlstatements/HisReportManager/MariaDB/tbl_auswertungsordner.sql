-- The folders the plans are kept in.
CREATE TABLE IF NOT EXISTS auswertungsordner (
  ordnerid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  erfassungsdatum DATETIME(6) NOT NULL
);
CREATE TABLE IF NOT EXISTS auswertungsordnerbezeichnung (
  ordnerid BIGINT NOT NULL,
  spracheid INT NOT NULL,
  bezeichnung VARCHAR(100) NULL,
  beschreibung VARCHAR(1000) NULL,
  PRIMARY KEY (ordnerid, spracheid),
  FOREIGN KEY (ordnerid) REFERENCES auswertungsordner (ordnerid) ON DELETE CASCADE
);
