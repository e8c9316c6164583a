-- The parameters of an evaluation (taken over from WPARAM) and their names per language.
CREATE TABLE IF NOT EXISTS auswertungenparameter (
  parameterid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  auswertungid BIGINT NOT NULL,
  nummer INT NOT NULL,
  typ INT NOT NULL DEFAULT 0,
  untertyp INT NOT NULL DEFAULT 0,
  wert VARCHAR(255) NULL,
  minimum VARCHAR(255) NULL,
  maximum VARCHAR(255) NULL,
  laenge INT NOT NULL DEFAULT 0,
  fedaseas INT NOT NULL DEFAULT 0,
  mandantenversion TINYINT(1) NOT NULL DEFAULT 0,
  anzeigeposition INT NOT NULL DEFAULT 0,
  UNIQUE KEY (auswertungid, nummer)
);
CREATE TABLE IF NOT EXISTS auswertungenparameterbezeichnung (
  parameterid BIGINT NOT NULL,
  spracheid INT NOT NULL,
  bezeichnung VARCHAR(100) NULL,
  beschreibung VARCHAR(1000) NULL,
  PRIMARY KEY (parameterid, spracheid),
  FOREIGN KEY (parameterid) REFERENCES auswertungenparameter (parameterid) ON DELETE CASCADE
);
