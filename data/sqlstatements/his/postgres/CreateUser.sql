SELECT set_config('his.myuser', @myuser, true), set_config('his.pwd', @pwd, true);
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = current_setting('his.myuser')) THEN
    EXECUTE format('CREATE ROLE %I LOGIN PASSWORD %L', current_setting('his.myuser'), current_setting('his.pwd'));
  END IF;
  EXECUTE format('GRANT ALL PRIVILEGES ON DATABASE %I TO %I', current_database(), current_setting('his.myuser'));
END $$;
