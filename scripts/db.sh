#!/usr/bin/env bash
# The database and the SQL Server stand-in, on loopback only.
#   bash scripts/db.sh start   # PostgreSQL cluster (created on first use), database EFT (re)loaded from
#                              # 001_DataMaster/database/*.sql when those files changed, then the TDS stand-in
#   bash scripts/db.sh stop    # stops both
#   bash scripts/db.sh reset   # drops the database so the next start reloads it
# Settings (environment): EFT_PGDATA (/tmp/eft-pg), EFT_PG_PORT (55432), EFT_TDS_PORT (1433),
# EFT_DB_NAME (EFT), EFT_DB_USER (eft), EFT_DB_PASSWORD (eft) - the program's DB_FullMode_* settings.
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT=$(pwd)
PGDATA=${EFT_PGDATA:-/tmp/eft-pg}
PGPORT=${EFT_PG_PORT:-55432}
TDSPORT=${EFT_TDS_PORT:-1433}
DBNAME=${EFT_DB_NAME:-EFT}
DBUSER=${EFT_DB_USER:-eft}
DBPASS=${EFT_DB_PASSWORD:-eft}
export PGOPTIONS="-c client_min_messages=warning"
PGBIN=$(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -1)
TDSEXE=$ROOT/stubs/SqlServer/bin/Debug/SqlServer.exe
TDSPID=$PGDATA.tds.pid
TDSLOG=$PGDATA.tds.log

# PostgreSQL refuses to run as root: then the cluster belongs to the postgres user.
if [ "$(id -u)" = 0 ]; then
  id postgres >/dev/null 2>&1 || useradd -r -m postgres
  as_pg() { runuser -u postgres -- "$@"; }
else
  as_pg() { "$@"; }
fi
psql_admin() { as_pg "$PGBIN/psql" -X -q -h "$PGDATA" -p "$PGPORT" -U postgres -v ON_ERROR_STOP=1 "$@"; }

pg_start() {
  if [ ! -f "$PGDATA/PG_VERSION" ]; then
    mkdir -p "$PGDATA"
    [ "$(id -u)" = 0 ] && chown postgres "$PGDATA"
    chmod 700 "$PGDATA"
    as_pg "$PGBIN/initdb" -D "$PGDATA" -U postgres --auth-local=trust --auth-host=scram-sha-256 -E UTF8 --locale=C.UTF-8 >/dev/null
    cat >> "$PGDATA/postgresql.conf" <<EOF
listen_addresses = '127.0.0.1'
port = $PGPORT
unix_socket_directories = '$PGDATA'
max_connections = 300
fsync = off
EOF
  fi
  if ! as_pg "$PGBIN/pg_ctl" -D "$PGDATA" status >/dev/null 2>&1; then
    as_pg "$PGBIN/pg_ctl" -D "$PGDATA" -l "$PGDATA/server.log" -w start >/dev/null
  fi
}

db_load() {
  local sum
  sum=$(cat 001_DataMaster/database/*.sql | md5sum | cut -d' ' -f1)
  local have
  have=$(cat "$PGDATA.schema.md5" 2>/dev/null || true)
  local exists
  exists=$(psql_admin -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$DBNAME'")
  if [ "$exists" = 1 ] && [ "$sum" = "$have" ]; then return; fi
  echo "loading database $DBNAME from 001_DataMaster/database"
  psql_admin -d postgres -c "DROP DATABASE IF EXISTS \"$DBNAME\" WITH (FORCE)"
  psql_admin -d postgres -c "DO \$\$BEGIN IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '$DBUSER') THEN CREATE ROLE \"$DBUSER\" LOGIN; END IF; END\$\$"
  psql_admin -d postgres -c "ALTER ROLE \"$DBUSER\" PASSWORD '$DBPASS'"
  psql_admin -d postgres -c "CREATE DATABASE \"$DBNAME\" OWNER \"$DBUSER\""
  for f in 001_DataMaster/database/*.sql; do
    as_pg "$PGBIN/psql" -X -q -h "$PGDATA" -p "$PGPORT" -U "$DBUSER" -d "$DBNAME" -v ON_ERROR_STOP=1 -f - < "$f" >/dev/null || { echo "failed in $f" >&2; exit 1; }
  done
  # The example meander images, drawn now (scripts/MeanderImages) rather than kept in the repository
  local mexe=$ROOT/scripts/MeanderImages/bin/Debug/MeanderImages.exe
  [ -f "$mexe" ] || dotnet build scripts/MeanderImages/MeanderImages.vbproj -nologo -v q >/dev/null
  as_pg "$PGBIN/psql" -X -q -tA -h "$PGDATA" -p "$PGPORT" -U "$DBUSER" -d "$DBNAME" \
    -c "SELECT DataInstanceID, LocationID, to_char(Date, 'YYYY-MM-DD HH24:MI:SS'), IsReferenceImage FROM MeanderImage WHERE Image IS NULL" \
    | mono "$mexe" | as_pg "$PGBIN/psql" -X -q -h "$PGDATA" -p "$PGPORT" -U "$DBUSER" -d "$DBNAME" -v ON_ERROR_STOP=1 -f - >/dev/null \
    || { echo "failed drawing the meander images" >&2; exit 1; }
  # The example report templates, drawn now (scripts/ReportTemplates) rather than kept in the repository
  local rexe=$ROOT/scripts/ReportTemplates/bin/Debug/ReportTemplates.exe
  [ -f "$rexe" ] || dotnet build scripts/ReportTemplates/ReportTemplates.vbproj -nologo -v q >/dev/null
  as_pg "$PGBIN/psql" -X -q -tA -F $'\t' -h "$PGDATA" -p "$PGPORT" -U "$DBUSER" -d "$DBNAME" \
    -c "SELECT r.XLReportID, r.XLReportName, coalesce(r.XLTemplateVersion, 1), v.Version,
               v.BinaryMajor || '.' || v.BinaryMinor || '.' || v.BinaryBuild,
               coalesce((SELECT string_agg(DISTINCT q.XLTargetSheet, ',') FROM XLReportQueries q WHERE q.XLReportID = r.XLReportID), '')
        FROM XLReports r CROSS JOIN VersionSchema v WHERE r.XLTemplate IS NULL AND r.XLReportTypeID NOT IN (5, 6, 7)" \
    | mono "$rexe" | as_pg "$PGBIN/psql" -X -q -h "$PGDATA" -p "$PGPORT" -U "$DBUSER" -d "$DBNAME" -v ON_ERROR_STOP=1 -f - >/dev/null \
    || { echo "failed drawing the report templates" >&2; exit 1; }
  # The example spatial reports' zipped shapefiles, written now (scripts/SpatialShapefiles) from Spatial_Features
  local sexe=$ROOT/scripts/SpatialShapefiles/bin/Debug/SpatialShapefiles.exe
  [ -f "$sexe" ] || dotnet build scripts/SpatialShapefiles/SpatialShapefiles.vbproj -nologo -v q >/dev/null
  as_pg "$PGBIN/psql" -X -q -tA -F $'\t' -h "$PGDATA" -p "$PGPORT" -U "$DBUSER" -d "$DBNAME" \
    -c "SELECT r.SpatialReportID, r.SpatialShapefileName, r.ShapefileVersion, f.LocationID, f.LocationName, f.Geometry
        FROM Spatial_Report r JOIN Spatial_Features f ON f.SpatialReportID = r.SpatialReportID
        WHERE r.Shapefile IS NULL ORDER BY r.SpatialReportID, f.LocationID" \
    | mono "$sexe" | as_pg "$PGBIN/psql" -X -q -h "$PGDATA" -p "$PGPORT" -U "$DBUSER" -d "$DBNAME" -v ON_ERROR_STOP=1 -f - >/dev/null \
    || { echo "failed writing the spatial reports' shapefiles" >&2; exit 1; }
  echo "$sum" > "$PGDATA.schema.md5"
}

tds_stop() {
  if [ -f "$TDSPID" ]; then
    kill "$(cat "$TDSPID")" 2>/dev/null || true
    rm -f "$TDSPID"
  fi
}

tds_start() {
  [ -f "$TDSEXE" ] || dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q >/dev/null
  tds_stop
  nohup mono "$TDSEXE" --port "$TDSPORT" --pg-host 127.0.0.1 --pg-port "$PGPORT" ${EFT_TDS_TRACE:+--trace} > "$TDSLOG" 2>&1 &
  echo $! > "$TDSPID"
  for _ in $(seq 1 50); do
    if (exec 3<>"/dev/tcp/127.0.0.1/$TDSPORT") 2>/dev/null; then
      echo "database $DBNAME on PostgreSQL 127.0.0.1:$PGPORT, SQL Server stand-in on 127.0.0.1,$TDSPORT (log $TDSLOG)"
      return
    fi
    sleep 0.2
  done
  echo "the SQL Server stand-in did not start; see $TDSLOG" >&2
  exit 1
}

case "${1:-start}" in
  start) pg_start; db_load; tds_start ;;
  stop)
    tds_stop
    if [ -f "$PGDATA/PG_VERSION" ]; then as_pg "$PGBIN/pg_ctl" -D "$PGDATA" -m fast stop >/dev/null 2>&1 || true; fi ;;
  reset) pg_start; psql_admin -d postgres -c "DROP DATABASE IF EXISTS \"$DBNAME\" WITH (FORCE)"; rm -f "$PGDATA.schema.md5" ;;
  *) echo "usage: $0 start|stop|reset" >&2; exit 2 ;;
esac
