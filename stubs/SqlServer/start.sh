#!/usr/bin/env bash
# Stand-in for SQL Server for this project: starts PostgreSQL 15 and the TDS stand-in
# (stubs/SqlServer) on 127.0.0.1:1433, and creates and loads database ONDANET when new.
# Idempotent; safe as root. Settings: SQLSTANDIN_PORT (1433), SQLSTANDIN_PGDATA, SQLSTANDIN_PGPORT.
set -euo pipefail
HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
ROOT="$(cd "$HERE/../.." && pwd)"
PGBIN=/usr/lib/postgresql/15/bin
PORT="${SQLSTANDIN_PORT:-1433}"
PGDATA_DIR="${SQLSTANDIN_PGDATA:-/var/tmp/sqlstandin-pg}"
PGPORT_N="${SQLSTANDIN_PGPORT:-5433}"
LOG_DIR="${SQLSTANDIN_LOGDIR:-/var/tmp}"
export SQLSTANDIN_PGPORT="$PGPORT_N" SQLSTANDIN_PORT="$PORT"

asdb() { if [ "$(id -u)" = 0 ]; then (cd / && runuser -u postgres -- "$@"); else "$@"; fi; }
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

# 1. PostgreSQL cluster of its own
if ! listening "$PGPORT_N"; then
  if [ ! -s "$PGDATA_DIR/PG_VERSION" ]; then
    mkdir -p "$PGDATA_DIR"
    [ "$(id -u)" = 0 ] && chown postgres:postgres "$PGDATA_DIR"
    asdb "$PGBIN/initdb" -D "$PGDATA_DIR" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >/dev/null
  fi
  asdb "$PGBIN/pg_ctl" -D "$PGDATA_DIR" -l "$PGDATA_DIR/server.log" -w \
    -o "-p $PGPORT_N -k $PGDATA_DIR -c listen_addresses=127.0.0.1 -c max_connections=300" start >/dev/null
fi

# 2. The stand-in itself
BIN="$HERE/bin/SqlServer.dll"
if [ ! -f "$BIN" ] || [ -n "$(find "$HERE" -maxdepth 1 \( -name '*.cs' -o -name tsql.sql \) -newer "$BIN")" ]; then
  dotnet build "$HERE/SqlServer.csproj" -c Release -o "$HERE/bin" -v q -nologo >/dev/null
fi
if ! listening "$PORT"; then
  nohup dotnet "$BIN" --port "$PORT" >"$LOG_DIR/sqlstandin.log" 2>&1 &
  for _ in $(seq 1 60); do listening "$PORT" && break; sleep 0.5; done
  listening "$PORT" || { echo "SQL Server stand-in did not start; see $LOG_DIR/sqlstandin.log" >&2; exit 1; }
fi

# 3. Database ONDANET, created and loaded from database/*.sql when new
if ! dotnet "$BIN" --exists ONDANET; then
  shopt -s nullglob
  dotnet "$BIN" --create ONDANET --load "$ROOT"/database/*.sql
fi
