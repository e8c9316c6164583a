-- The plans (an evaluation with layout, printer, selection), their names and parameter values.
CREATE TABLE IF NOT EXISTS auswertungsplaene (
  auswertungsplanid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ordnerid BIGINT NOT NULL DEFAULT 0,
  aktiv TINYINT(1) NOT NULL DEFAULT 0,
  listenr INT NOT NULL DEFAULT 0,
  benutzerid INT NOT NULL DEFAULT 0,
  layoutname VARCHAR(255) NULL,
  drucker VARCHAR(255) NULL,
  ausrichtung INT NOT NULL DEFAULT 0,
  selektionid BIGINT NOT NULL DEFAULT 0,
  filteraktualisieren TINYINT(1) NOT NULL DEFAULT 0,
  einzelstatistikprofiliale TINYINT(1) NOT NULL DEFAULT 0,
  listenbenutzerid INT NULL
);
CREATE TABLE IF NOT EXISTS auswertungsplaenebezeichnung (
  auswertungsplanid BIGINT NOT NULL,
  spracheid INT NOT NULL,
  bezeichnung VARCHAR(100) NULL,
  beschreibung VARCHAR(1000) NULL,
  PRIMARY KEY (auswertungsplanid, spracheid),
  FOREIGN KEY (auswertungsplanid) REFERENCES auswertungsplaene (auswertungsplanid) ON DELETE CASCADE
);
CREATE TABLE IF NOT EXISTS auswertungsplaeneparameter (
  auswertungsplanid BIGINT NOT NULL,
  parameterid BIGINT NOT NULL,
  wert VARCHAR(255) NULL,
  anpassungsart INT NOT NULL DEFAULT 0,
  PRIMARY KEY (auswertungsplanid, parameterid),
  FOREIGN KEY (auswertungsplanid) REFERENCES auswertungsplaene (auswertungsplanid) ON DELETE CASCADE
);
