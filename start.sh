#!/usr/bin/env bash
# Starts SauveBaseSQL (Mono) with the SQL Server and Task Scheduler stand-ins of stubs/.
# Arguments are passed on: ./start.sh "COMPTA ; COMP ; Paire ; INIT" runs a command-line backup.
set -e
cd "$(dirname "$0")"
source stubs/demarrage.sh
dotnet build -nologo -v q src/SauveBaseSQL.vbproj >&2
lanceur=()
[ -n "$DISPLAY" ] || lanceur=(xvfb-run -a)
set +e
# The fields go as separate words, the way the BAT files pass them.
"${lanceur[@]}" mono src/bin/Debug/net48/SauveBaseSQL.exe $*
