#!/usr/bin/env bash
# Stand-in for the remote server's database: installs Debian's mariadb-server where it is missing, starts a
# private server on 127.0.0.1, creates the database GSPXX, loads src/GSpxx.sql and prints the connection
# string that libUser.clsTVVReg reads from GSPXX_DB:  export GSPXX_DB="$(bash stubs/db.sh)"
set -e
cd "$(dirname "$0")/.."
command -v mariadbd >/dev/null || { apt-get update && apt-get install -y mariadb-server; } >&2
dir=${GSPXX_DBDIR:-/tmp/gspxx-db}; port=${GSPXX_DBPORT:-3366}
sql() { mariadb --socket="$dir/sock" -uroot "$@"; }
if ! mariadb-admin --socket="$dir/sock" ping >/dev/null 2>&1; then
  [ -d "$dir/data" ] || mariadb-install-db --user=root --datadir="$dir/data" >"$dir.log" 2>&1
  mariadbd --user=root --datadir="$dir/data" --socket="$dir/sock" --port="$port" --bind-address=127.0.0.1 \
    --lower-case-table-names=1 --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
    --pid-file="$dir/pid" >>"$dir.log" 2>&1 &
  for i in $(seq 60); do mariadb-admin --socket="$dir/sock" ping >/dev/null 2>&1 && break; sleep 1; done
fi
sql -e "create database if not exists GSPXX character set utf8mb4;
  create user if not exists gspxx@'127.0.0.1' identified by 'gspxx'; grant all on GSPXX.* to gspxx@'127.0.0.1';"
sql GSPXX < src/GSpxx.sql
echo "Server=127.0.0.1;Port=$port;Database=GSPXX;User ID=gspxx;Password=gspxx;CharSet=utf8mb4"
