#!/usr/bin/env bash
# Starts the program as its calling program would, against this folder's sample: the SQL Server
# stand-in on 127.0.0.1:14330 serving Artikel.csv, then the program with ConnectorSettings.xml, a
# template key (default "Artikel SQL") and the result file run/result.xml. Build first
# (bash ConnectorsTests/run-tests.sh); needs an X display (or: xvfb-run -a bash stubs/sample/start.sh).
here="$(cd "$(dirname "$0")" && pwd)"
root="$(cd "$here/../.." && pwd)"
run="$root/run"
# The grid layouts go to the folder FrmMain names below the common documents folder, which is the
# working folder under Mono; the calling program's installer makes it.
layouts="$(sed -n 's/.*CommonDocuments), "\([^"]*\)").*/\1/p' "$root/ConnectorsGUIDX/FrmMain.vb" | tr '\\' /)"
mkdir -p "$run/$layouts"
mono "$root/stubs/SqlServer/bin/Release/net48/SqlServerStandIn.exe" 14330 "$here" &
server=$!
trap 'kill $server' EXIT
sleep 1
cd "$run"
# The values go unquoted, as the program expects them: Command() joins the words with spaces.
MONO_IOMAP=all mono "$root/ConnectorsGUIDX/bin/Release/net48/ConnectorsGUI_DX.exe" \
    /settings=$here/ConnectorSettings.xml /template=${1:-Artikel SQL} /object=Artikel /result=$run/result.xml
