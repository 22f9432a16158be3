#!/usr/bin/env bash
# Builds everything, starts the SQL Server stand-in with the example's data and the
# token-authentication stand-in on this machine, then the example (under Xvfb without a display).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Security.sln
data=$(mktemp -d)
mono stubs/lorsadexAuthentication/bin/Debug/net48/lorsadexAuthentication.exe 8731 & auth=$!
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 14330 "$data" sa Parola1 Exemplu & sql=$!
trap 'kill $auth $sql 2>/dev/null; rm -rf "$data"' EXIT
for port in 8731 14330; do
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
done
example=Example/bin/Debug/net48/Example.exe
mono $example --setup "Server=127.0.0.1,14330;Database=Exemplu;User ID=sa;Password=Parola1"
if [ -n "${DISPLAY:-}" ]; then mono $example; else xvfb-run -a mono $example; fi
