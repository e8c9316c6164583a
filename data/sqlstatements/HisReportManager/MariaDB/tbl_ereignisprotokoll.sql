-- The event log (errors, SQL errors, log entries) with program, machine and user.
CREATE TABLE IF NOT EXISTS ereignisprotokoll (
  eventid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  zeitpunkt DATETIME(6) NOT NULL DEFAULT CURRENT_TIMESTAMP(6),
  ereignistyp INT NOT NULL DEFAULT 0,
  programmname VARCHAR(255) NULL,
  machinename VARCHAR(100) NULL,
  windowsusername VARCHAR(100) NULL,
  hisusername VARCHAR(100) NULL,
  fehlercode INT NOT NULL DEFAULT 0,
  fehlerbeschreibung TEXT NULL,
  screenshotfilename VARCHAR(255) NULL,
  stacktrace TEXT NULL,
  sqlcommand TEXT NULL,
  sqlparameter TEXT NULL
);
