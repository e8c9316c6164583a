-- The seasons with their periods and those of their new goods, per language.
CREATE TABLE IF NOT EXISTS attributedefinitionsaisons (
  saison INT NOT NULL,
  spracheid INT NOT NULL,
  bezeichnung VARCHAR(100) NULL,
  vondatum DATETIME NULL,
  bisdatum DATETIME NULL,
  neuwarevondatum DATETIME NULL,
  neuwarebisdatum DATETIME NULL,
  typ INT NOT NULL DEFAULT 0,
  PRIMARY KEY (saison, spracheid)
);
