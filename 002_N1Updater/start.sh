#!/usr/bin/env bash
# Starts N1 Updater with MariaDB, the two stand-ins in stubs/ and its settings in /tmp/Lorlanex.
set -e
here=$(cd "$(dirname "$0")" && pwd)
bash "$here/../.ci/setup"
dotnet build -nologo -v q "$here/src/N1_Updater.csproj"
mariadb < "$here/stubs/N1CommonDB.sql"
run=/tmp/Lorlanex
mkdir -p "$run/Program Files (x86)/Lorlanex" "$run/AppData/Microsoft/Word/STARTUP" "$run/AppData/Lorlanex" "$run/Templates" "$run/Data"
cp -n "$here/DbSetup.dat" "$run/DbSetup.dat"
python3 "$here/stubs/update_server.py" 8931 & server=$!
trap 'kill $server 2>/dev/null || true' EXIT
x=; [ -n "$DISPLAY" ] || x="xvfb-run -a"
env MONO_IOMAP=all http_proxy=http://127.0.0.1:8931/ XDG_CONFIG_HOME="$run/AppData" "ProgramFiles(x86)=$run/Program Files (x86)" \
  $x mono "$here/src/bin/Debug/net48/N1_Updater.exe"
