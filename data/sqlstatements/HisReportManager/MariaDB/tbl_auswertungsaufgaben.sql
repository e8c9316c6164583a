-- The job queue: one task per due schedule, its state and the worker that takes it.
CREATE TABLE IF NOT EXISTS auswertungsaufgaben (
  aufgabeid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  terminid BIGINT NOT NULL,
  naechstertermin DATETIME NOT NULL,
  prioritaet INT NOT NULL DEFAULT 0,
  startzeitpunkttyp INT NOT NULL DEFAULT 0,
  status INT NOT NULL DEFAULT 0,
  workerid BIGINT NULL,
  gestartetum DATETIME(6) NULL,
  beendetum DATETIME(6) NULL,
  hinweise TEXT NULL,
  KEY (terminid),
  KEY (status)
);
