#!/usr/bin/env bash
# Builds SauveBaseSQL and runs its tests (tests/) against fresh stand-ins (stubs/), under Xvfb
# when no display is set.
set -e
cd "$(dirname "$0")"
export SQLSERVER_DONNEES=$(mktemp -d)
source stubs/demarrage.sh
lanceur=()
[ -n "$DISPLAY" ] || lanceur=(xvfb-run -a)
set +e
"${lanceur[@]}" dotnet test tests/SauveBaseSQL.Tests.vbproj "$@"
