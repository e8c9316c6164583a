DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '{myuser}') THEN
    CREATE ROLE "{myuser}" LOGIN PASSWORD '{pwd}';
  END IF;
END $$;
GRANT ALL PRIVILEGES ON DATABASE "{db}" TO "{myuser}";
