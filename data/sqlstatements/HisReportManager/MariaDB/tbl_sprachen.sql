-- The languages the texts of the evaluation manager are kept in (spracheid 1: German).
CREATE TABLE IF NOT EXISTS sprachen (
  spracheid INT NOT NULL PRIMARY KEY,
  bezeichnung VARCHAR(50) NOT NULL
);
INSERT IGNORE INTO sprachen (spracheid, bezeichnung) VALUES (1, 'Deutsch');
