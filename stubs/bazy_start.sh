#!/usr/bin/env bash
# Stand-in for Optima's SQL Server databases: starts Debian's PostgreSQL and, the first time,
# creates the configuration database (cdn.Bazy) and two company databases (cdn.VatNag,
# cdn.DokKodyJPKV7, cdn.Firma) from baza_konfiguracja.sql and baza_firma.sql.
set -e
here=$(cd "$(dirname "$0")" && pwd)
pg_lsclusters -h | grep -q '^15 *main' || pg_createcluster 15 main
pg_ctlcluster 15 main start 2>/dev/null || true
for i in $(seq 1 30); do pg_isready -q -h 127.0.0.1 && break; sleep 1; done
psql_pg() { su postgres -c "psql -q -v ON_ERROR_STOP=1 $*"; }
psql_pg "-tAc \"SELECT 1 FROM pg_roles WHERE rolname='jk_optima'\"" | grep -q 1 ||
  psql_pg "-c \"CREATE ROLE jk_optima LOGIN PASSWORD 'jk_optima'\""
for baza in cdn_knf_konfiguracja cdn_firma_demo cdn_firma_handlowa; do
  if ! psql_pg "-tAc \"SELECT 1 FROM pg_database WHERE datname='$baza'\"" | grep -q 1; then
    psql_pg "-c \"CREATE DATABASE $baza OWNER jk_optima ENCODING 'UTF8' TEMPLATE template0\""
    plik=baza_firma.sql; [ "$baza" = cdn_knf_konfiguracja ] && plik=baza_konfiguracja.sql
    PGPASSWORD=jk_optima psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U jk_optima -d "$baza" -f "$here/$plik"
  fi
done
