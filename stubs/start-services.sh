#!/usr/bin/env bash
# Stand-in services for H0543MTA on this machine (run as root):
# - PostgreSQL in place of the Oracle server: user and database h0543 as the shipped initial
#   settings name them, the schema of src/DB, and DUAL, the one Oracle table the SQL needs.
# - CUPS with the cups-pdf queue PDF as the default printer, in place of the store's printer.
set -eu
here=$(cd "$(dirname "$0")" && pwd)

ver=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q "^$ver main" || pg_createcluster "$ver" main
pg_ctlcluster "$ver" main start 2>/dev/null || true
for i in $(seq 1 30); do su postgres -c "pg_isready -q" && break; sleep 1; done
if [ -z "$(su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = 'h0543'\"")" ]; then
  su postgres -c "psql -q -c \"CREATE USER h0543 PASSWORD 'h0543'\"" 2>/dev/null || true
  su postgres -c "createdb -O h0543 -E UTF8 -T template0 h0543"
  PGPASSWORD=h0543 psql -q -h localhost -U h0543 -d h0543 -v ON_ERROR_STOP=1 -f "$here/../src/DB/H0543MTA.sql"
  PGPASSWORD=h0543 psql -q -h localhost -U h0543 -d h0543 -v ON_ERROR_STOP=1 \
    -c "CREATE VIEW DUAL AS SELECT 'X'::VARCHAR AS DUMMY, LOCALTIMESTAMP(0) AS SYSDATE"
fi

pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 1 30); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 1; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E
lpadmin -d PDF
