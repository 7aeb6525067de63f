#!/usr/bin/env bash
# STAND-IN for the BrisaLin database server: runs a command against a private MariaDB (Debian's
# mariadb-server) started in a scratch folder, with the database BrisaLin loaded from
# src/Database/BrisaLin.sql (and from FILE with --load FILE), then stops the server by its PID.
# The command also gets a scratch HOME (the settings store), PROGRAMDATA (BrisaLin's data folder)
# and MONO_IOMAP=all; the ELRIDOR_DB_* variables tell it where the database is.
# Usage: stubs/with-mariadb.sh [--load FILE] COMMAND [ARGS...]
set -u
top=$(cd "$(dirname "$0")/.." && pwd)
export PATH=$PATH:/usr/sbin
scratch=$(mktemp -d)
D=$scratch/db
stop() { [ -f "$D/mariadbd.pid" ] && kill "$(cat "$D/mariadbd.pid")" && while [ -f "$D/mariadbd.pid" ]; do sleep 0.2; done; rm -rf "$scratch"; }
trap stop EXIT
sql() { mariadb --no-defaults -S "$D/sock" -uroot "$@"; }

port=33306
while (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do port=$((port + 1)); done
mariadb-install-db --no-defaults --datadir="$D" --user=root --auth-root-authentication-method=normal \
  --skip-test-db --lower-case-table-names=1 > "$scratch/install.log" 2>&1 || { cat "$scratch/install.log"; exit 1; }
mariadbd --no-defaults --datadir="$D" --socket="$D/sock" --port="$port" --bind-address=127.0.0.1 --user=root \
  --sql-mode=MSSQL --lower-case-table-names=1 --pid-file="$D/mariadbd.pid" --log-error="$D/err.log" > "$scratch/mariadbd.out" 2>&1 &
for i in $(seq 150); do sql -e "SELECT 1" > /dev/null 2>&1 && break; sleep 0.2; done
sql -e "CREATE DATABASE BrisaLin CHARACTER SET utf8mb4; CREATE USER AppUser@'127.0.0.1';
  GRANT ALL ON BrisaLin.* TO AppUser@'127.0.0.1';" || { cat "$D/err.log"; exit 1; }
sql BrisaLin < "$top/src/Database/BrisaLin.sql" || exit 1
if [ "${1:-}" = "--load" ]; then sql BrisaLin < "$2" || exit 1; shift 2; fi

export ELRIDOR_DB_SERVER=127.0.0.1 ELRIDOR_DB_PORT=$port ELRIDOR_DB_DATABASE=BrisaLin ELRIDOR_DB_USERID=AppUser
export NUGET_PACKAGES=${NUGET_PACKAGES:-$HOME/.nuget/packages} DOTNET_CLI_HOME=${DOTNET_CLI_HOME:-$HOME}
export HOME=$scratch/home PROGRAMDATA=$scratch/programdata MONO_IOMAP=all
mkdir -p "$HOME" "$PROGRAMDATA/BrisaLin"
echo "BrisaLin application data" > "$PROGRAMDATA/BrisaLin/ReadMe.txt"
"$@"
