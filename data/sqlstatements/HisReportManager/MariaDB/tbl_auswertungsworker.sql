-- The workers that run the tasks, one per machine, user and running number, with their heartbeat.
CREATE TABLE IF NOT EXISTS auswertungsworker (
  workerid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  machinename VARCHAR(100) NOT NULL,
  username VARCHAR(100) NOT NULL,
  lfdnr INT NOT NULL DEFAULT 0,
  workername VARCHAR(255) NULL,
  status INT NOT NULL DEFAULT 0,
  aufgabeid BIGINT NOT NULL DEFAULT 0,
  heartbeat DATETIME(6) NULL
);
