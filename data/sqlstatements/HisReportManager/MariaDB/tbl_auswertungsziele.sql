-- Targets (printer, file, e-mail ...) and the plans they belong to.
CREATE TABLE IF NOT EXISTS auswertungsziele (
  zielid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  zieltyp INT NOT NULL DEFAULT 0,
  zielformat INT NOT NULL DEFAULT 0,
  zielpfad VARCHAR(255) NULL,
  zieldateiname VARCHAR(255) NULL,
  zielbetreff VARCHAR(255) NULL,
  zielinfo VARCHAR(1000) NULL,
  overwrite TINYINT(1) NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS auswertungsplaeneziele (
  id BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  auswertungsplanid BIGINT NOT NULL,
  zielid BIGINT NOT NULL,
  KEY (auswertungsplanid),
  KEY (zielid),
  FOREIGN KEY (auswertungsplanid) REFERENCES auswertungsplaene (auswertungsplanid) ON DELETE CASCADE
);
