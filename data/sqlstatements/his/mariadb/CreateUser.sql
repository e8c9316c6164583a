CREATE USER IF NOT EXISTS '{myuser}'@'%' IDENTIFIED BY '{pwd}';
GRANT ALL PRIVILEGES ON `{db}`.* TO '{myuser}'@'%';
