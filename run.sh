#!/usr/bin/env bash
# Builds everything, starts what the tests and the example need, runs them, and stops what it
# started: MariaDB in a folder of its own, the SQL Server stand-in and the robot client stand-in.
#   bash run.sh test      the tests (under Xvfb: some jobs open forms)
#   bash run.sh example   the example program
set -euo pipefail
cd "$(dirname "$0")"
case "${1:-}" in
  test|example) ;;
  *) echo "usage: bash run.sh test|example" >&2; exit 2 ;;
esac
export PATH="$PATH:/usr/sbin" MONO_IOMAP=all
# The SQL Server stand-in's address, user and password: Helper's SecSet setting ("server|user|password").
export CONDUCTOR_SECSET="127.0.0.1,14330|conductor|conductor-pw"
for project in stubs/SqlServer stubs/RobotClient example tests; do
  dotnet build "$project" --nologo -v quiet -clp:NoSummary
done

work=$(mktemp -d)
started=()
stop() {
  status=$?
  for pid in "${started[@]}"; do kill "$pid" 2>/dev/null || true; done
  mariadb-admin --socket="$work/db.sock" -u root shutdown 2>/dev/null || true
  if [ "$status" -ne 0 ]; then tail -n 20 "$work"/*.log >&2 || true; fi
  rm -rf "$work"
}
trap stop EXIT
wait_for_port() {
  for _ in $(seq 120); do (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0; sleep 0.5; done
  echo "nothing listens on port $1" >&2; return 1
}

me=$(id -un)
mariadb-install-db --no-defaults --datadir="$work/db" --user="$me" --auth-root-authentication-method=normal >"$work/install.log" 2>&1
mariadbd --no-defaults --datadir="$work/db" --socket="$work/db.sock" --port=3307 --bind-address=127.0.0.1 \
  --user="$me" --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci >"$work/mariadb.log" 2>&1 &
started+=($!)
wait_for_port 3307
mariadb --socket="$work/db.sock" -u root -e "CREATE DATABASE conductor;
  CREATE USER 'conductor'@'127.0.0.1' IDENTIFIED BY 'conductor-pw';
  GRANT ALL ON conductor.* TO 'conductor'@'127.0.0.1';"

dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 \
  "Server=127.0.0.1;Port=3307;Database=conductor;User ID=conductor;Password=conductor-pw" src/Schema.sql >"$work/sqlserver.log" 2>&1 &
started+=($!)
wait_for_port 14330
mono stubs/RobotClient/bin/Debug/net48/RobotClient.exe >"$work/robot.log" 2>&1 &
started+=($!)
wait_for_port 1112

if [ "$1" = test ]; then
  xvfb-run -a dotnet test tests --no-build --nologo
else
  mono example/bin/Debug/net48/Example.exe
fi
