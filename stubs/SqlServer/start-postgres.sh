#!/bin/bash
# Starts (or stops, with "stop") a throwaway PostgreSQL 15 cluster for the SQL Server stand-in.
# The cluster lives in $SQLSTANDIN_PGDATA (default /tmp/sqlstandin-pg), listens on 127.0.0.1 at
# $SQLSTANDIN_PGPORT (default 54329) and has one superuser role $SQLSTANDIN_PGUSER/$SQLSTANDIN_PGPASSWORD
# (default standin/standin), which SqlServer.settings names. The stand-in creates the databases
# (master and each cRM database, with crm-schema.sql) the first time a client asks for them.
# Each start begins with an empty cluster. Run as root it runs PostgreSQL as the user postgres.
set -e
PGBIN=${PGBIN:-/usr/lib/postgresql/15/bin}
DIR=${SQLSTANDIN_PGDATA:-/tmp/sqlstandin-pg}
PORT=${SQLSTANDIN_PGPORT:-54329}
PGUSER_=${SQLSTANDIN_PGUSER:-standin}
PGPASS=${SQLSTANDIN_PGPASSWORD:-standin}
run() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if [ -f "$DIR/data/postmaster.pid" ]; then run "$PGBIN/pg_ctl" -D "$DIR/data" -m fast -w stop || true; fi
[ "$1" = "stop" ] && exit 0

rm -rf "$DIR"
mkdir -p "$DIR"
echo "$PGPASS" > "$DIR/pw"
if [ "$(id -u)" = 0 ]; then chown -R postgres "$DIR"; fi
run "$PGBIN/initdb" -D "$DIR/data" -U "$PGUSER_" --pwfile="$DIR/pw" -A scram-sha-256 -E UTF8 --locale=C.UTF-8 --locale-provider=icu --icu-locale=und >"$DIR/initdb.log"
run "$PGBIN/pg_ctl" -D "$DIR/data" -l "$DIR/postgres.log" -w \
    -o "-p $PORT -k $DIR -c listen_addresses=127.0.0.1 -c fsync=off" start >/dev/null
echo "PostgreSQL ready on 127.0.0.1:$PORT (role $PGUSER_)"
