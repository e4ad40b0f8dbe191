# Sourced by start.sh and test.sh: builds the stand-ins (stubs/), sets the environment that points
# SauveBaseSQL at them, starts the SQL Server stand-in on loopback and stops it when the caller exits.
racine=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
export MONO_IOMAP=all
export ODBCINI="$racine/stubs/odbc.ini"
export PATH="$racine/stubs/schtasks/bin/Debug/net10.0:$PATH"
donnees_sqlserver="${SQLSERVER_DONNEES:-$racine/.donnees-sqlserver}"
mkdir -p "$donnees_sqlserver"
export SCHTASKS_TACHES="${SCHTASKS_TACHES:-$donnees_sqlserver/taches.txt}"
port_sqlserver=$(sed -n 's/^Port *= *//p' "$ODBCINI")

dotnet build -nologo -v q -clp:NoSummary "$racine/stubs/sqlserver/ServeurSQL.vbproj" >&2 || exit 1
dotnet build -nologo -v q -clp:NoSummary "$racine/stubs/schtasks/schtasks.vbproj" >&2 || exit 1

if (exec 3<>"/dev/tcp/127.0.0.1/$port_sqlserver") 2>/dev/null; then
  echo "Port $port_sqlserver already in use: stop the other SQL Server stand-in first." >&2; exit 1
fi
"$racine/stubs/sqlserver/bin/Debug/net10.0/ServeurSQL" --port "$port_sqlserver" --donnees "$donnees_sqlserver" \
  >> "$donnees_sqlserver/serveur.log" 2>&1 &
pid_sqlserver=$!
trap 'kill $pid_sqlserver 2>/dev/null; wait $pid_sqlserver 2>/dev/null' EXIT
for _ in $(seq 100); do
  (exec 3<>"/dev/tcp/127.0.0.1/$port_sqlserver") 2>/dev/null && break
  kill -0 $pid_sqlserver 2>/dev/null || { cat "$donnees_sqlserver/serveur.log" >&2; exit 1; }
  sleep 0.2
done
