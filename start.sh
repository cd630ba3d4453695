#!/usr/bin/env bash
# Starts the program: PostgreSQL, the SQL Server stand-in, then the host example with the add-in,
# under Mono on the display (xvfb-run where there is none).
# Usage: ./start.sh [store.xml]     (default store: ~/OutlookStore.xml, made with the default folders)
set -u
cd "$(dirname "$0")"
./build.sh --no-test || exit 1
. ./env.sh
install_languages
stubs/SqlServer/start-postgres.sh || exit 1
(cd stubs/SqlServer && exec mono bin/Debug/net48/SqlServer.exe) & SQLPID=$!
for i in $(seq 1 60); do (exec 3<>/dev/tcp/127.0.0.1/${SQLSTANDIN_PORT:-14330}) 2>/dev/null && break; sleep 0.5; done
HOST=(mono stubs/Host/bin/Debug/net48/Host.exe "${1:-$HOME/OutlookStore.xml}" 002_OutlookcRMConnector/src/bin/Debug/net48/Outlook_cRMConnector.dll)
if [ -n "${DISPLAY:-}" ]; then "${HOST[@]}"; else xvfb-run -a "${HOST[@]}"; fi
kill $SQLPID 2>/dev/null
stubs/SqlServer/start-postgres.sh stop
