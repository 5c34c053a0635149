# DeviceCommunicatorService / GenericDB tests: PostgreSQL (127.0.0.1:5432) and MariaDB
# (127.0.0.1:3306), each with database dc013, user dc013 / dc013pass, table scans and procedure scan_done.
if ! command -v pg_ctlcluster >/dev/null || ! command -v mariadbd >/dev/null; then
  apt-get install -y -qq postgresql mariadb-server >/dev/null 2>&1 ||
    { apt-get update -qq && apt-get install -y -qq postgresql mariadb-server >/dev/null; } || true
fi
pgv=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q . || pg_createcluster "$pgv" main >/dev/null
pg_lsclusters -h | grep -q online || pg_ctlcluster "$pgv" main start
if ! (exec 3<>/dev/tcp/127.0.0.1/3306) 2>/dev/null; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (nohup mysqld_safe --bind-address=127.0.0.1 >/tmp/mariadb013.log 2>&1 &)
  for i in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/3306) 2>/dev/null && break; sleep 1; done
fi
su postgres -c "psql -qtc \"SELECT 1 FROM pg_roles WHERE rolname='dc013'\"" | grep -q 1 ||
  su postgres -c "psql -qc \"CREATE ROLE dc013 LOGIN PASSWORD 'dc013pass'\" -c 'CREATE DATABASE dc013 OWNER dc013'"
PGOPTIONS="-c client_min_messages=warning" PGPASSWORD=dc013pass psql -q -h 127.0.0.1 -U dc013 dc013 <<'SQL'
CREATE TABLE IF NOT EXISTS scans (artikel text, menge text, lager text, status text);
CREATE TABLE IF NOT EXISTS scans_done (artikel text);
CREATE OR REPLACE PROCEDURE scan_done(a text) LANGUAGE sql AS $$ INSERT INTO scans_done VALUES (a) $$;
SQL
mysql -uroot <<'SQL'
CREATE DATABASE IF NOT EXISTS dc013;
CREATE USER IF NOT EXISTS 'dc013'@'127.0.0.1' IDENTIFIED BY 'dc013pass';
GRANT ALL ON dc013.* TO 'dc013'@'127.0.0.1';
USE dc013;
CREATE TABLE IF NOT EXISTS scans (artikel varchar(50), menge varchar(20), lager varchar(20), status varchar(20));
CREATE TABLE IF NOT EXISTS scans_done (artikel varchar(50));
CREATE PROCEDURE IF NOT EXISTS scan_done(a varchar(50)) INSERT INTO scans_done VALUES (a);
SQL
