#!/usr/bin/env bash
# Na czystej maszynie: instaluje brakujące pakiety (Mono, PostgreSQL), buduje całość do bin/ i uruchamia
# zastępstwo SQL Server: własny klaster PostgreSQL (jako użytkownik postgres, na własnym porcie i folderze
# gniazd), schemat i dane przykładowe (baza tworzona od nowa), potem stubs/SerwerSQL na 127.0.0.1.
# Ustawienia: PG_PORT, SQL_PORT, BAZA, SQL_LOGIN, SQL_HASLO, PG_DANE.
set -e
cd "$(dirname "$0")/.."
BRAK=""
command -v mono >/dev/null || BRAK="$BRAK mono-complete"
ls /usr/lib/postgresql/*/bin/initdb >/dev/null 2>&1 || BRAK="$BRAK postgresql"
if [ -n "$BRAK" ]; then apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $BRAK >/dev/null; fi
dotnet build KompletacjaMELRATRA.sln -nologo -v q
: "${PG_PORT:=55432}" "${SQL_PORT:=14330}" "${BAZA:=melratra}" "${SQL_LOGIN:=melratra}" "${SQL_HASLO:=Melratra1}" "${PG_DANE:=/tmp/melratra-pg}"
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | tail -1)
jako_pg() { if [ "$(id -u)" = 0 ]; then su postgres -s /bin/bash -c "$1"; else bash -c "$1"; fi; }
if [ ! -f "$PG_DANE/PG_VERSION" ]; then
  mkdir -p "$PG_DANE"; [ "$(id -u)" = 0 ] && chown postgres "$PG_DANE"
  jako_pg "$PGBIN/initdb -D $PG_DANE -U postgres --auth-local=trust --auth-host=scram-sha-256 >/dev/null"
fi
jako_pg "$PGBIN/pg_ctl -D $PG_DANE status >/dev/null" || \
  jako_pg "$PGBIN/pg_ctl -D $PG_DANE -w -l $PG_DANE/log -o '-p $PG_PORT -k $PG_DANE -c listen_addresses=127.0.0.1' start >/dev/null"
PSQL="psql -q -v ON_ERROR_STOP=1 -h $PG_DANE -p $PG_PORT -U postgres"
$PSQL -d postgres -c "DROP DATABASE IF EXISTS $BAZA WITH (FORCE)" \
  -c "DO \$\$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = '$SQL_LOGIN') THEN CREATE ROLE $SQL_LOGIN LOGIN; END IF; END \$\$" \
  -c "ALTER ROLE $SQL_LOGIN PASSWORD '$SQL_HASLO'" -c "CREATE DATABASE $BAZA OWNER $SQL_LOGIN" -c "ALTER DATABASE $BAZA SET search_path = dbo, public"
$PSQL -d "$BAZA" -c "SET ROLE $SQL_LOGIN" -f stubs/SerwerSQL/schemat.sql -f stubs/SerwerSQL/dane.sql >/dev/null
pkill -f "SerwerSQL.exe $SQL_PORT " || true
nohup mono bin/SerwerSQL.exe "$SQL_PORT" 127.0.0.1 "$PG_PORT" > "$PG_DANE/serwersql.log" 2>&1 &
for i in $(seq 50); do (echo > "/dev/tcp/127.0.0.1/$SQL_PORT") 2>/dev/null && exit 0; sleep 0.2; done
echo "SerwerSQL nie wystartował" >&2; cat "$PG_DANE/serwersql.log" >&2; exit 1
