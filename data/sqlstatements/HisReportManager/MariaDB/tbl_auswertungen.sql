-- The evaluations (lists) and their names per language.
CREATE TABLE IF NOT EXISTS auswertungen (
  auswertungsid BIGINT NOT NULL PRIMARY KEY,
  pfad VARCHAR(255) NULL,
  typ INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS auswertungenbezeichnung (
  auswertungsid BIGINT NOT NULL,
  spracheid INT NOT NULL,
  bezeichnung VARCHAR(100) NULL,
  beschreibung VARCHAR(1000) NULL,
  PRIMARY KEY (auswertungsid, spracheid),
  FOREIGN KEY (auswertungsid) REFERENCES auswertungen (auswertungsid) ON DELETE CASCADE
);
