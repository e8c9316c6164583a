-- Named program settings per user (text, integer, flag, time, date and time).
CREATE TABLE IF NOT EXISTS programmvariablen (
  variablename VARCHAR(100) NOT NULL,
  benutzerid INT NOT NULL DEFAULT 0,
  variabletyp INT NOT NULL DEFAULT 0,
  variablewert VARCHAR(1000) NULL,
  PRIMARY KEY (variablename, benutzerid)
);
