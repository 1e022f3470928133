#!/usr/bin/env bash
# Builds both parts with their examples and runs every test under Mono. For 002_Lov it starts a
# private MariaDB server on 127.0.0.1 with Lov.sql loaded, unless LOV_TEST_CS names a database.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all

if [ -z "${LOV_TEST_CS:-}" ]; then
  db=$(mktemp -d)
  trap 'kill "$(cat "$db/pid" 2>/dev/null)" 2>/dev/null || true; sleep 1; rm -rf "$db"' EXIT
  port=33306
  while (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do port=$((port + 1)); done
  mariadb-install-db --no-defaults --user=root --datadir="$db/data" --auth-root-authentication-method=normal >"$db/install.log"
  mariadbd --no-defaults --user=root --datadir="$db/data" --socket="$db/sock" --pid-file="$db/pid" \
    --bind-address=127.0.0.1 --port="$port" --skip-name-resolve >"$db/server.log" 2>&1 &
  for _ in $(seq 60); do mariadb-admin --no-defaults --socket="$db/sock" ping >/dev/null 2>&1 && break; sleep 1; done
  mariadb --no-defaults --socket="$db/sock" -e "create database lov character set utf8mb4; create user lov@'127.0.0.1'; grant all on lov.* to lov@'127.0.0.1'"
  mariadb --no-defaults --socket="$db/sock" lov <002_Lov/src/Lov.sql
  export LOV_TEST_CS="Server=127.0.0.1;Port=$port;User ID=lov;Database=lov"
fi

dotnet build 001_SydaTia/example
dotnet build 002_Lov/example
dotnet test 001_SydaTia/tests
xvfb-run -a dotnet test 002_Lov/tests
