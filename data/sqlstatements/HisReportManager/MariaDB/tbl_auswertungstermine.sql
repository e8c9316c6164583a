-- Schedules (start by time or after a closing, weekdays, repetition) and the plans they belong to.
CREATE TABLE IF NOT EXISTS auswertungstermine (
  terminid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  prioritaet INT NOT NULL DEFAULT 0,
  startzeitpunkttyp INT NOT NULL DEFAULT 0,
  datum DATETIME NULL,
  uhrzeit TIME NULL,
  montag TINYINT(1) NOT NULL DEFAULT 0,
  dienstag TINYINT(1) NOT NULL DEFAULT 0,
  mittwoch TINYINT(1) NOT NULL DEFAULT 0,
  donnerstag TINYINT(1) NOT NULL DEFAULT 0,
  freitag TINYINT(1) NOT NULL DEFAULT 0,
  samstag TINYINT(1) NOT NULL DEFAULT 0,
  sonntag TINYINT(1) NOT NULL DEFAULT 0,
  wiederholungtage INT NULL,
  wiederholungwochen INT NULL,
  wiederholungmonate INT NULL,
  wiederholungjahre INT NULL,
  wiederholenbis DATETIME NULL,
  monatstage VARCHAR(100) NULL,
  letzteausfuehrung DATETIME NULL
);
CREATE TABLE IF NOT EXISTS auswertungsplaenetermine (
  id BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  auswertungsplanid BIGINT NOT NULL,
  terminid BIGINT NOT NULL,
  KEY (auswertungsplanid),
  KEY (terminid),
  FOREIGN KEY (auswertungsplanid) REFERENCES auswertungsplaene (auswertungsplanid) ON DELETE CASCADE
);
